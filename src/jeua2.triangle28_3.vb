' Handles the release of the draggable piece triangle28_3 inside Panel1. It tries to snap the
' piece against a piece that is already placed, then checks the other sides the piece now touches.
' On success it opens a calculseul window filled with the number pairs that those touching sides
' form. Three anchor positions are tried in turn: to the right of a placed piece, to its left,
' then above it. Each attempt is tracked by flags (trg, trd, trh) that are reset on every release.
' Colours and numbers come from couleur_triangle() and chiffrage() through shared fields: couleur1
' or chiffre is set first, and couleur or chiffred/chiffreg/chiffreh is read right after the call.
' A colour mismatch or an overlap sends the piece back to triangle28_2's position and leaves the
' handler.
Partial Public Class jeua2
    Inherits Form

''' <summary>
''' Runs on every mouse release over triangle28_3. Button 2 exits early, so the placement search
''' below runs for button 1 and for any other button value alike. The piece's own side numbers are
''' fixed here and paired with whatever neighbours the searches find.
''' </summary>
Private Sub triangle28_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle28_3.MouseUpEvent

    ' A right-click shows triangle28_4 in front instead. The placement checks below do not run for
    ' triangle28_3 after a right release.
    If e.button = 2 Then
        triangle28_3.Visible = False
        triangle28_4.Visible = True
        triangle28_4.BringToFront()
        Exit Sub
    End If

    ' _mouseDown is cleared only for button 1. The placement search that follows still runs for
    ' any other button except 2.
    If e.button = 1 Then
        _mouseDown = False
    End If

    ' These nine flags are shared fields, so they are cleared on each release. A 1 left over from
    ' an earlier drop would otherwise open a window or raise the counter for a drop that matched
    ' nothing.
    trg1 = 0
    trd1 = 0
    trh1 = 0
    trg2 = 0
    trd2 = 0
    trh2 = 0
    trg3 = 0
    trd3 = 0
    trh3 = 0


    ' Fixed numbers on this piece. chiffre1g is paired with a neighbour on the left, chiffre1d
    ' with one on the right, and chiffre1b with one below; the calculation window shows each
    ' against the neighbour's number.
    chiffre1g = 8
    chiffre1d = 7
    chiffre1b = 1


    ' First attempt: use an already placed piece as an anchor to the left of triangle28_3. Names
    ' are built as triangle{1..61}_{2,4,6}, so only even-suffixed pieces can serve as anchors.
    ' Every built name is compared with every control in Panel1, giving a 61 x 3 x control-count
    ' scan.
    For a = 1 To 61
        For b = 2 To 6 Step 2


            ' For example, a=5 and b=4 give triangle5_4. Mid(triangle, 9, 12) then returns the
            ' text after the eight letters of "triangle", here 5_4, because 12 exceeds what
            ' remains.
            triangle = "triangle" + CStr(a) + "_" + CStr(b)

            For Each ctrl In Panel1.Controls

                If ctrl.Name = triangle Then
                    ' Enabled = False marks a piece that has already been snapped in place. An
                    ' anchor must also sit higher than socle1.Top minus triangle1_1.Height. With
                    ' socle1.Top 500 and a Height of 53, a piece at Top 446 qualifies but one at
                    ' Top 447 does not.
                    If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                        ' couleur1 must be set before couleur_triangle() runs, because couleur is
                        ' read right after the call. Here the anchor's d-suffixed entry is used,
                        ' for example coul5_4d.
                        couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                        couleur_triangle()
                        ' Tolerance test: the drop counts if triangle28_3 lies within 10 px, on
                        ' both axes, of the spot 30 px to the right of the anchor. Anchor at Left
                        ' 100, Top 200 and a drop at Left 137, Top 195 give offsets of 7 and -5.
                        ' Both are in range, so the piece snaps to Left 130, Top 200.
                        If triangle28_3.Top - ctrl.Top <= 10 And triangle28_3.Top - ctrl.Top >= -10 And triangle28_3.Left - (ctrl.Left + 30) <= 10 And triangle28_3.Left - (ctrl.Left + 30) >= -10 Then
                            ' Only colours 1 and 4 are accepted on this side. Any other colour on
                            ' a nearby anchor aborts the whole drop.
                            If couleur = 1 Or couleur = 4 Then
                                ' Same pattern as the colour lookup: chiffre is set, chiffrage()
                                ' is called, and chiffred is read straight after into chiffre2d
                                ' for the window below.
                                chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                chiffrage()
                                chiffre2d = chiffred

                                ' Snapping to the exact anchor coordinates matters. The later
                                ' neighbour and overlap checks compare positions with = rather
                                ' than with a tolerance.
                                triangle28_3.Top = ctrl.Top
                                triangle28_3.Left = ctrl.Left + 30
                                ' Disabling marks the piece as placed. This is the same test every
                                ' search in this handler uses to recognise fixed pieces.
                                triangle28_3.Enabled = False

                                ' Once trg1 is 1, the second and third attempts are skipped
                                ' entirely.
                                trg1 = 1
                            Else
                                ' A nearby anchor of the wrong colour returns the piece to
                                ' triangle28_2's position and ends the handler. No window opens
                                ' and the counter is left unchanged.
                                triangle28_3.top = triangle28_2.top
                                triangle28_3.left = triangle28_2.left
                                Exit Sub

                            End If

                        End If

                    End If
                End If

            Next

        Next
    Next

    ' With the piece anchored, look for a second placed piece exactly 30 px to its right at the
    ' same Top. That piece's g-suffixed colour must be 2 or 4.
    If trg1 = 1 Then


        For c = 1 To 61
            For d = 2 To 6 Step 2


                triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                For Each ctrl2 In Panel1.Controls

                    If ctrl2.Name = triangle2 Then
                        If ctrl2.Enabled = False Then


                            couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                            couleur_triangle()

                            ' Exact equality with no tolerance: this works only because the piece
                            ' was snapped to whole anchor coordinates above.
                            If triangle28_3.Left + 30 = ctrl2.Left And triangle28_3.Top = ctrl2.Top Then
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                    chiffrage()
                                    ' chiffre3g is later paired with chiffre1d, this piece's
                                    ' right-side number.
                                    chiffre3g = chiffreg

                                    ' trd1 and trh1 decide which extra rows the window fills. Each
                                    ' stays 0 when no matching neighbour is found.
                                    trd1 = 1

                                Else
                                    ' Unlike an anchor mismatch, the piece has already been
                                    ' disabled by the snap, so it is re-enabled before being sent
                                    ' back. Otherwise it would remain marked as placed at
                                    ' triangle28_2's spot.
                                    triangle28_3.top = triangle28_2.top
                                    triangle28_3.left = triangle28_2.left
                                    triangle28_3.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If
                    End If

                Next

            Next
        Next

    End If

    ' Third check of this attempt: a placed piece exactly 53 px lower at the same Left, whose
    ' h-suffixed colour must be 3 or 4. Its number goes to chiffre4h and is paired with chiffre1b.
    If trg1 = 1 Then

        For f = 1 To 61
            For g = 2 To 6 Step 2


                triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                For Each ctrl3 In Panel1.Controls

                    If ctrl3.Name = triangle3 Then
                        If ctrl3.Enabled = False Then


                            couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                            couleur_triangle()

                            If triangle28_3.Top + 53 = ctrl3.Top And triangle28_3.Left = ctrl3.Left Then
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                    chiffrage()
                                    chiffre4h = chiffreh

                                    trh1 = 1

                                Else
                                    triangle28_3.top = triangle28_2.top
                                    triangle28_3.left = triangle28_2.left
                                    triangle28_3.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If
                    End If

                Next

            Next
        Next

    End If

    ' Overlap test. After any snap, a placed odd-suffixed piece (triangle{h}_{1,3,5}) at exactly
    ' this position means the spot is taken, so the piece goes back and the handler ends. The name
    ' check stops triangle28_3, itself odd-suffixed, from matching itself. This loop runs even
    ' when no anchor matched.
    For h = 1 To 61
        For i = 1 To 5 Step 2


            triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

            For Each ctrl4 In Panel1.Controls

                If ctrl4.Name = triangle4 Then
                    If ctrl4.Enabled = False Then


                        If triangle28_3.Top = ctrl4.Top And triangle28_3.Left = ctrl4.Left And ctrl4.Name <> "triangle28_3" Then

                            triangle28_3.Enabled = True
                            triangle28_3.top = triangle28_2.top
                            triangle28_3.left = triangle28_2.left
                            triangle28_3.Enabled = True
                            Exit Sub

                        End If

                    End If
                End If

            Next

        Next
    Next

    ' Only an anchored drop opens a calculseul window. Rows for missing neighbours are blanked
    ' further down.
    If trg1 = 1 Then
        ' A fresh window is created for each successful drop and shown before its fields are
        ' filled.
        Dim fenetre_calcul As calculseul = New calculseul
        fenetre_calcul.Show()

        ' operation selects the sign used in every row. Subtraction (2) and division (4) put the
        ' larger number first: chiffre2d 3 and chiffre1g 8 give 8 - 3. On a tie the else branch
        ' shows chiffre1g first, which reads the same.
        If operation = 1 Then

            fenetre_calcul.chiffre1.Text = CStr(chiffre2d)
            fenetre_calcul.chiffre2.Text = CStr(chiffre1g)
            fenetre_calcul.signe1.Text = "+"

        ElseIf operation = 2 Then
            If chiffre2d > chiffre1g Then
                fenetre_calcul.chiffre1.Text = CStr(chiffre2d)
                fenetre_calcul.chiffre2.Text = CStr(chiffre1g)
            Else
                fenetre_calcul.chiffre1.Text = CStr(chiffre1g)
                fenetre_calcul.chiffre2.Text = CStr(chiffre2d)
            End If
            fenetre_calcul.signe1.Text = "-"

        ElseIf operation = 3 Then
            ' Multiplication picks the order at random. Rnd() returns a value in [0, 1), so Int(2
            ' * Rnd() + 1) is 1 or 2, and mul 1 shows the neighbour's number first. Randomize()
            ' reseeds from the system timer before each draw.
            Randomize()
            mul = Int((2 * Rnd()) + 1)
            If mul = 1 Then
                fenetre_calcul.chiffre1.Text = CStr(chiffre2d)
                fenetre_calcul.chiffre2.Text = CStr(chiffre1g)
            Else
                fenetre_calcul.chiffre1.Text = CStr(chiffre1g)
                fenetre_calcul.chiffre2.Text = CStr(chiffre2d)
            End If
            fenetre_calcul.signe1.Text = "x"

        ElseIf operation = 4 Then
            If chiffre2d > chiffre1g Then

                fenetre_calcul.chiffre1.Text = CStr(chiffre2d)
                fenetre_calcul.chiffre2.Text = CStr(chiffre1g)
            Else
                fenetre_calcul.chiffre1.Text = CStr(chiffre1g)
                fenetre_calcul.chiffre2.Text = CStr(chiffre2d)
            End If
            fenetre_calcul.signe1.Text = ":"
        End If

        ' Second row: the right-hand neighbour's chiffre3g against this piece's chiffre1d, using
        ' the same ordering rules for each operation.
        If trd1 = 1 Then
            If operation = 1 Then

                fenetre_calcul.chiffre3.Text = CStr(chiffre3g)
                fenetre_calcul.chiffre4.Text = CStr(chiffre1d)
                fenetre_calcul.signe2.Text = "+"

            ElseIf operation = 2 Then
                If chiffre3g > chiffre1d Then
                    fenetre_calcul.chiffre3.Text = CStr(chiffre3g)
                    fenetre_calcul.chiffre4.Text = CStr(chiffre1d)
                Else
                    fenetre_calcul.chiffre3.Text = CStr(chiffre1d)
                    fenetre_calcul.chiffre4.Text = CStr(chiffre3g)
                End If
                fenetre_calcul.signe2.Text = "-"


            ElseIf operation = 3 Then
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    fenetre_calcul.chiffre3.Text = CStr(chiffre3g)
                    fenetre_calcul.chiffre4.Text = CStr(chiffre1d)
                Else
                    fenetre_calcul.chiffre3.Text = CStr(chiffre1d)
                    fenetre_calcul.chiffre4.Text = CStr(chiffre3g)
                End If
                fenetre_calcul.signe2.Text = "x"

            ElseIf operation = 4 Then
                If chiffre3g > chiffre1d Then
                    fenetre_calcul.chiffre3.Text = CStr(chiffre3g)
                    fenetre_calcul.chiffre4.Text = CStr(chiffre1d)
                Else
                    fenetre_calcul.chiffre3.Text = CStr(chiffre1d)
                    fenetre_calcul.chiffre4.Text = CStr(chiffre3g)
                End If
                fenetre_calcul.signe2.Text = ":"
            End If
        End If

        ' Third row: the lower neighbour's chiffre4h against chiffre1b, again using the same
        ' ordering rules.
        If trh1 = 1 Then
            If operation = 1 Then

                fenetre_calcul.chiffre5.Text = CStr(chiffre4h)
                fenetre_calcul.chiffre6.Text = CStr(chiffre1b)
                fenetre_calcul.signe3.Text = "+"

            ElseIf operation = 2 Then
                If chiffre4h > chiffre1b Then
                    fenetre_calcul.chiffre5.Text = CStr(chiffre4h)
                    fenetre_calcul.chiffre6.Text = CStr(chiffre1b)
                Else
                    fenetre_calcul.chiffre5.Text = CStr(chiffre1b)
                    fenetre_calcul.chiffre6.Text = CStr(chiffre4h)
                End If
                fenetre_calcul.signe3.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    fenetre_calcul.chiffre5.Text = CStr(chiffre4h)
                    fenetre_calcul.chiffre6.Text = CStr(chiffre1b)
                Else
                    fenetre_calcul.chiffre5.Text = CStr(chiffre1b)
                    fenetre_calcul.chiffre6.Text = CStr(chiffre4h)
                End If
                fenetre_calcul.signe3.Text = "x"

            ElseIf operation = 4 Then
                If chiffre4h > chiffre1b Then

                    fenetre_calcul.chiffre5.Text = CStr(chiffre4h)
                    fenetre_calcul.chiffre6.Text = CStr(chiffre1b)
                Else
                    fenetre_calcul.chiffre5.Text = CStr(chiffre1b)
                    fenetre_calcul.chiffre6.Text = CStr(chiffre4h)
                End If
                fenetre_calcul.signe3.Text = ":"
            End If
        End If

        ' Rows for sides with no neighbour are filled with slashes and their result box is
        ' disabled, so only matched rows take an answer. The total is disabled only when both
        ' extra rows are missing, which leaves a single row.
        If trd1 = 0 Then

            fenetre_calcul.chiffre3.Text = "/"
            fenetre_calcul.chiffre4.Text = "/"

            fenetre_calcul.resultat2.Text = "/"
            fenetre_calcul.resultat2.Enabled = False

        End If

        If trh1 = 0 Then

            fenetre_calcul.chiffre5.Text = "/"
            fenetre_calcul.chiffre6.Text = "/"

            fenetre_calcul.resultat3.Text = "/"
            fenetre_calcul.resultat3.Enabled = False

        End If

        If trd1 = 0 And trh1 = 0 Then

            fenetre_calcul.total.Text = "/"
            fenetre_calcul.total.Enabled = False

        End If


        ' When chiffremultiple is 1, the m labels of each shown row get nombrechiffre followed by
        ' " x". Row 1 always gets them, because it exists whenever this block runs.
        If chiffremultiple = 1 Then

            fenetre_calcul.m1.Text = CStr(nombrechiffre) + " x"
            fenetre_calcul.m2.Text = CStr(nombrechiffre) + " x"

            If trd1 = 1 Then
                fenetre_calcul.m3.Text = CStr(nombrechiffre) + " x"
                fenetre_calcul.m4.Text = CStr(nombrechiffre) + " x"
            End If

            If trh1 = 1 Then
                fenetre_calcul.m5.Text = CStr(nombrechiffre) + " x"
                fenetre_calcul.m6.Text = CStr(nombrechiffre) + " x"
            End If

        End If


    End If


    ' Second attempt, run only when no left-hand anchor matched. A placed piece is used as an
    ' anchor to the right of triangle28_3, which aims for the spot 30 px to the anchor's left. The
    ' anchor's g colour must be 2 or 4.
    If trg1 = 0 Then

        For a = 1 To 61
            For b = 2 To 6 Step 2

                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                            couleur_triangle()
                            ' Example: anchor at Left 200, Top 100 and a drop at Left 178, Top
                            ' 104. The offsets 178 - 170 = 8 and 4 are both within 10, so the
                            ' piece snaps to Left 170, Top 100.
                            If triangle28_3.Top - ctrl.Top <= 10 And triangle28_3.Top - ctrl.Top >= -10 And triangle28_3.Left - (ctrl.Left - 30) <= 10 And triangle28_3.Left - (ctrl.Left - 30) >= -10 Then
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                    chiffrage()
                                    chiffre2g = chiffreg

                                    triangle28_3.Top = ctrl.Top
                                    triangle28_3.Left = ctrl.Left - 30
                                    triangle28_3.Enabled = False
                                    trg2 = 1
                                    ' gauche is set only by this attempt and is not read anywhere
                                    ' in this handler.
                                    gauche = 1

                                Else
                                    triangle28_3.top = triangle28_2.top
                                    triangle28_3.left = triangle28_2.left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If

                Next

            Next
        Next

        ' Look for a placed piece exactly 30 px to the left at the same Top. Its d colour must be
        ' 1 or 4, and its number, chiffre3d, is paired with chiffre1g.
        If trg2 = 1 Then


            For c = 1 To 61
                For d = 2 To 6 Step 2


                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                couleur_triangle()

                                If triangle28_3.Left - 30 = ctrl2.Left And triangle28_3.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                        chiffrage()
                                        chiffre3d = chiffred

                                        trd2 = 1

                                    Else
                                        triangle28_3.top = triangle28_2.top
                                        triangle28_3.left = triangle28_2.left
                                        triangle28_3.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If

                    Next

                Next
            Next


        End If

        ' Lower neighbour, with the same rule as in the first attempt: 53 px down, same Left,
        ' colour 3 or 4.
        If trg2 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()

                                If triangle28_3.Top + 53 = ctrl3.Top And triangle28_3.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh2 = 1

                                    Else
                                        triangle28_3.top = triangle28_2.top
                                        triangle28_3.left = triangle28_2.left
                                        triangle28_3.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If

                    Next

                Next
            Next

        End If


        ' Same overlap test as after the first attempt, applied to the position just snapped to.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            If triangle28_3.Top = ctrl4.Top And triangle28_3.Left = ctrl4.Left And ctrl4.Name <> "triangle28_3" Then

                                triangle28_3.Enabled = True
                                triangle28_3.top = triangle28_2.top
                                triangle28_3.left = triangle28_2.left
                                triangle28_3.Enabled = True
                                Exit Sub

                            End If

                        End If
                    End If

                Next

            Next
        Next

        ' Window for an anchor on the right. Row 1 pairs the anchor's chiffre2g with this piece's
        ' chiffre1d. Row 2 pairs the left neighbour's chiffre3d with chiffre1g, and row 3 pairs
        ' chiffre4h with chiffre1b.
        If trg2 = 1 Then
            Dim fenetre_calcul As calculseul = New calculseul
            fenetre_calcul.Show()

            If operation = 1 Then
                fenetre_calcul.chiffre1.Text = CStr(chiffre2g)
                fenetre_calcul.chiffre2.Text = CStr(chiffre1d)
                fenetre_calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                If chiffre2g > chiffre1d Then
                    fenetre_calcul.chiffre1.Text = CStr(chiffre2g)
                    fenetre_calcul.chiffre2.Text = CStr(chiffre1d)
                Else
                    fenetre_calcul.chiffre1.Text = CStr(chiffre1d)
                    fenetre_calcul.chiffre2.Text = CStr(chiffre2g)
                End If
                fenetre_calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    fenetre_calcul.chiffre1.Text = CStr(chiffre2g)
                    fenetre_calcul.chiffre2.Text = CStr(chiffre1d)
                Else
                    fenetre_calcul.chiffre1.Text = CStr(chiffre1d)
                    fenetre_calcul.chiffre2.Text = CStr(chiffre2g)
                End If
                fenetre_calcul.signe1.Text = "x"

            ElseIf operation = 4 Then
                If chiffre2g > chiffre1d Then
                    fenetre_calcul.chiffre1.Text = CStr(chiffre2g)
                    fenetre_calcul.chiffre2.Text = CStr(chiffre1d)
                Else
                    fenetre_calcul.chiffre1.Text = CStr(chiffre1d)
                    fenetre_calcul.chiffre2.Text = CStr(chiffre2g)
                End If
                fenetre_calcul.signe1.Text = ":"
            End If

            If trd2 = 1 Then
                If operation = 1 Then
                    fenetre_calcul.chiffre3.Text = CStr(chiffre3d)
                    fenetre_calcul.chiffre4.Text = CStr(chiffre1g)
                    fenetre_calcul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3d > chiffre1g Then
                        fenetre_calcul.chiffre3.Text = CStr(chiffre3d)
                        fenetre_calcul.chiffre4.Text = CStr(chiffre1g)
                    Else
                        fenetre_calcul.chiffre3.Text = CStr(chiffre1g)
                        fenetre_calcul.chiffre4.Text = CStr(chiffre3d)
                    End If
                    fenetre_calcul.signe2.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre_calcul.chiffre3.Text = CStr(chiffre3d)
                        fenetre_calcul.chiffre4.Text = CStr(chiffre1g)
                    Else
                        fenetre_calcul.chiffre3.Text = CStr(chiffre1g)
                        fenetre_calcul.chiffre4.Text = CStr(chiffre3d)
                    End If
                    fenetre_calcul.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3d > chiffre1g Then
                        fenetre_calcul.chiffre3.Text = CStr(chiffre3d)
                        fenetre_calcul.chiffre4.Text = CStr(chiffre1g)
                    Else
                        fenetre_calcul.chiffre3.Text = CStr(chiffre1g)
                        fenetre_calcul.chiffre4.Text = CStr(chiffre3d)
                    End If
                    fenetre_calcul.signe2.Text = ":"
                End If
            End If

            If trh2 = 1 Then
                If operation = 1 Then

                    fenetre_calcul.chiffre5.Text = CStr(chiffre4h)
                    fenetre_calcul.chiffre6.Text = CStr(chiffre1b)
                    fenetre_calcul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        fenetre_calcul.chiffre5.Text = CStr(chiffre4h)
                        fenetre_calcul.chiffre6.Text = CStr(chiffre1b)
                    Else
                        fenetre_calcul.chiffre5.Text = CStr(chiffre1b)
                        fenetre_calcul.chiffre6.Text = CStr(chiffre4h)
                    End If
                    fenetre_calcul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre_calcul.chiffre5.Text = CStr(chiffre4h)
                        fenetre_calcul.chiffre6.Text = CStr(chiffre1b)
                    Else
                        fenetre_calcul.chiffre5.Text = CStr(chiffre1b)
                        fenetre_calcul.chiffre6.Text = CStr(chiffre4h)
                    End If
                    fenetre_calcul.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then

                        fenetre_calcul.chiffre5.Text = CStr(chiffre4h)
                        fenetre_calcul.chiffre6.Text = CStr(chiffre1b)
                    Else
                        fenetre_calcul.chiffre5.Text = CStr(chiffre1b)
                        fenetre_calcul.chiffre6.Text = CStr(chiffre4h)
                    End If
                    fenetre_calcul.signe3.Text = ":"
                End If
            End If

            ' Blanking and the total rule match the first attempt, keyed here on trd2 and trh2.
            If trd2 = 0 Then

                fenetre_calcul.chiffre3.Text = "/"
                fenetre_calcul.chiffre4.Text = "/"

                fenetre_calcul.resultat2.Text = "/"
                fenetre_calcul.resultat2.Enabled = False

            End If

            If trh2 = 0 Then

                fenetre_calcul.chiffre5.Text = "/"
                fenetre_calcul.chiffre6.Text = "/"

                fenetre_calcul.resultat3.Text = "/"
                fenetre_calcul.resultat3.Enabled = False

            End If

            If trd2 = 0 And trh2 = 0 Then

                fenetre_calcul.total.Text = "/"
                fenetre_calcul.total.Enabled = False

            End If

            If chiffremultiple = 1 Then

                fenetre_calcul.m1.Text = CStr(nombrechiffre) + " x"
                fenetre_calcul.m2.Text = CStr(nombrechiffre) + " x"

                If trd2 = 1 Then
                    fenetre_calcul.m3.Text = CStr(nombrechiffre) + " x"
                    fenetre_calcul.m4.Text = CStr(nombrechiffre) + " x"
                End If

                If trh2 = 1 Then
                    fenetre_calcul.m5.Text = CStr(nombrechiffre) + " x"
                    fenetre_calcul.m6.Text = CStr(nombrechiffre) + " x"
                End If


            End If


        End If

    End If

    ' Third attempt, run only when neither side anchor matched. A placed piece is used as the one
    ' beneath, with triangle28_3 aiming 53 px above it at the same Left. The anchor's h colour
    ' must be 3 or 4.
    If trg1 = 0 And trg2 = 0 Then

        For a = 1 To 61
            For b = 2 To 6 Step 2

                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                            couleur_triangle()
                            ' Top - ctrl.Top + 53 measures the distance from the spot 53 px above
                            ' the anchor. Anchor Top 300 and drop Top 250 give 3, which is in
                            ' range, so the piece snaps to Top 247.
                            If triangle28_3.Top - ctrl.Top + 53 <= 10 And triangle28_3.Top - ctrl.Top + 53 >= -10 And triangle28_3.Left - ctrl.Left <= 10 And triangle28_3.Left - ctrl.Left >= -10 Then
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                    chiffrage()
                                    chiffre2h = chiffreh

                                    triangle28_3.Top = ctrl.Top - 53
                                    triangle28_3.Left = ctrl.Left
                                    triangle28_3.Enabled = False

                                    trg3 = 1

                                Else
                                    triangle28_3.top = triangle28_2.top
                                    triangle28_3.left = triangle28_2.left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If

                Next

            Next
        Next

        ' Left neighbour of the raised piece: exactly 30 px to the left at the same Top, with d
        ' colour 1 or 4. Its number goes into chiffre3d.
        If trg3 = 1 Then


            For c = 1 To 61
                For d = 2 To 6 Step 2


                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                couleur_triangle()

                                If triangle28_3.Left - 30 = ctrl2.Left And triangle28_3.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                        chiffrage()
                                        chiffre3d = chiffred

                                        trd3 = 1

                                    Else
                                        triangle28_3.top = triangle28_2.top
                                        triangle28_3.left = triangle28_2.left
                                        triangle28_3.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If

                    Next

                Next
            Next


        End If

        ' Right neighbour check: a placed piece exactly 30 px to the right at the same Top, whose
        ' g colour must be 2 or 4. A mismatch sends the piece back re-enabled and ends the
        ' handler.
        If trg3 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                couleur_triangle()

                                If triangle28_3.Left + 30 = ctrl3.Left And triangle28_3.Top = ctrl3.Top Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd3 = 1

                                    Else
                                        triangle28_3.top = triangle28_2.top
                                        triangle28_3.left = triangle28_2.left
                                        triangle28_3.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If

                    Next

                Next
            Next

        End If

        ' Overlap test again, this time for the raised position.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            If triangle28_3.Top = ctrl4.Top And triangle28_3.Left = ctrl4.Left And ctrl4.Name <> "triangle28_3" Then

                                triangle28_3.Enabled = True
                                triangle28_3.top = triangle28_2.top
                                triangle28_3.left = triangle28_2.left
                                triangle28_3.Enabled = True
                                Exit Sub

                            End If

                        End If
                    End If

                Next

            Next
        Next

        ' Window for an anchor beneath. Row 1 pairs chiffre2h with chiffre1b, and rows 2 and 3 are
        ' filled only when trd3 and trh3 respectively are 1.
        If trg3 = 1 Then
            Dim fenetre_calcul As calculseul = New calculseul
            fenetre_calcul.Show()

            If operation = 1 Then
                fenetre_calcul.chiffre1.Text = CStr(chiffre2h)
                fenetre_calcul.chiffre2.Text = CStr(chiffre1b)
                fenetre_calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                If chiffre2h > chiffre1b Then
                    fenetre_calcul.chiffre1.Text = CStr(chiffre2h)
                    fenetre_calcul.chiffre2.Text = CStr(chiffre1b)
                Else
                    fenetre_calcul.chiffre1.Text = CStr(chiffre1b)
                    fenetre_calcul.chiffre2.Text = CStr(chiffre2h)
                End If
                fenetre_calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    fenetre_calcul.chiffre1.Text = CStr(chiffre2h)
                    fenetre_calcul.chiffre2.Text = CStr(chiffre1b)
                Else
                    fenetre_calcul.chiffre1.Text = CStr(chiffre1b)
                    fenetre_calcul.chiffre2.Text = CStr(chiffre2h)
                End If
                fenetre_calcul.signe1.Text = "x"

            ElseIf operation = 4 Then
                If chiffre2h > chiffre1b Then
                    fenetre_calcul.chiffre1.Text = CStr(chiffre2h)
                    fenetre_calcul.chiffre2.Text = CStr(chiffre1b)
                Else
                    fenetre_calcul.chiffre1.Text = CStr(chiffre1b)
                    fenetre_calcul.chiffre2.Text = CStr(chiffre2h)
                End If
                fenetre_calcul.signe1.Text = ":"
            End If

            If trd3 = 1 Then
                If operation = 1 Then
                    fenetre_calcul.chiffre3.Text = CStr(chiffre3d)
                    fenetre_calcul.chiffre4.Text = CStr(chiffre1g)
                    fenetre_calcul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3d > chiffre1g Then
                        fenetre_calcul.chiffre3.Text = CStr(chiffre3d)
                        fenetre_calcul.chiffre4.Text = CStr(chiffre1g)
                    Else
                        fenetre_calcul.chiffre3.Text = CStr(chiffre1g)
                        fenetre_calcul.chiffre4.Text = CStr(chiffre3d)
                    End If
                    fenetre_calcul.signe2.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre_calcul.chiffre3.Text = CStr(chiffre3d)
                        fenetre_calcul.chiffre4.Text = CStr(chiffre1g)
                    Else
                        fenetre_calcul.chiffre3.Text = CStr(chiffre1g)
                        fenetre_calcul.chiffre4.Text = CStr(chiffre3d)
                    End If
                    fenetre_calcul.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3d > chiffre1g Then
                        fenetre_calcul.chiffre3.Text = CStr(chiffre3d)
                        fenetre_calcul.chiffre4.Text = CStr(chiffre1g)
                    Else
                        fenetre_calcul.chiffre3.Text = CStr(chiffre1g)
                        fenetre_calcul.chiffre4.Text = CStr(chiffre3d)
                    End If
                    fenetre_calcul.signe2.Text = ":"
                End If
            End If

            If trh3 = 1 Then
                If operation = 1 Then

                    fenetre_calcul.chiffre5.Text = CStr(chiffre4h)
                    fenetre_calcul.chiffre6.Text = CStr(chiffre1b)
                    fenetre_calcul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        fenetre_calcul.chiffre5.Text = CStr(chiffre4h)
                        fenetre_calcul.chiffre6.Text = CStr(chiffre1b)
                    Else
                        fenetre_calcul.chiffre5.Text = CStr(chiffre1b)
                        fenetre_calcul.chiffre6.Text = CStr(chiffre4h)
                    End If
                    fenetre_calcul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre_calcul.chiffre5.Text = CStr(chiffre4h)
                        fenetre_calcul.chiffre6.Text = CStr(chiffre1b)
                    Else
                        fenetre_calcul.chiffre5.Text = CStr(chiffre1b)
                        fenetre_calcul.chiffre6.Text = CStr(chiffre4h)
                    End If
                    fenetre_calcul.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then

                        fenetre_calcul.chiffre5.Text = CStr(chiffre4h)
                        fenetre_calcul.chiffre6.Text = CStr(chiffre1b)
                    Else
                        fenetre_calcul.chiffre5.Text = CStr(chiffre1b)
                        fenetre_calcul.chiffre6.Text = CStr(chiffre4h)
                    End If
                    fenetre_calcul.signe3.Text = ":"
                End If
            End If

            ' Blanking and the total rule match the earlier windows, keyed here on trd3 and trh3.
            If trd3 = 0 Then

                fenetre_calcul.chiffre3.Text = "/"
                fenetre_calcul.chiffre4.Text = "/"

                fenetre_calcul.resultat2.Text = "/"
                fenetre_calcul.resultat2.Enabled = False

            End If

            If trh3 = 0 Then

                fenetre_calcul.chiffre5.Text = "/"
                fenetre_calcul.chiffre6.Text = "/"

                fenetre_calcul.resultat3.Text = "/"
                fenetre_calcul.resultat3.Enabled = False

            End If

            If trd3 = 0 And trh3 = 0 Then

                fenetre_calcul.total.Text = "/"
                fenetre_calcul.total.Enabled = False

            End If

            If chiffremultiple = 1 Then

                fenetre_calcul.m1.Text = CStr(nombrechiffre) + " x"
                fenetre_calcul.m2.Text = CStr(nombrechiffre) + " x"

                If trd3 = 1 Then
                    fenetre_calcul.m3.Text = CStr(nombrechiffre) + " x"
                    fenetre_calcul.m4.Text = CStr(nombrechiffre) + " x"
                End If

                If trh3 = 1 Then
                    fenetre_calcul.m5.Text = CStr(nombrechiffre) + " x"
                    fenetre_calcul.m6.Text = CStr(nombrechiffre) + " x"
                End If

            End If

        End If

    End If

    ' The counter rises once per successful drop, whichever attempt succeeded. At most one trg
    ' flag can be 1, because each later attempt runs only when the earlier ones failed.
    If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then compteurtriangle = compteurtriangle + 1 : compteur.Text = CStr(compteurtriangle)

    ' If no attempt found a qualifying anchor, the piece returns to triangle28_2's position. No
    ' Exit Sub is needed because nothing follows.
    If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
        triangle28_3.top = triangle28_2.top
        triangle28_3.left = triangle28_2.left
    End If

End Sub


End Class
