' Handles the mouse being released over the picture control triangle23_2 on Panel1: a right click
' swaps it for triangle23_3, and any other button tries to attach it to a disabled piece named
' triangle{n}_1, _3 or _5. Attachment is tried in a fixed order (to the right of such a piece,
' then to its left, then below it), and each later attempt runs only when the earlier ones set no
' flag. After a snap, the same pass looks for further exact neighbours and refuses the drop if an
' even-suffixed placed piece already sits on the spot. Otherwise it opens a calculseul form whose
' rows pair the neighbours' side values, read through chiffrage, with this piece's own values
' chiffre1g, chiffre1d and chiffre1h. The flags, the chiffre values, couleur, mul and the counter
' compteurtriangle are not locals, so each call resets or overwrites them, and the helpers
' couleur_triangle and chiffrage communicate only through them.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' A left release ends in one of two ways. Either the piece snaps, a calculseul form opens and
    ''' compteurtriangle goes up, or the piece is sent back to triangle23_1's Top and Left. Every
    ''' early Return skips both the form and the counter update, so a refused drop leaves compteur
    ''' unchanged.
    ''' </summary>
    Private Sub triangle23_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle23_2.MouseUpEvent

        ' Each of these forms is created only in the branch whose anchor flag (trg1, trg2 or trg3)
        ' is 1. Those flags cannot both be set, because each later search runs only while the
        ' earlier flags are 0, so at most one form opens per release.
        Dim oform1 As calculseul
        Dim oform2 As calculseul
        Dim oform3 As calculseul
        'bouton droit
        If e.button = 2 Then
            ' The rest of the handler does not run after a right click, so triangle23_2's position
            ' is not tested while that piece is hidden.
            triangle23_2.Visible = False
            triangle23_3.Visible = True
            ' BringToFront puts triangle23_3 at the top of Panel1's z-order, so it is drawn over
            ' any control it overlaps.
            triangle23_3.BringToFront()
            Return
        End If
        'bouton gauche
        If e.button = 1 Then
            ' Only the drag flag depends on the left button. The placement logic below runs for
            ' every button except 2, which has already returned.
            _mouseDown = False
        End If

        ' All nine detection flags are cleared on each release because they outlive the call. A
        ' value left from an earlier drop would otherwise open a form or fill a row for a
        ' neighbour that is not there now. The trg flags mark which attachment succeeded; the trd
        ' and trh flags mark the extra neighbours found for it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own side values. Each operand row pairs one of them with the
        ' value read from the touching side of a neighbour. For example, in the right-hand
        ' attachment chiffre1g (3) meets the anchor's d value.
        chiffre1g = 3
        chiffre1d = 8
        chiffre1h = 7

        'triangle1

        For a = 1 To 61 Step 1
            ' The names scanned run from "triangle1_1" to "triangle61_5" with odd suffixes 1, 3
            ' and 5 only. Because triangle23_2 has an even suffix, it is never taken as its own
            ' anchor. Each name costs a full pass over Panel1.Controls, so one search makes 61 × 3
            ' = 183 passes.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Pieces are found by Name alone, so a renamed control drops out of every search
                ' in this handler.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as anchors, and a snapped piece is disabled
                        ' below, so Enabled = False is what marks a piece as placed. The Top test
                        ' accepts a drop only while its top edge is above socle1.Top minus one
                        ' piece height. For example, with socle1.Top 500 and triangle1_1.Height
                        ' 50, Top must be less than 450; a lower drop matches nothing and ends
                        ' with the piece sent back.
                        If ctrl.Enabled = False And triangle23_2.Top < socle1.Top - triangle1_1.Height Then

                            'chargement des couleurs
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' Mid(triangle, 9, 12) drops the 8-character "triangle" prefix, so
                            ' "triangle12_3" gives couleur1 = "coul12_3d". couleur1 is set just
                            ' before couleur_triangle() and couleur is read just after it, so the
                            ' call has to stay between them.
                            couleur_triangle()
                            'couleur du triangle connu 
                            If triangle23_2.Top - ctrl.Top <= 10 And triangle23_2.Top - ctrl.Top >= -10 And triangle23_2.Left - (ctrl.Left + 30) <= 10 And triangle23_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' The drop counts when triangle23_2 is within 10 px, on both axes,
                                ' of the spot at ctrl's Top and 30 px right of ctrl's Left.
                                ' Example: ctrl at Top 100, Left 200 gives the spot (100, 230); a
                                ' drop at (106, 224) differs by 6 and -6 and is tested. A couleur
                                ' of 1 or 4 accepts the match; any other value rejects the drop.
                                If couleur = 1 Or couleur = 4 Then
                                    'chargement du chiffre du triangle connu
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre names the same "coul…d" key as couleur1. chiffrage()
                                    ' runs with it set and chiffred is read right after, so the
                                    ' anchor's d value ends up in chiffre2d.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    'deplacement du triangle en position gauche
                                    triangle23_2.Top = ctrl.Top
                                    ' Snapping to the exact spot matters because the neighbour and
                                    ' occupancy tests below compare positions with = and no
                                    ' tolerance. Disabling the piece marks it as placed for later
                                    ' searches. The loops keep running after a match, so any later
                                    ' anchor is tested against the new, snapped position.
                                    triangle23_2.Left = ctrl.Left + 30
                                    triangle23_2.Enabled = False
                                    'detection triangle
                                    trg1 = 1
                                Else
                                    ' With the wrong value on the touching side, the piece goes
                                    ' back to triangle23_1's position. The handler then stops
                                    ' before any form opens or the counter changes.
                                    triangle23_2.Top = triangle23_1.Top
                                    triangle23_2.Left = triangle23_1.Left
                                    Return
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ''triangle1g
        'si trg1=1 alors.......
        If trg1 = 1 Then
            ' This search runs only after a right-hand attachment. It looks for a placed
            ' odd-suffixed piece lying exactly 30 px further right on the same Top, whose "g" side
            ' must match.
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor search, the neighbour searches apply no socle1
                            ' limit and no 10 px window.
                            If ctrl2.Enabled = False Then

                                'chargement des couleurs
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                ' The key ends in "g" here, so couleur reflects the neighbour's g
                                ' side.
                                couleur_triangle()
                                'couleur du triangle connu 
                                If triangle23_2.Left + 30 = ctrl2.Left And triangle23_2.Top = ctrl2.Top Then
                                    ' Only exact positions qualify. Once the piece is snapped at
                                    ' (100, 230), a neighbour at (100, 260) is tested and one at
                                    ' (100, 262) is not. A couleur of 3 or 4 accepts it; anything
                                    ' else refuses the whole drop.
                                    If couleur = 3 Or couleur = 4 Then
                                        'chargement du chiffre du triangle connu
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second operand row, where it is
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        'detection triangle
                                        trd1 = 1
                                    Else
                                        ' A mismatch here sends the piece back and re-enables it,
                                        ' undoing the Enabled = False set by the snap. Without
                                        ' that, the disabled-control searches would treat it as
                                        ' placed at triangle23_1's spot. chiffre2d keeps the value
                                        ' already read.
                                        triangle23_2.Top = triangle23_1.Top
                                        triangle23_2.Left = triangle23_1.Left
                                        triangle23_2.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        'triangle1h
        'si trg1=1 alors.......
        If trg1 = 1 Then
            ' This third search looks for a placed piece exactly 53 px above (its Top equals
            ' triangle23_2.Top - 53) with the same Left, whose "b" side must be couleur 2 or 4.
            ' Example: a piece snapped at Top 153 tests a piece at Top 100 in the same column.
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                'chargement des couleurs
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                'couleur du triangle connu 
                                If triangle23_2.Top - 53 = ctrl3.Top And triangle23_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        'chargement du chiffre du triangle connu
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is also written by the left-hand attachment.
                                        ' It is read only when trh1 or trh2 is 1 in the same call,
                                        ' so a stale value never reaches a form.
                                        chiffre4b = chiffreb
                                        'detection triangle
                                        trh1 = 1
                                    Else
                                        ' As with the right-hand neighbour, a wrong colour on the
                                        ' upper side undoes the snap and ends the handler with no
                                        ' form and no count.
                                        triangle23_2.Top = triangle23_1.Top
                                        triangle23_2.Left = triangle23_1.Left
                                        triangle23_2.Enabled = True
                                        Return
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        'placement triangle2 sur triangle1 vide
        For h = 1 To 61 Step 1
            ' This occupancy check scans the even-suffixed names (2, 4, 6), the family
            ' triangle23_2 belongs to. If a placed one already sits at exactly this Top and Left,
            ' the drop is refused. It also runs when trg1 is 0, where the piece has not been
            ' moved.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle23_2 is itself disabled
                            ' after a snap. It would otherwise match its own position and every
                            ' drop would be refused.
                            If triangle23_2.Top = ctrl4.Top And triangle23_2.Left = ctrl4.Left And ctrl4.Name <> "triangle23_2" Then
                                triangle23_2.Enabled = True
                                triangle23_2.Top = triangle23_1.Top
                                triangle23_2.Left = triangle23_1.Left
                                triangle23_2.Enabled = True
                                Return
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '____________________________________________________________________________________
        If trg1 = 1 Then
            'placement places vides  triangle1
            'initialisation des variables
            '%%%%%%%%%%%nouvel ordre%%%%%%%%%%%
            'chargement barre de proposition 1 
            oform1 = New calculseul
            ' A new calculseul form is created for each successful placement and filled after
            ' Show. Rows without a neighbour get "/" placeholders further down.
            oform1.Show()

            'parametrage 1
            If operation = 1 Then
                'parametrage addition
                oform1.chiffre1.Text = chiffre2d
                ' Addition keeps a fixed order: the anchor's value first, this piece's value
                ' second. Example: chiffre2d 5 and chiffre1g 3 show as 5 + 3.
                oform1.chiffre2.Text = chiffre1g
                oform1.signe1.Text = "+"
            ElseIf operation = 2 Then
                'parametrage soustraction
                If chiffre2d > chiffre1g Then
                    ' Subtraction puts the larger value first so the shown difference is not
                    ' negative. On a tie the Else branch runs, which shows the same two values.
                    ' Example: chiffre2d 2 and chiffre1g 3 show as 3 - 2.
                    oform1.chiffre1.Text = chiffre2d
                    oform1.chiffre2.Text = chiffre1g
                Else
                    oform1.chiffre1.Text = chiffre1g
                    oform1.chiffre2.Text = chiffre2d
                End If
                oform1.signe1.Text = "-"
            ElseIf operation = 3 Then
                'parametrage multiplication
                Randomize()
                ' Rnd() returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. A 1 keeps the anchor's value first and a 2 swaps them. Example: Rnd() 0.7
                ' gives 2.4, so mul is 2 and chiffre1g comes first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    oform1.chiffre1.Text = chiffre2d
                    oform1.chiffre2.Text = chiffre1g
                Else
                    oform1.chiffre1.Text = chiffre1g
                    oform1.chiffre2.Text = chiffre2d
                End If
                oform1.signe1.Text = "x"
            ElseIf operation = 4 Then
                'parametrage division
                If chiffre2d > chiffre1g Then
                    ' Division uses the same larger-first order as subtraction. For an operation
                    ' value outside 1 to 4, the row's numbers and signe1 are left untouched.
                    oform1.chiffre1.Text = chiffre2d
                    oform1.chiffre2.Text = chiffre1g
                Else
                    oform1.chiffre1.Text = chiffre1g
                    oform1.chiffre2.Text = chiffre2d
                End If
                oform1.signe1.Text = ":"
            End If

            'parametrage 2
            If trd1 = 1 Then
                ' The second row is filled only when the right-hand neighbour was found. It pairs
                ' chiffre3g with chiffre1d under the same per-operation ordering as row one.
                If operation = 1 Then
                    'parametrage addition
                    oform1.chiffre3.Text = chiffre3g
                    oform1.chiffre4.Text = chiffre1d
                    oform1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    'parametrage soustraction
                    If chiffre3g > chiffre1d Then
                        oform1.chiffre3.Text = chiffre3g
                        oform1.chiffre4.Text = chiffre1d
                    Else
                        oform1.chiffre3.Text = chiffre1d
                        oform1.chiffre4.Text = chiffre3g
                    End If
                    oform1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    'parametrage multiplication
                    Randomize()
                    ' mul is drawn again for each row, so two rows of one multiplication form can
                    ' come out in different orders.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        oform1.chiffre3.Text = chiffre3g
                        oform1.chiffre4.Text = chiffre1d
                    Else
                        oform1.chiffre3.Text = chiffre1d
                        oform1.chiffre4.Text = chiffre3g
                    End If
                    oform1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    'parametrage division
                    If chiffre3g > chiffre1d Then
                        oform1.chiffre3.Text = chiffre3g
                        oform1.chiffre4.Text = chiffre1d
                    Else
                        oform1.chiffre3.Text = chiffre1d
                        oform1.chiffre4.Text = chiffre3g
                    End If
                    oform1.signe2.Text = ":"
                End If
            End If

            'parametrage 3
            If trh1 = 1 Then
                ' The third row pairs the upper neighbour's chiffre4b with chiffre1h, again only
                ' when that neighbour was found.
                If operation = 1 Then
                    'parametrage addition
                    oform1.chiffre5.Text = chiffre4b
                    oform1.chiffre6.Text = chiffre1h
                    oform1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    'parametrage soustraction
                    If chiffre4b > chiffre1h Then
                        oform1.chiffre5.Text = chiffre4b
                        oform1.chiffre6.Text = chiffre1h
                    Else
                        oform1.chiffre5.Text = chiffre1h
                        oform1.chiffre6.Text = chiffre4b
                    End If
                    oform1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    'parametrage multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        oform1.chiffre5.Text = chiffre4b
                        oform1.chiffre6.Text = chiffre1h
                    Else
                        oform1.chiffre5.Text = chiffre1h
                        oform1.chiffre6.Text = chiffre4b
                    End If
                    oform1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    'parametrage division
                    If chiffre4b > chiffre1h Then
                        oform1.chiffre5.Text = chiffre4b
                        oform1.chiffre6.Text = chiffre1h
                    Else
                        oform1.chiffre5.Text = chiffre1h
                        oform1.chiffre6.Text = chiffre4b
                    End If
                    oform1.signe3.Text = ":"
                End If
            End If

            ' A missing neighbour turns its row into "/" placeholders and disables the row's
            ' answer field, so only rows with a real neighbour ask for a result.
            If trd1 = 0 Then
                oform1.chiffre3.Text = "/"
                oform1.chiffre4.Text = "/"
                oform1.resultat2.Text = "/"
                oform1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                oform1.chiffre5.Text = "/"
                oform1.chiffre6.Text = "/"
                oform1.resultat3.Text = "/"
                oform1.resultat3.Enabled = False
            End If

            ' With neither extra neighbour there is a single row, so the total field is blanked
            ' and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                oform1.total.Text = "/"
                oform1.total.Enabled = False

            End If

            'MULTIPLE
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each active row's labels show nombrechiffre followed
                ' by " x"; nombrechiffre 10 gives "10 x". m1 and m2 are always set, while m3 to m6
                ' follow the same trd1 and trh1 flags as the rows.
                oform1.m1.Text = nombrechiffre & " x"
                oform1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    oform1.m3.Text = nombrechiffre & " x"
                    oform1.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    oform1.m5.Text = nombrechiffre & " x"
                    oform1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ''''''''''''''''''''''''''''''''''triangle2g'''''''''''''''''''''''''''''''''''''''''''''''''
        If trg1 = 0 Then
            'TRIANGLE2G
            'triangle1
            For a = 1 To 61 Step 1
                ' The left-hand attachment is tried only when no anchor took the piece on its
                ' right. The piece must land within 10 px of the spot 30 px left of a placed
                ' odd-suffixed piece, and that anchor's "g" side must be couleur 3 or 4.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle23_2.Top < socle1.Top - triangle1_1.Height Then

                                'chargement des couleurs
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                'couleur du triangle connu 
                                If triangle23_2.Top - ctrl.Top <= 10 And triangle23_2.Top - ctrl.Top >= -10 And triangle23_2.Left - (ctrl.Left - 30) <= 10 And triangle23_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Example: an anchor at (100, 200) gives the spot (100, 170).
                                    ' A drop at (92, 178) differs by -8 and 8 and is accepted,
                                    ' then snapped to (100, 170).
                                    If couleur = 3 Or couleur = 4 Then
                                        'chargement du chiffre du triangle connu
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        'deplacement du triangle en position gauche
                                        triangle23_2.Top = ctrl.Top
                                        triangle23_2.Left = ctrl.Left - 30
                                        triangle23_2.Enabled = False
                                        'detection triangle
                                        trg2 = 1
                                        ' gauche is set only on this attachment; this handler
                                        ' neither clears nor reads it.
                                        gauche = 1
                                    Else
                                        triangle23_2.Top = triangle23_1.Top
                                        triangle23_2.Left = triangle23_1.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' As in the right-hand case, the neighbour searches run only after an anchor was found
            ' and use exact positions.
            If trg2 = 1 Then

                'triangle2d
                'si trg2=1 alors.......

                For c = 1 To 61 Step 1
                    ' With the piece left of its anchor, the other side neighbour is sought 30 px
                    ' further left (Left - 30). Its "d" side must be couleur 1 or 4, and its value
                    ' goes to chiffre3d.
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    'chargement des couleurs
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    'couleur du triangle connu 
                                    If triangle23_2.Left - 30 = ctrl2.Left And triangle23_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            'chargement du chiffre du triangle connu
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            'detection triangle
                                            trd2 = 1
                                        Else
                                            triangle23_2.Top = triangle23_1.Top
                                            triangle23_2.Left = triangle23_1.Left
                                            triangle23_2.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle2h
            'triangle3 si trg2 = 1 alors

            If trg2 = 1 Then
                ' The upper-neighbour rule is the same as in the right-hand attachment and writes
                ' the same chiffre4b value.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    'chargement des couleurs
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    'couleur du triangle connu 
                                    If triangle23_2.Top - 53 = ctrl3.Top And triangle23_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            'chargement du chiffre du triangle connu
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            'detection triangle
                                            trh2 = 1
                                        Else
                                            triangle23_2.Top = triangle23_1.Top
                                            triangle23_2.Left = triangle23_1.Left
                                            triangle23_2.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'placement triangle2g sur triangle1g vide
            For h = 1 To 61 Step 1
                ' The same occupancy rule applies. It runs whenever trg1 is 0, even if this
                ' attachment also failed.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle23_2.Top = ctrl4.Top And triangle23_2.Left = ctrl4.Left And ctrl4.Name <> "triangle23_2" Then
                                    triangle23_2.Enabled = True
                                    triangle23_2.Top = triangle23_1.Top
                                    triangle23_2.Left = triangle23_1.Left
                                    triangle23_2.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then
                ' Rows for this attachment pair the anchor's chiffre2g with chiffre1d, the left
                ' neighbour's chiffre3d with chiffre1g, and the upper neighbour's chiffre4b with
                ' chiffre1h, each ordered per operation as in the first form.
                oform2 = New calculseul
                oform2.Show()

                'parametrage 1
                If operation = 1 Then
                    'parametrage addition
                    oform2.chiffre1.Text = chiffre2g
                    oform2.chiffre2.Text = chiffre1d
                    oform2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    'parametrage soustraction
                    If chiffre2g > chiffre1d Then
                        oform2.chiffre1.Text = chiffre2g
                        oform2.chiffre2.Text = chiffre1d
                    Else
                        oform2.chiffre1.Text = chiffre1d
                        oform2.chiffre2.Text = chiffre2g
                    End If
                    oform2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    'parametrage multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        oform2.chiffre1.Text = chiffre2g
                        oform2.chiffre2.Text = chiffre1d
                    Else
                        oform2.chiffre1.Text = chiffre1d
                        oform2.chiffre2.Text = chiffre2g
                    End If
                    oform2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    'parametrage division
                    If chiffre2g > chiffre1d Then
                        oform2.chiffre1.Text = chiffre2g
                        oform2.chiffre2.Text = chiffre1d
                    Else
                        oform2.chiffre1.Text = chiffre1d
                        oform2.chiffre2.Text = chiffre2g
                    End If
                    oform2.signe1.Text = ":"
                End If

                'parametrage 2
                If trd2 = 1 Then
                    If operation = 1 Then
                        'parametrage addition
                        oform2.chiffre3.Text = chiffre3d
                        oform2.chiffre4.Text = chiffre1g
                        oform2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        'parametrage soustraction
                        If chiffre3d > chiffre1g Then
                            oform2.chiffre3.Text = chiffre3d
                            oform2.chiffre4.Text = chiffre1g
                        Else
                            oform2.chiffre3.Text = chiffre1g
                            oform2.chiffre4.Text = chiffre3d
                        End If
                        oform2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        'parametrage multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            oform2.chiffre3.Text = chiffre3d
                            oform2.chiffre4.Text = chiffre1g
                        Else
                            oform2.chiffre3.Text = chiffre1g
                            oform2.chiffre4.Text = chiffre3d
                        End If
                        oform2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        'parametrage division
                        If chiffre3d > chiffre1g Then
                            oform2.chiffre3.Text = chiffre3d
                            oform2.chiffre4.Text = chiffre1g
                        Else
                            oform2.chiffre3.Text = chiffre1g
                            oform2.chiffre4.Text = chiffre3d
                        End If
                        oform2.signe2.Text = ":"
                    End If
                End If

                'parametrage 3
                If trh2 = 1 Then
                    If operation = 1 Then
                        'parametrage addition
                        oform2.chiffre5.Text = chiffre4b
                        oform2.chiffre6.Text = chiffre1h
                        oform2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        'parametrage soustraction
                        If chiffre4b > chiffre1h Then
                            oform2.chiffre5.Text = chiffre4b
                            oform2.chiffre6.Text = chiffre1h
                        Else
                            oform2.chiffre5.Text = chiffre1h
                            oform2.chiffre6.Text = chiffre4b
                        End If
                        oform2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        'parametrage multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            oform2.chiffre5.Text = chiffre4b
                            oform2.chiffre6.Text = chiffre1h
                        Else
                            oform2.chiffre5.Text = chiffre1h
                            oform2.chiffre6.Text = chiffre4b
                        End If
                        oform2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        'parametrage division
                        If chiffre4b > chiffre1h Then
                            oform2.chiffre5.Text = chiffre4b
                            oform2.chiffre6.Text = chiffre1h
                        Else
                            oform2.chiffre5.Text = chiffre1h
                            oform2.chiffre6.Text = chiffre4b
                        End If
                        oform2.signe3.Text = ":"
                    End If
                End If
                ' The placeholder rules match the first form, now driven by trd2 and trh2.
                If trd2 = 0 Then
                    oform2.chiffre3.Text = "/"
                    oform2.chiffre4.Text = "/"
                    oform2.resultat2.Text = "/"
                    oform2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    oform2.chiffre5.Text = "/"
                    oform2.chiffre6.Text = "/"
                    oform2.resultat3.Text = "/"
                    oform2.resultat3.Enabled = False
                End If

                ' A form with only the anchor row gets no total to enter.
                If trd2 = 0 And trh2 = 0 Then
                    oform2.total.Text = "/"
                    oform2.total.Enabled = False
                End If

                'MULTIPLE
                If chiffremultiple = 1 Then
                    ' The multiplier labels follow the same flags as this form's rows.
                    oform2.m1.Text = nombrechiffre & " x"
                    oform2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        oform2.m3.Text = nombrechiffre & " x"
                        oform2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        oform2.m5.Text = nombrechiffre & " x"
                        oform2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        If trg1 = 0 And trg2 = 0 Then
            'TRIANGLE3
            'triangle1

            For a = 1 To 61 Step 1
                ' The below attachment is tried only when both side attachments failed. The piece
                ' must land within 10 px of the spot 53 px below a placed piece (Top near ctrl.Top
                ' + 53, same Left), and the anchor's "b" side must be couleur 2 or 4. Example: an
                ' anchor at (100, 200) gives (153, 200); a drop at (160, 195) differs by 7 and -5
                ' and snaps there.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle23_2.Top < socle1.Top - triangle1_1.Height Then

                                'chargement des couleurs
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                'couleur du triangle connu 
                                If triangle23_2.Top - ctrl.Top - 53 <= 10 And triangle23_2.Top - ctrl.Top - 53 >= -10 And triangle23_2.Left - ctrl.Left <= 10 And triangle23_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        'chargement du chiffre du triangle connu
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        'deplacement du triangle en position gauche
                                        triangle23_2.Top = ctrl.Top + 53
                                        ' The exact snap lets the left and right neighbour tests
                                        ' below use = against ctrl2.Left and ctrl3.Left.
                                        triangle23_2.Left = ctrl.Left
                                        triangle23_2.Enabled = False
                                        'detection triangle
                                        trg3 = 1
                                    Else
                                        triangle23_2.Top = triangle23_1.Top
                                        triangle23_2.Left = triangle23_1.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'triangle2d si trg3 = 1 alors
            If trg3 = 1 Then
                ' For a piece placed below, a placed piece 30 px to the left with a "d" side of
                ' couleur 1 or 4 is stored in chiffre3d and flagged by trd3.
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    'chargement des couleurs
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    'couleur du triangle connu 
                                    If triangle23_2.Left - 30 = ctrl2.Left And triangle23_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            'chargement du chiffre du triangle connu
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            'detection triangle
                                            trd3 = 1
                                        Else
                                            triangle23_2.Top = triangle23_1.Top
                                            triangle23_2.Left = triangle23_1.Left
                                            triangle23_2.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle1h
            If trg3 = 1 Then
                ' Here trh3 flags the piece 30 px to the right, whose "g" side must be couleur 3
                ' or 4. Its value goes to chiffre4g, so the third row pairs chiffre4g with
                ' chiffre1d rather than an upper value.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    'chargement des couleurs
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    'couleur du triangle connu 
                                    If triangle23_2.Left + 30 = ctrl3.Left And triangle23_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            'chargement du chiffre du triangle connu
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            'detection triangle
                                            trh3 = 1
                                        Else
                                            triangle23_2.Top = triangle23_1.Top
                                            triangle23_2.Left = triangle23_1.Left
                                            triangle23_2.Enabled = True
                                            Return
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'placement triangle3 sur triangle1h vide
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle23_2.Top = ctrl4.Top And triangle23_2.Left = ctrl4.Left And ctrl4.Name <> "triangle23_2" Then
                                    triangle23_2.Enabled = True
                                    triangle23_2.Top = triangle23_1.Top
                                    triangle23_2.Left = triangle23_1.Left
                                    triangle23_2.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows pair the anchor's chiffre2b with chiffre1h, the left neighbour's chiffre3d with
            ' chiffre1g, and the right neighbour's chiffre4g with chiffre1d.
            If trg3 = 1 Then
                'placement places vides  triangle3
                'initialisation des variables
                oform3 = New calculseul

                oform3.Show()

                'parametrage 1
                If operation = 1 Then
                    'parametrage addition
                    oform3.chiffre1.Text = chiffre2b
                    oform3.chiffre2.Text = chiffre1h
                    oform3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    'parametrage soustraction
                    If chiffre2b > chiffre1h Then
                        oform3.chiffre1.Text = chiffre2b
                        oform3.chiffre2.Text = chiffre1h
                    Else
                        oform3.chiffre1.Text = chiffre1h
                        oform3.chiffre2.Text = chiffre2b
                    End If
                    oform3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    'parametrage multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        oform3.chiffre1.Text = chiffre2b
                        oform3.chiffre2.Text = chiffre1h
                    Else
                        oform3.chiffre1.Text = chiffre1h
                        oform3.chiffre2.Text = chiffre2b
                    End If
                    oform3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    'parametrage division
                    If chiffre2b > chiffre1h Then
                        oform3.chiffre1.Text = chiffre2b
                        oform3.chiffre2.Text = chiffre1h
                    Else
                        oform3.chiffre1.Text = chiffre1h
                        oform3.chiffre2.Text = chiffre2b
                    End If
                    oform3.signe1.Text = ":"
                End If

                'parametrage 2
                If trd3 = 1 Then
                    If operation = 1 Then
                        'parametrage addition
                        oform3.chiffre3.Text = chiffre3d
                        oform3.chiffre4.Text = chiffre1g
                        oform3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        'parametrage soustraction
                        If chiffre3d > chiffre1g Then
                            oform3.chiffre3.Text = chiffre3d
                            oform3.chiffre4.Text = chiffre1g
                        Else
                            oform3.chiffre3.Text = chiffre1g
                            oform3.chiffre4.Text = chiffre3d
                        End If
                        oform3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        'parametrage multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            oform3.chiffre3.Text = chiffre3d
                            oform3.chiffre4.Text = chiffre1g
                        Else
                            oform3.chiffre3.Text = chiffre1g
                            oform3.chiffre4.Text = chiffre3d
                        End If
                        oform3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        'parametrage division
                        If chiffre3d > chiffre1g Then
                            oform3.chiffre3.Text = chiffre3d
                            oform3.chiffre4.Text = chiffre1g
                        Else
                            oform3.chiffre3.Text = chiffre1g
                            oform3.chiffre4.Text = chiffre3d
                        End If
                        oform3.signe2.Text = ":"
                    End If
                End If

                'parametrage 3
                If trh3 = 1 Then
                    If operation = 1 Then
                        'parametrage addition
                        oform3.chiffre5.Text = chiffre4g
                        oform3.chiffre6.Text = chiffre1d
                        oform3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        'parametrage soustraction
                        If chiffre4g > chiffre1d Then
                            oform3.chiffre5.Text = chiffre4g
                            oform3.chiffre6.Text = chiffre1d
                        Else
                            oform3.chiffre5.Text = chiffre1d
                            oform3.chiffre6.Text = chiffre4g
                        End If
                        oform3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        'parametrage multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            oform3.chiffre5.Text = chiffre4g
                            oform3.chiffre6.Text = chiffre1d
                        Else
                            oform3.chiffre5.Text = chiffre1d
                            oform3.chiffre6.Text = chiffre4g
                        End If
                        oform3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        'parametrage division
                        If chiffre4g > chiffre1d Then
                            oform3.chiffre5.Text = chiffre4g
                            oform3.chiffre6.Text = chiffre1d
                        Else
                            oform3.chiffre5.Text = chiffre1d
                            oform3.chiffre6.Text = chiffre4g
                        End If
                        oform3.signe3.Text = ":"
                    End If
                End If

                ' The placeholder and multiplier rules repeat those of the first form, driven by
                ' trd3 and trh3.
                If trd3 = 0 Then
                    oform3.chiffre3.Text = "/"
                    oform3.chiffre4.Text = "/"
                    oform3.resultat2.Text = "/"
                    oform3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    oform3.chiffre5.Text = "/"
                    oform3.chiffre6.Text = "/"
                    oform3.resultat3.Text = "/"
                    oform3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    oform3.total.Text = "/"
                    oform3.total.Enabled = False
                End If

                'MULTIPLE
                If chiffremultiple = 1 Then
                    oform3.m1.Text = nombrechiffre & " x"
                    oform3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        oform3.m3.Text = nombrechiffre & " x"
                        oform3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        oform3.m5.Text = nombrechiffre & " x"
                        oform3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If


        End If

        ' This is reached when no attachment succeeded, including drops below the socle1 limit and
        ' drops near no placed piece. The piece goes back to triangle23_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle23_2.Top = triangle23_1.Top
            triangle23_2.Left = triangle23_1.Left
        End If

        'compteur triangle
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The count rises once per successful placement and is reached only when no Return
            ' fired, so refused drops and sent-back pieces are not counted.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
