' Handles the release of the draggable piece triangle16_5 on Panel1. It tries to snap the piece
' beside a piece already placed: first to its right, then to its left, then above it. Each attempt
' scans controls named triangle<n>_<2|4|6>, sets couleur1 or chiffre to a key such as coul3_4d,
' calls couleur_triangle or chiffrage, then reads the shared couleur, chiffred, chiffreg or
' chiffreh. A first neighbour within 10 pixels sets trg1, trg2 or trg3 and the piece is snapped
' and disabled, after which exact-offset checks collect further adjacent digits into the trd and
' trh flags and digits. An edge-code mismatch or an occupied cell sends the piece back to
' triangle16_2's position and ends the handler, while a successful drop opens a calculseul form of
' exercises built from the touching digits and raises compteurtriangle.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs once per mouse release on the piece. Apart from the button 2 path, the handler ends in
    ''' one of two ways: the piece stays snapped and disabled with a calculseul form open, or it is
    ''' put back at triangle16_2's Top and Left. The three placement attempts never run together:
    ''' the left attempt runs only when trg1 stayed 0, and the above attempt only when trg1 and trg2
    ''' both stayed 0.
    ''' </summary>
    Private Sub triangle16_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle16_5.MouseUpEvent


        ' Button code 2 hides this piece and brings triangle16_6 forward. The handler leaves here,
        ' so the fit tests below do not run for triangle16_5.
        If e.button = 2 Then
            triangle16_5.Visible = False
            triangle16_6.Visible = True
            triangle16_6.BringToFront()
            Exit Sub
        End If


        ' Only button code 1 clears _mouseDown. Any code other than 2 still runs all the fit tests
        ' below, whether or not it is 1.
        If e.button = 1 Then
            _mouseDown = False      'permet de déplacer le triangle (utilisation des evenement mouseenter, leave....'
        End If


        ' All nine found-flags are reset on every release, so values left by a previous call
        ' cannot make a branch below believe a neighbour was already found. trgN marks the first
        ' neighbour of attempt N, trdN a side neighbour and trhN the piece below.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0


        ' chiffre1g is paired with the digit of a piece touching this piece's left side, chiffre1d
        ' with one touching its right side, and chiffre1b with one touching its bottom. The values
        ' are fixed here for triangle16_5 and are used as the second operand of each exercise row.
        chiffre1g = 8 : chiffre1d = 5 : chiffre1b = 2  'valeur bidon pour éviter de la valeurs des chiffres déjà posés


        ' First attempt: the piece was dropped to the right of a placed piece. Names are built for
        ' indices 1 to 61 with the suffixes _2, _4 and _6 only. Each built name triggers a full
        ' pass over Panel1.Controls, so names with no matching control are simply skipped.
        For a = 1 To 61  'TEST SUR LA DROITE'

            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                ' For each of the 183 built names the whole control collection is walked, and only
                ' the control whose Name equals the built name is examined further.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only disabled pieces count as placed. The height test keeps controls
                        ' whose Top is above socle1.Top by more than triangle1_1's height; with
                        ' socle1.Top = 400 and a height of 50, a control at Top 340 qualifies and
                        ' one at Top 360 does not.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then  'PERMET DE GERER LES LIGNES 2,3 ET 4 QD LA CASE ET DISABLE REGARDER SI NUMERO NE CORRESPOND PAS A UNE RETENUE'

                            ' Mid from position 9 drops the 8-character prefix triangle, so for
                            ' triangle3_4 the key becomes coul3_4d. The length 12 is only an upper
                            ' bound that covers every suffix up to 61_6.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set just before this call and couleur is tested right
                            ' after it, so the call must stay between the two.
                            couleur_triangle()

                            ' The window is 10 pixels either way around the slot 30 pixels right
                            ' of ctrl. With ctrl at Top 200, Left 100, a drop at Top 195, Left 137
                            ' gives differences of -5 and 7 and is accepted; a drop at Left 141
                            ' gives 11 and is not.
                            If triangle16_5.Top - ctrl.Top <= 10 And triangle16_5.Top - ctrl.Top >= -10 And triangle16_5.Left - (ctrl.Left + 30) <= 10 And triangle16_5.Left - (ctrl.Left + 30) >= -10 Then  'meme position

                                ' Codes 3 and 4 accept a neighbour here. Any other code rejects
                                ' the drop at once, even if a control later in the scan would have
                                ' fitted.
                                If couleur = 3 Or couleur = 4 Then    '****couleur correspondante au chiffre qui se trouve a gauche****vaut 1UP 2DOWN 3RIGHT 4LEFT'

                                    ' chiffre gets the same key as couleur1, so chiffrage works on
                                    ' the same edge of the same placed piece; the digit comes back
                                    ' in chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    ' chiffre2d becomes the first operand of row 1 and is paired
                                    ' with chiffre1g, the digit on this piece's touching left
                                    ' side.
                                    chiffre2d = chiffred                                                                    'attribue le chiffre a la droite
                                    ' Snapping to the exact slot is required because the follow-up
                                    ' checks below compare positions with = and no tolerance,
                                    ' using exact offsets of 30 pixels sideways and 53 vertically.
                                    ' Disabling the piece gives it the same mark these scans use
                                    ' to recognise placed pieces.
                                    triangle16_5.Top = ctrl.Top : triangle16_5.Left = ctrl.Left + 30 : triangle16_5.Enabled = False  'place le chiffre a trouver
                                    ' The scan continues after a match, so a later control that
                                    ' also passes the tolerance test would overwrite chiffre2d and
                                    ' move the piece again.
                                    trg1 = 1
                                Else
                                    ' triangle16_2's position is used throughout as the place
                                    ' where a rejected piece is sent back.
                                    triangle16_5.Top = triangle16_2.Top
                                    triangle16_5.Left = triangle16_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Runs only after a right-side snap. It looks for a placed piece exactly 30 pixels to the
        ' right of this piece and reads that piece's left-edge key, which has the suffix g.
        If trg1 = 1 Then    'TEST SUR LA GAUCHE

            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            ' Unlike the first scan, this one does not apply the socle height
                            ' filter, so any disabled piece at the exact offset counts.
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality works here only because the snap above put the
                                ' piece on an exact slot.
                                If triangle16_5.Left + 30 = ctrl2.Left And triangle16_5.Top = ctrl2.Top Then  'au dessus du bon  chiffre

                                    ' Codes 1 and 4 accept. A mismatch sends the piece back and
                                    ' re-enables it, which undoes the snap before leaving.
                                    If couleur = 1 Or couleur = 4 Then 'etait x mais pblm avec lui car le déplace n index

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffre3g becomes the first operand of row 2, paired
                                        ' with chiffre1d, the digit on this piece's right side.
                                        chiffre3g = chiffreg                                       'donne le chiffre
                                        trd1 = 1                                           'verifie que le triangle est trouvé

                                    Else
                                        triangle16_5.Top = triangle16_2.Top
                                        triangle16_5.Left = triangle16_2.Left
                                        triangle16_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a placed piece directly below this one, with a Top exactly 53 greater and the
        ' same Left, and reads that piece's h key.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()


                                ' The +53 offset matches the vertical spacing used by the above
                                ' attempt, where the piece is snapped 53 pixels over its
                                ' neighbour.
                                If triangle16_5.Top + 53 = ctrl3.Top And triangle16_5.Left = ctrl3.Left Then  'au dessus du bon  chiffre

                                    ' Codes 2 and 4 accept; chiffre4h then feeds row 3 together
                                    ' with chiffre1b.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()

                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle16_5.Top = triangle16_2.Top
                                        triangle16_5.Left = triangle16_2.Left
                                        triangle16_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Occupancy check: a disabled piece with suffix _1, _3 or _5 at exactly the same Top and
        ' Left means the cell is taken, so the piece goes back and the handler ends before any
        ' form opens. This block sits outside the trg1 test, so it also runs when the right-side
        ' attempt failed; a match then returns before the left and above attempts are tried.
        For h = 1 To 61  'verifie que la case du triangle trouvé est bien disable

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The name test excludes triangle16_5 itself: its suffix _5 is in the
                            ' scanned set and it is disabled after a snap, so without this test
                            ' every successful snap would be rejected.
                            If triangle16_5.Top = ctrl4.Top And triangle16_5.Left = ctrl4.Left And ctrl4.Name <> "triangle16_5" Then

                                triangle16_5.Enabled = True
                                triangle16_5.Top = triangle16_2.Top : triangle16_5.Left = triangle16_2.Left : triangle16_5.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul form is created for each successful drop. Its labels are filled after
        ' Show from the digits collected above, one row per neighbour found.
        If trg1 = 1 Then

            Dim clcl As New calculseul
            clcl.Show()

            ' Timer2 is started and valide is set to "1" only on the paths that open a form, never
            ' on a rejected drop.
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation selects the sign shared by all three rows: 1 gives +, 2 gives -, 3 gives x
            ' and 4 gives :. Any other value leaves the operand and sign labels of the found rows
            ' unset.
            If operation = 1 Then
                ' For addition, the neighbour's digit always comes first.
                clcl.chiffre1.Text = chiffre2d
                clcl.chiffre2.Text = chiffre1g
                clcl.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger digit first so the difference is not negative. With
                ' chiffre2d = 3 and chiffre1g = 8, the test 3 > 8 fails and the form shows 8 - 3.
                ' On a tie the Else order is used, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    clcl.chiffre1.Text = chiffre2d
                    clcl.chiffre2.Text = chiffre1g
                Else
                    clcl.chiffre1.Text = chiffre1g
                    clcl.chiffre2.Text = chiffre2d
                End If
                clcl.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Because Rnd lies in [0, 1), Int(2 *
                ' Rnd() + 1) yields 1 or 2, so each multiplication row shows its operands in a
                ' random order.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    clcl.chiffre1.Text = chiffre2d
                    clcl.chiffre2.Text = chiffre1g
                Else

                    clcl.chiffre1.Text = chiffre1g
                    clcl.chiffre2.Text = chiffre2d
                End If

                clcl.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division uses the same larger-first rule as subtraction, so the dividend is
                ' never the smaller digit.
                If chiffre2d > chiffre1g Then
                    clcl.chiffre1.Text = chiffre2d
                    clcl.chiffre2.Text = chiffre1g
                Else
                    clcl.chiffre1.Text = chiffre1g
                    clcl.chiffre2.Text = chiffre2d
                End If
                clcl.signe1.Text = ":"
            End If


            ' Row 2 is filled only when the side neighbour was found; otherwise it is blanked with
            ' "/" further down.
            If trd1 = 1 Then

                If operation = 1 Then

                    clcl.chiffre3.Text = chiffre3g
                    clcl.chiffre4.Text = chiffre1d
                    clcl.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        clcl.chiffre3.Text = chiffre3g
                        clcl.chiffre4.Text = chiffre1d
                    Else
                        clcl.chiffre3.Text = chiffre1d
                        clcl.chiffre4.Text = chiffre3g
                    End If
                    clcl.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        clcl.chiffre3.Text = chiffre3g
                        clcl.chiffre4.Text = chiffre1d
                    Else
                        clcl.chiffre3.Text = chiffre1d
                        clcl.chiffre4.Text = chiffre3g
                    End If
                    clcl.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        clcl.chiffre3.Text = chiffre3g
                        clcl.chiffre4.Text = chiffre1d
                    Else
                        clcl.chiffre3.Text = chiffre1d
                        clcl.chiffre4.Text = chiffre3g
                    End If
                    clcl.signe2.Text = ":"

                End If
            End If

            ' Row 3 pairs the digit of the piece below with chiffre1b, using the same rules for
            ' each operation as rows 1 and 2.
            If trh1 = 1 Then

                If operation = 1 Then

                    clcl.chiffre5.Text = chiffre4h
                    clcl.chiffre6.Text = chiffre1b
                    clcl.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        clcl.chiffre5.Text = chiffre4h
                        clcl.chiffre6.Text = chiffre1b
                    Else
                        clcl.chiffre5.Text = chiffre1b
                        clcl.chiffre6.Text = chiffre4h
                    End If
                    clcl.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        clcl.chiffre5.Text = chiffre4h
                        clcl.chiffre6.Text = chiffre1b
                    Else
                        clcl.chiffre5.Text = chiffre1b
                        clcl.chiffre6.Text = chiffre4h
                    End If
                    clcl.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        clcl.chiffre5.Text = chiffre4h
                        clcl.chiffre6.Text = chiffre1b
                    Else
                        clcl.chiffre5.Text = chiffre1b
                        clcl.chiffre6.Text = chiffre4h
                    End If
                    clcl.signe3.Text = ":"
                End If
            End If

            ' The "/" marks a row with no neighbour. Disabling resultat2 stops the user from
            ' entering an answer for that row.
            If trd1 = 0 Then   'verifie si une retenue n à été crée et si le chiffre de la retenu est tjrs caché

                clcl.chiffre3.Text = "/"
                clcl.chiffre4.Text = "/"
                clcl.resultat2.Text = "/"
                clcl.resultat2.Enabled = False

            End If

            If trh1 = 0 Then

                clcl.chiffre5.Text = "/"
                clcl.chiffre6.Text = "/"
                clcl.resultat3.Text = "/"
                clcl.resultat3.Enabled = False

            End If

            ' total is blanked only when both extra rows are missing, that is, when the exercise
            ' has just its first row.
            If trd1 = 0 And trh1 = 0 Then

                clcl.total.Text = "/"
                clcl.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x" as a prefix. The m labels of rows blanked with "/" are left
            ' unchanged.
            If chiffremultiple = 1 Then

                clcl.m1.Text = nombrechiffre & " x"
                clcl.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then

                    clcl.m3.Text = nombrechiffre & " x"
                    clcl.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    clcl.m5.Text = nombrechiffre & " x"
                    clcl.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ''                  TEST SUR LA GAUCHE             ''
        If trg1 = 0 Then

            ' Second attempt, reached only when no right-side fit was found: the piece was dropped
            ' to the left of a placed piece, with its slot 30 pixels before it.
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            ' Same filter as in the first attempt: only disabled pieces that sit
                            ' higher than the socle line by more than one triangle1_1 height.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then  'PERMET DE GERER LES LIGNES 2,3 ET 4 QD LA CASE ET DISABLE REGARDER SI NUMERO NE CORRESPOND PAS A UNE RETENUE'

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Same 10-pixel window, now centred on ctrl.Left - 30. With ctrl
                                ' at Left 100, a drop at Left 64 gives 64 - 70 = -6 and is
                                ' accepted.
                                If triangle16_5.Top - ctrl.Top <= 10 And triangle16_5.Top - ctrl.Top >= -10 And triangle16_5.Left - (ctrl.Left - 30) <= 10 And triangle16_5.Left - (ctrl.Left - 30) >= -10 Then  'meme position

                                    ' Here the placed piece touches this piece's right side, so
                                    ' its left-edge key g is read and codes 1 or 4 are accepted.
                                    If couleur = 1 Or couleur = 4 Then    '****couleur correspondante au chiffre qui se trouve a gauche****vaut 1UP 2DOWN 3RIGHT 4LEFT'

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        chiffre2g = chiffreg    'attribue le chiffre a la gauche

                                        ' Snaps the piece exactly 30 pixels left of ctrl and
                                        ' disables it, so the exact-offset follow-ups below can
                                        ' match.
                                        triangle16_5.Top = ctrl.Top : triangle16_5.Left = ctrl.Left - 30 : triangle16_5.Enabled = False  'place le chiffre a trouver

                                        trg2 = 1 : gauche = 1
                                    Else
                                        triangle16_5.Top = triangle16_2.Top
                                        triangle16_5.Left = triangle16_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Follow-up for a placed piece exactly 30 pixels to the left of the snapped piece. It
            ' is read on its right-edge key d, and codes 3 or 4 are accepted.
            If trg2 = 1 Then

                'TEST SUR LA DROITE
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Exact match only; this relies on the snap performed above.
                                    If triangle16_5.Left - 30 = ctrl2.Left And triangle16_5.Top = ctrl2.Top Then  'au dessus du bon  chiffre

                                        If couleur = 3 Or couleur = 4 Then 'etait x mais pblm avec lui car le déplace n index

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            ' chiffre3d becomes the first operand of row 2 in this
                                            ' attempt, paired with chiffre1g.
                                            chiffre3d = chiffred

                                            trd2 = 1 'permet de savoir quelco uleur caher

                                        Else
                                            triangle16_5.Top = triangle16_2.Top
                                            triangle16_5.Left = triangle16_2.Left
                                            triangle16_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Follow-up for the piece below. It is identical to the one in the first attempt but
            ' sets trh2.
            If trg2 = 1 Then


                'TEST sur les dizaines  (h) it car retenu droit 

                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()


                                    If triangle16_5.Top + 53 = ctrl3.Top And triangle16_5.Left = ctrl3.Left Then  'au dessus du bon  chiffre

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()

                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle16_5.Top = triangle16_2.Top
                                            triangle16_5.Left = triangle16_2.Left
                                            triangle16_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same occupancy check as in the first attempt. Here it runs only inside the branch
            ' where trg1 is 0.
            For h = 1 To 61  'verifie que la case du triangle trouvé est bien disable

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                ' Excluding this piece's own name keeps a successful snap from
                                ' being treated as an occupied cell.
                                If triangle16_5.Top = ctrl4.Top And triangle16_5.Left = ctrl4.Left And ctrl4.Name <> "triangle16_5" Then
                                    triangle16_5.Enabled = True
                                    triangle16_5.Top = triangle16_2.Top
                                    triangle16_5.Left = triangle16_2.Left
                                    triangle16_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The rows mirror the first attempt with the sides swapped. Row 1 pairs chiffre2g with
            ' chiffre1d because the placed piece touches this piece's right side; row 2 pairs
            ' chiffre3d with chiffre1g.
            If trg2 = 1 Then

                Dim clcl As New calculseul
                clcl.Show()

                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    clcl.chiffre1.Text = chiffre2g
                    clcl.chiffre2.Text = chiffre1d
                    clcl.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Same larger-first rule as before: with chiffre2g = 2 and chiffre1d = 5, the
                    ' form shows 5 - 2.
                    If chiffre2g > chiffre1d Then
                        clcl.chiffre1.Text = chiffre2g
                        clcl.chiffre2.Text = chiffre1d
                    Else
                        clcl.chiffre1.Text = chiffre1d
                        clcl.chiffre2.Text = chiffre2g
                    End If
                    clcl.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        clcl.chiffre1.Text = chiffre2g
                        clcl.chiffre2.Text = chiffre1d
                    Else

                        clcl.chiffre1.Text = chiffre1d
                        clcl.chiffre2.Text = chiffre2g
                    End If

                    clcl.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        clcl.chiffre1.Text = chiffre2g
                        clcl.chiffre2.Text = chiffre1d
                    Else
                        clcl.chiffre1.Text = chiffre1d
                        clcl.chiffre2.Text = chiffre2g
                    End If
                    clcl.signe1.Text = ":"
                End If

                If trd2 = 1 Then

                    If operation = 1 Then

                        clcl.chiffre3.Text = chiffre3d
                        clcl.chiffre4.Text = chiffre1g
                        clcl.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            clcl.chiffre3.Text = chiffre3d
                            clcl.chiffre4.Text = chiffre1g
                        Else
                            clcl.chiffre3.Text = chiffre1g
                            clcl.chiffre4.Text = chiffre3d
                        End If
                        clcl.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            clcl.chiffre3.Text = chiffre3d
                            clcl.chiffre4.Text = chiffre1g
                        Else
                            clcl.chiffre3.Text = chiffre1g
                            clcl.chiffre4.Text = chiffre3d
                        End If
                        clcl.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            clcl.chiffre3.Text = chiffre3d
                            clcl.chiffre4.Text = chiffre1g
                        Else
                            clcl.chiffre3.Text = chiffre1g
                            clcl.chiffre4.Text = chiffre3d
                        End If
                        clcl.signe2.Text = ":"

                    End If
                End If

                ' Row 3 is built exactly as in the first attempt, now driven by trh2.
                If trh2 = 1 Then

                    If operation = 1 Then

                        clcl.chiffre5.Text = chiffre4h
                        clcl.chiffre6.Text = chiffre1b
                        clcl.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            clcl.chiffre5.Text = chiffre4h
                            clcl.chiffre6.Text = chiffre1b
                        Else
                            clcl.chiffre5.Text = chiffre1b
                            clcl.chiffre6.Text = chiffre4h
                        End If
                        clcl.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            clcl.chiffre5.Text = chiffre4h
                            clcl.chiffre6.Text = chiffre1b
                        Else
                            clcl.chiffre5.Text = chiffre1b
                            clcl.chiffre6.Text = chiffre4h
                        End If
                        clcl.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            clcl.chiffre5.Text = chiffre4h
                            clcl.chiffre6.Text = chiffre1b
                        Else
                            clcl.chiffre5.Text = chiffre1b
                            clcl.chiffre6.Text = chiffre4h
                        End If
                        clcl.signe3.Text = ":"

                    End If
                End If

                If trd2 = 0 Then   'verifie si une retenue n à été crée et si le chiffre de la retenu est tjrs caché

                    clcl.chiffre3.Text = "/"
                    clcl.chiffre4.Text = "/"
                    clcl.resultat2.Text = "/"
                    clcl.resultat2.Enabled = False

                End If

                If trh2 = 0 Then

                    clcl.chiffre5.Text = "/"
                    clcl.chiffre6.Text = "/"
                    clcl.resultat3.Text = "/"
                    clcl.resultat3.Enabled = False

                End If

                ' total is blanked only when neither the side nor the bottom neighbour was found.
                If trd2 = 0 And trh2 = 0 Then

                    clcl.total.Text = "/"
                    clcl.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    clcl.m1.Text = nombrechiffre & " x"
                    clcl.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then

                        clcl.m3.Text = nombrechiffre & " x"
                        clcl.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then

                        clcl.m5.Text = nombrechiffre & " x"
                        clcl.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ''                  TEST AU DESSUS            ''
        If trg1 = 0 And trg2 = 0 Then

            ' Third attempt, reached only when neither side attempt found a fit: the piece was
            ' dropped above a placed piece, with its slot 53 pixels higher.
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            ' Same filter on disabled pieces above the socle line as in the other
                            ' attempts.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then  'PERMET DE GERER LES LIGNES 2,3 ET 4 QD LA CASE ET DISABLE REGARDER SI NUMERO NE CORRESPOND PAS A UNE RETENUE'

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The +53 moves the target slot above ctrl. With ctrl at Top 300,
                                ' Left 120, a drop at Top 250, Left 125 gives 250 - 300 + 53 = 3
                                ' and 125 - 120 = 5, both within 10, and the piece snaps to Top
                                ' 247, Left 120.
                                If triangle16_5.Top - ctrl.Top + 53 <= 10 And triangle16_5.Top - ctrl.Top + 53 >= -10 And triangle16_5.Left - ctrl.Left <= 10 And triangle16_5.Left - ctrl.Left >= -10 Then  'meme position

                                    ' The placed piece is below this one, so its h key is read and
                                    ' codes 2 or 4 are accepted; its digit pairs with chiffre1b in
                                    ' row 1.
                                    If couleur = 2 Or couleur = 4 Then    '****couleur correspondante au chiffre qui se trouve a gauche****vaut 1UP 2DOWN 3RIGHT 4LEFT'

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()

                                        chiffre2h = chiffreh                                                                    'attribue le chiffre a la droite

                                        ' Top is set to exactly ctrl.Top - 53, so the equality
                                        ' checks of the follow-ups line up.
                                        triangle16_5.Top = ctrl.Top - 53 : triangle16_5.Left = ctrl.Left : triangle16_5.Enabled = False  'place le chiffre a trouver

                                        trg3 = 1
                                    Else
                                        triangle16_5.Top = triangle16_2.Top
                                        triangle16_5.Left = triangle16_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Follow-up for a placed piece exactly 30 pixels to the left, read on its key d with
            ' codes 3 or 4 accepted.
            If trg3 = 1 Then    'TEST SUR LA DROITE

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle16_5.Left - 30 = ctrl2.Left And triangle16_5.Top = ctrl2.Top Then  'au dessus du bon  chiffre

                                        If couleur = 3 Or couleur = 4 Then 'etait x mais pblm avec lui car le déplace n index

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1 'permet de savoir quelco uleur caher

                                        Else
                                            triangle16_5.Top = triangle16_2.Top
                                            triangle16_5.Left = triangle16_2.Left
                                            triangle16_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Second side follow-up, for a placed piece exactly 30 pixels to the right, read on
            ' its key g with codes 1 or 4 accepted. It writes chiffre3g and sets the same trd3
            ' flag as the left-side check.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle16_5.Left + 30 = ctrl3.Left And triangle16_5.Top = ctrl3.Top Then  'au dessus du bon  chiffre

                                        If couleur = 1 Or couleur = 4 Then 'etait x mais pblm avec lui car le déplace n index

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            chiffre3g = chiffreg

                                            trd3 = 1 'permet de savoir quelco uleur caher

                                        Else
                                            triangle16_5.Top = triangle16_2.Top
                                            triangle16_5.Left = triangle16_2.Left
                                            triangle16_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same occupancy check again. A taken cell undoes the snap and ends the handler before
            ' the form and the counter.
            For h = 1 To 61  'verifie que la case du triangle trouvé est bien disable

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle16_5.Top = ctrl4.Top And triangle16_5.Left = ctrl4.Left And ctrl4.Name <> "triangle16_5" Then
                                    triangle16_5.Enabled = True
                                    triangle16_5.Top = triangle16_2.Top
                                    triangle16_5.Left = triangle16_2.Left
                                    triangle16_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs chiffre2h, the digit of the piece below, with chiffre1b. Row 2 is built
            ' from chiffre3d and chiffre1g when trd3 is set.
            If trg3 = 1 Then

                Dim clcl As New calculseul
                clcl.Show()

                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    clcl.chiffre1.Text = chiffre2h
                    clcl.chiffre2.Text = chiffre1b
                    clcl.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        clcl.chiffre1.Text = chiffre2h
                        clcl.chiffre2.Text = chiffre1b
                    Else
                        clcl.chiffre1.Text = chiffre1b
                        clcl.chiffre2.Text = chiffre2h
                    End If
                    clcl.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        clcl.chiffre1.Text = chiffre2h
                        clcl.chiffre2.Text = chiffre1b
                    Else

                        clcl.chiffre1.Text = chiffre1b
                        clcl.chiffre2.Text = chiffre2h
                    End If

                    clcl.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        clcl.chiffre1.Text = chiffre2h
                        clcl.chiffre2.Text = chiffre1b
                    Else
                        clcl.chiffre1.Text = chiffre1b
                        clcl.chiffre2.Text = chiffre2h
                    End If
                    clcl.signe1.Text = ":"
                End If


                If trd3 = 1 Then

                    If operation = 1 Then

                        clcl.chiffre3.Text = chiffre3d
                        clcl.chiffre4.Text = chiffre1g
                        clcl.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            clcl.chiffre3.Text = chiffre3d
                            clcl.chiffre4.Text = chiffre1g
                        Else
                            clcl.chiffre3.Text = chiffre1g
                            clcl.chiffre4.Text = chiffre3d
                        End If
                        clcl.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            clcl.chiffre3.Text = chiffre3d
                            clcl.chiffre4.Text = chiffre1g
                        Else
                            clcl.chiffre3.Text = chiffre1g
                            clcl.chiffre4.Text = chiffre3d
                        End If
                        clcl.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            clcl.chiffre3.Text = chiffre3d
                            clcl.chiffre4.Text = chiffre1g
                        Else
                            clcl.chiffre3.Text = chiffre1g
                            clcl.chiffre4.Text = chiffre3d
                        End If
                        clcl.signe2.Text = ":"

                    End If
                End If

                If trh3 = 1 Then

                    If operation = 1 Then

                        clcl.chiffre5.Text = chiffre4h
                        clcl.chiffre6.Text = chiffre1b
                        clcl.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            clcl.chiffre5.Text = chiffre4h
                            clcl.chiffre6.Text = chiffre1b
                        Else
                            clcl.chiffre5.Text = chiffre1b
                            clcl.chiffre6.Text = chiffre4h
                        End If
                        clcl.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            clcl.chiffre5.Text = chiffre4h
                            clcl.chiffre6.Text = chiffre1b
                        Else
                            clcl.chiffre5.Text = chiffre1b
                            clcl.chiffre6.Text = chiffre4h
                        End If
                        clcl.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            clcl.chiffre5.Text = chiffre4h
                            clcl.chiffre6.Text = chiffre1b
                        Else
                            clcl.chiffre5.Text = chiffre1b
                            clcl.chiffre6.Text = chiffre4h
                        End If
                        clcl.signe3.Text = ":"

                    End If
                End If

                If trd3 = 0 Then   'verifie si une retenue n à été crée et si le chiffre de la retenu est tjrs caché

                    clcl.chiffre3.Text = "/"
                    clcl.chiffre4.Text = "/"
                    clcl.resultat2.Text = "/"
                    clcl.resultat2.Enabled = False

                End If

                If trh3 = 0 Then

                    clcl.chiffre5.Text = "/"
                    clcl.chiffre6.Text = "/"
                    clcl.resultat3.Text = "/"
                    clcl.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then

                    clcl.total.Text = "/"
                    clcl.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    clcl.m1.Text = nombrechiffre & " x"
                    clcl.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then

                        clcl.m3.Text = nombrechiffre & " x"
                        clcl.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        clcl.m5.Text = nombrechiffre & " x"
                        clcl.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Reaching this point with a found-flag set means a form was opened, because every
        ' rejection after a snap leaves through Exit Sub. compteur shows the running count of such
        ' drops.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If


        ' No neighbour fitted in any attempt, so the piece goes back to triangle16_2's position.
        ' It was never disabled on this path, so Enabled needs no reset here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle16_5.Top = triangle16_2.Top
            triangle16_5.Left = triangle16_2.Left

        End If

    End Sub


End Class
