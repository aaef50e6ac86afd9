' Handles the release of the draggable triangle59_2 piece on Panel1. It tries to snap the piece
' beside an already placed odd-numbered triangle, first to that triangle's right, then to its
' left, then below it, and on a match it records the numbers of the touching sides. Placed pieces
' are recognised by Enabled = False. Colours and numbers come from couleur_triangle and chiffrage,
' which work through the shared fields couleur1, couleur, chiffre, chiffred, chiffreg and
' chiffreb. Each pass then looks for more placed neighbours, undoes the drop if a placed
' even-numbered triangle already sits on the same spot, and opens a calculseul form with one to
' three operations chosen by operation. A refused drop sends the piece back to triangle59_1's
' position, and a successful snap adds one to the counter shown in compteur.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Works only from the piece's position after the drag and from form-level fields, which it
    ''' both reads and overwrites, so the order of the steps below matters.
    ''' </summary>
    Private Sub triangle59_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle59_2.MouseUpEvent
        ' In these mouse events 2 is the right button and 1 the left. The drop checks below do not
        ' run after a right release.
        If e.button = 2 Then
            ' A right release hides this piece and shows triangle59_3 in its place, brought to the
            ' front so no other control covers it; no snapping, form or counting happens on this
            ' path.
            triangle59_2.Visible = False
            triangle59_3.Visible = True
            triangle59_3.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' _mouseDown is cleared only for the left button, but the drop checks below still run
            ' for any release that is not button 2.
            _mouseDown = False
        End If

        ' These nine flags are form-level and are set per pass (1 right, 2 left, 3 below): trg
        ' when the piece snapped, trd and trh when a second or third placed neighbour was found.
        ' They must be zeroed on every release, or values from a previous drop would skip passes
        ' or add rows to the form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are fixed numbers for this piece's own sides. chiffre1g is paired with a
        ' neighbour's d side on its left, chiffre1d with a g side on its right, and chiffre1h with
        ' a b side directly above.
        chiffre1g = 9
        chiffre1d = 3
        chiffre1h = 1

        'on cherche si le triangle est positionné par rapport au socle
        For a = 1 To 61
            ' Candidate names run from triangle1_1 to triangle61_5 with only the odd suffixes 1, 3
            ' and 5, so even-suffixed pieces such as this one are never snap targets. Each name
            ' costs a full scan of Panel1.Controls.
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled targets count, the same mark this handler gives the piece
                        ' once it snaps. The height test requires the piece to be dropped at least
                        ' one triangle height above the top of socle1. For example, with
                        ' socle1.Top 500 and a height of 53, Top must be under 447; otherwise this
                        ' pass, including its colour reset, does nothing.
                        If ctrl.Enabled = False And triangle59_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest, so triangle12_3 gives coul12_3d. couleur1 is set before
                            ' couleur_triangle is called and couleur is tested after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The test that follows snaps within 10 pixels on each axis of the
                            ' spot 30 px right of the target. With the target at Top 200, Left
                            ' 100, a drop at Top 206, Left 124 gives differences of 6 and -6 and
                            ' snaps to Top 200, Left 130.
                            couleur_triangle()
                            'on contrôle si la position du triangle correspond à côté droit
                            If triangle59_2.Top - ctrl.Top <= 10 And triangle59_2.Top - ctrl.Top >= -10 And triangle59_2.Left - (ctrl.Left + 30) <= 10 And triangle59_2.Left - (ctrl.Left + 30) >= -10 Then
                                'on contrôle la couleur du triangle
                                If couleur = 2 Or couleur = 4 Then
                                    'on vérifie si les autres triangles ont été posés et si oui on prend le bon chiffre
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' Reached only when the target's right-side colour is 2 or 4.
                                    ' chiffre gets the same key as couleur1, and chiffrage leaves
                                    ' the side's number in chiffred, which is copied to chiffre2d
                                    ' before a later chiffrage call can overwrite it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    'le triangle prend sa place
                                    triangle59_2.Top = ctrl.Top
                                    triangle59_2.Left = ctrl.Left + 30
                                    ' Disabling fixes the piece so that every Enabled = False test
                                    ' treats it as placed. trg1 then selects this pass and keeps
                                    ' the left and below passes from running.
                                    triangle59_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Within snap range but with a refused colour, the piece
                                    ' returns to where triangle59_1 sits and the handler ends, so
                                    ' no form opens and the counter is unchanged.
                                    triangle59_2.Top = triangle59_1.Top
                                    triangle59_2.Left = triangle59_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece snapped right of a target, a placed piece exactly 30 px further right at
        ' the same Top touches this piece's right side, so its g side is read. Exact equality
        ' works because snapping copied exact coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                'on vérifie si le triangle est à proximité des autres triangles
                                If triangle59_2.Left + 30 = ctrl2.Left And triangle59_2.Top = ctrl2.Top Then
                                    'on contrôle la couleur du triangle
                                    If couleur = 3 Or couleur = 4 Then
                                        'on vérifie si les autres triangles ont été posés et si oui on prend le bon chiffre
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        ' A g side accepts colours 3 or 4, as in the left pass.
                                        ' The number is stored in chiffre3g, and trd1 adds a
                                        ' second row to the form.
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A touching neighbour with a refused colour undoes the
                                        ' snap: the piece returns to triangle59_1's position and
                                        ' is enabled again so it can be dragged, and the handler
                                        ' stops before any form or count.
                                        triangle59_2.Top = triangle59_1.Top
                                        triangle59_2.Left = triangle59_1.Left
                                        triangle59_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'on controle si les autres triangles sont positionnés
        If trg1 = 1 Then
            ' A placed piece exactly 53 px higher at the same Left sits against this piece's h
            ' side. Any colour from 1 to 4 is accepted, and that piece's b-side number becomes
            ' chiffre4b for the third row.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle59_2.Top - 53 = ctrl3.Top And triangle59_2.Left = ctrl3.Left Then
                                    'on contrôle la couleur du triangle
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        'on vérifie si les autres triangles ont été posés et si oui on prend le bon chiffre
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle59_2.Top = triangle59_1.Top
                                        triangle59_2.Left = triangle59_1.Left
                                        triangle59_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        'lecture boucle pour détecter si le triangle est déplacé
        For h = 1 To 61
            ' Even suffixes 2, 4 and 6 cover pieces like this one. If a placed one other than this
            ' piece has exactly the same Top and Left, the spot is taken and the drop is undone.
            ' The name test is needed because this piece, once disabled, would otherwise match
            ' itself.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            If triangle59_2.Top = ctrl4.Top And triangle59_2.Left = ctrl4.Left And ctrl4.Name <> "triangle59_2" Then
                                ' Enabled is restored so the piece can be picked up again, and
                                ' Exit Sub skips the form and the counter.
                                triangle59_2.Enabled = True
                                triangle59_2.Top = triangle59_1.Top
                                triangle59_2.Left = triangle59_1.Left
                                triangle59_2.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' Each successful right snap opens its own calculseul instance, held only in the local
            ' c1. Row one always pairs the target's d number chiffre2d with this piece's
            ' chiffre1g.
            Dim c1 As New calculseul
            c1.Show()
            ' operation picks the sign. Addition keeps the order as given, subtraction and
            ' division put the larger number first, and multiplication orders the pair at random.
            ' Example with operation 2, chiffre2d 4 and chiffre1g 9: the test 4 > 9 fails, so the
            ' row reads 9 - 4.
            If operation = 1 Then
                c1.chiffre1.Text = chiffre2d
                c1.chiffre2.Text = chiffre1g
                c1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Randomize reseeds from the system timer, and Rnd returns a value in [0, 1). So 2
                ' * Rnd() + 1 lies in [1, 3), and Int gives 1 or 2; for Rnd 0.7 it is 2.4, so mul
                ' is 2 and this piece's number comes first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first comparison as subtraction.
                If chiffre2d > chiffre1g Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = ":"
            End If
            ' Rows two and three are filled only when the matching neighbour was found. Row two
            ' pairs the right neighbour's g number chiffre3g with chiffre1d, using the same sign
            ' and ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    c1.chiffre3.Text = chiffre3g
                    c1.chiffre4.Text = chiffre1d
                    c1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d
                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g
                    End If
                    c1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d
                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g
                    End If
                    c1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d
                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g
                    End If
                    c1.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the upper neighbour's b number chiffre4b with chiffre1h, again by
            ' the same rules.
            If trh1 = 1 Then

                If operation = 1 Then
                    c1.chiffre5.Text = chiffre4b
                    c1.chiffre6.Text = chiffre1h
                    c1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        c1.chiffre5.Text = chiffre4b
                        c1.chiffre6.Text = chiffre1h
                    Else
                        c1.chiffre5.Text = chiffre1h
                        c1.chiffre6.Text = chiffre4b
                    End If
                    c1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c1.chiffre5.Text = chiffre4b
                        c1.chiffre6.Text = chiffre1h
                    Else
                        c1.chiffre5.Text = chiffre1h
                        c1.chiffre6.Text = chiffre4b
                    End If
                    c1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        c1.chiffre5.Text = chiffre4b
                        c1.chiffre6.Text = chiffre1h
                    Else
                        c1.chiffre5.Text = chiffre1h
                        c1.chiffre6.Text = chiffre4b
                    End If
                    c1.signe3.Text = ":"
                End If
            End If
            ' Missing rows show "/" and their answer boxes are disabled, so only found pairings
            ' can be answered. When neither extra row exists, the total box is disabled too,
            ' leaving a single operation.
            If trd1 = 0 Then
                c1.chiffre3.Text = "/"
                c1.chiffre4.Text = "/"
                c1.resultat2.Text = "/"
                c1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                c1.chiffre5.Text = "/"
                c1.chiffre6.Text = "/"
                c1.resultat3.Text = "/"
                c1.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                c1.total.Text = "/"
                c1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of row one gets nombrechiffre followed by "
            ' x" in its m label. Rows two and three get these labels only if they were filled.
            If chiffremultiple = 1 Then
                c1.m1.Text = nombrechiffre & " x"
                c1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    c1.m3.Text = nombrechiffre & " x"
                    c1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    c1.m5.Text = nombrechiffre & " x"
                    c1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '---------------------------------------------------------------------------------
        If trg1 = 0 Then
            ' The left pass is tried only when the right pass found nothing. It uses the same
            ' height limit and ±10 pixel window, but the window is centred 30 px left of the
            ' target, and the target's g side is read with colours 3 or 4 accepted. Example: with
            ' the target at Left 100 the spot is 70, so a drop at Left 65 differs by -5 and snaps
            ' to 70.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle59_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                'on contrôle si la position du triangle correspond à côté gauche
                                If triangle59_2.Top - ctrl.Top <= 10 And triangle59_2.Top - ctrl.Top >= -10 And triangle59_2.Left - (ctrl.Left - 30) <= 10 And triangle59_2.Left - (ctrl.Left - 30) >= -10 Then
                                    'on contrôle la couleur du triangle
                                    If couleur = 3 Or couleur = 4 Then
                                        'on vérifie si les autres triangles ont été posés et si oui on prend le bon chiffre
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The g number is stored in chiffre2g, which goes into row
                                        ' one of the left-pass form, paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        'le triangle prend sa place
                                        triangle59_2.Top = ctrl.Top
                                        ' The piece is placed exactly 30 px left of the target at
                                        ' the same Top, the position the neighbour checks below
                                        ' compare against with exact equality.
                                        triangle59_2.Left = ctrl.Left - 30
                                        triangle59_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this pass, when the piece snaps to
                                        ' the left of its target.
                                        gauche = 1
                                    Else
                                        triangle59_2.Top = triangle59_1.Top
                                        triangle59_2.Left = triangle59_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece left of its target, the further neighbour lies 30 px to the left and
            ' touches this piece's left side. Its d side is read with colours 2 or 4 accepted, and
            ' the number is stored in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    'on vérifie si le triangle est à proximité des autres triangles
                                    If triangle59_2.Left - 30 = ctrl2.Left And triangle59_2.Top = ctrl2.Top Then
                                        'on contrôle la couleur du triangle
                                        If couleur = 2 Or couleur = 4 Then
                                            'on vérifie si les autres triangles ont été posés et si oui on prend le bon chiffre
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle59_2.Top = triangle59_1.Top
                                            triangle59_2.Left = triangle59_1.Left
                                            triangle59_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'on controle si les autres triangles sont positionnés
            If trg2 = 1 Then
                ' As in the right pass, a placed piece 53 px above at the same Left gives
                ' chiffre4b for the third row, with any colour from 1 to 4.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    'on vérifie si le triangle est à proximité des autres triangles
                                    If triangle59_2.Top - 53 = ctrl3.Top And triangle59_2.Left = ctrl3.Left Then
                                        'on contrôle la couleur du triangle
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            'on vérifie si les autres triangles ont été posés et si oui on prend le bon chiffre
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle59_2.Top = triangle59_1.Top
                                            triangle59_2.Left = triangle59_1.Left
                                            triangle59_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'lecture boucle pour détecter si le triangle est déplacé
            For h = 1 To 61
                ' The same occupied-spot test as in the right pass runs on the piece's position
                ' after the left pass.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle59_2.Top = ctrl4.Top And triangle59_2.Left = ctrl4.Left And ctrl4.Name <> "triangle59_2" Then
                                    triangle59_2.Enabled = True
                                    triangle59_2.Top = triangle59_1.Top
                                    triangle59_2.Left = triangle59_1.Left
                                    triangle59_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs the target's g number chiffre2g with chiffre1d, since this piece's
            ' right side touches it. Row two pairs the left neighbour's chiffre3d with chiffre1g,
            ' and row three pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim c2 As New calculseul
                c2.Show()
                If operation = 1 Then
                    c2.chiffre1.Text = chiffre2g
                    c2.chiffre2.Text = chiffre1d
                    c2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If
                    c2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If
                    c2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If
                    c2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        c2.chiffre3.Text = chiffre3d
                        c2.chiffre4.Text = chiffre1g
                        c2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If
                        c2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If
                        c2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If
                        c2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        c2.chiffre5.Text = chiffre4b
                        c2.chiffre6.Text = chiffre1h
                        c2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            c2.chiffre5.Text = chiffre4b
                            c2.chiffre6.Text = chiffre1h
                        Else
                            c2.chiffre5.Text = chiffre1h
                            c2.chiffre6.Text = chiffre4b
                        End If
                        c2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c2.chiffre5.Text = chiffre4b
                            c2.chiffre6.Text = chiffre1h
                        Else
                            c2.chiffre5.Text = chiffre1h
                            c2.chiffre6.Text = chiffre4b
                        End If
                        c2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            c2.chiffre5.Text = chiffre4b
                            c2.chiffre6.Text = chiffre1h
                        Else
                            c2.chiffre5.Text = chiffre1h
                            c2.chiffre6.Text = chiffre4b
                        End If
                        c2.signe3.Text = ":"
                    End If
                End If
                ' The "/" handling of missing rows and of the total is the same as in the right
                ' pass.
                If trd2 = 0 Then
                    c2.chiffre3.Text = "/"
                    c2.chiffre4.Text = "/"
                    c2.resultat2.Text = "/"
                    c2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    c2.chiffre5.Text = "/"
                    c2.chiffre6.Text = "/"
                    c2.resultat3.Text = "/"
                    c2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    c2.total.Text = "/"
                    c2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    c2.m1.Text = nombrechiffre & " x"
                    c2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        c2.m3.Text = nombrechiffre & " x"
                        c2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        c2.m5.Text = nombrechiffre & " x"
                        c2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '----------------------------------------------------------------------------------
        If trg1 = 0 And trg2 = 0 Then
            ' The below pass is tried only when both side passes failed. Its window is centred 53
            ' px under the target at the same Left, and the target's b side is read with any
            ' colour from 1 to 4. Example: with the target at Top 200, Left 100, a drop at Top
            ' 260, Left 95 gives 260 - 200 - 53 = 7 and -5, so the piece snaps to Top 253, Left
            ' 100.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle59_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                'on contrôle si la position du triangle correspond au côté bas
                                If triangle59_2.Top - ctrl.Top - 53 <= 10 And triangle59_2.Top - ctrl.Top - 53 >= -10 And triangle59_2.Left - (ctrl.Left) <= 10 And triangle59_2.Left - (ctrl.Left) >= -10 Then
                                    'on contrôle la couleur du triangle
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        'on vérifie si les autres triangles ont été posés et si oui on prend le bon chiffre
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        'le triangle prend sa place
                                        triangle59_2.Top = ctrl.Top + 53
                                        triangle59_2.Left = ctrl.Left
                                        triangle59_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle59_2.Top = triangle59_1.Top
                                        triangle59_2.Left = triangle59_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Under a target, this piece's side neighbours are checked. A placed piece 30 px to
            ' the left is read on its d side into chiffre3d, with colours 2 or 4 accepted.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    'on vérifie si le triangle est à proximité des autres triangles
                                    If triangle59_2.Left - 30 = ctrl2.Left And triangle59_2.Top = ctrl2.Top Then
                                        'on contrôle la couleur du triangle
                                        If couleur = 2 Or couleur = 4 Then
                                            'on vérifie si les autres triangles ont été posés et si oui on prend le bon chiffre
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle59_2.Top = triangle59_1.Top
                                            triangle59_2.Left = triangle59_1.Left
                                            triangle59_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The next check looks for a placed piece 30 px to the right, read on its g side with
            ' colours 3 or 4. In this pass trh3 therefore marks the right neighbour, not a piece
            ' above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    'on vérifie si le triangle est à proximité des autres triangles
                                    If triangle59_2.Left + 30 = ctrl3.Left And triangle59_2.Top = ctrl3.Top Then
                                        'on contrôle la couleur du triangle
                                        If couleur = 3 Or couleur = 4 Then
                                            'on vérifie si les autres triangles ont été posés et si oui on prend le bon chiffre
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' The right neighbour's g number is stored in
                                            ' chiffre4g, which row three pairs with chiffre1d.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle59_2.Top = triangle59_1.Top
                                            triangle59_2.Left = triangle59_1.Left
                                            triangle59_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'lecture boucle pour détecter si le triangle est déplacé
            For h = 1 To 61
                ' The occupied-spot test runs again, now on the piece's position after the below
                ' pass.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle59_2.Top = ctrl4.Top And triangle59_2.Left = ctrl4.Left And ctrl4.Name <> "triangle59_2" Then
                                    triangle59_2.Enabled = True
                                    triangle59_2.Top = triangle59_1.Top
                                    triangle59_2.Left = triangle59_1.Left
                                    triangle59_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs the target's b number chiffre2b with chiffre1h, the side facing the
            ' target above. Rows two and three pair chiffre3d with chiffre1g and chiffre4g with
            ' chiffre1d.
            If trg3 = 1 Then
                Dim c3 As New calculseul
                c3.Show()
                If operation = 1 Then
                    c3.chiffre1.Text = chiffre2b
                    c3.chiffre2.Text = chiffre1h
                    c3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        c3.chiffre1.Text = chiffre2b
                        c3.chiffre2.Text = chiffre1h
                    Else
                        c3.chiffre1.Text = chiffre1h
                        c3.chiffre2.Text = chiffre2b
                    End If
                    c3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c3.chiffre1.Text = chiffre2b
                        c3.chiffre2.Text = chiffre1h
                    Else
                        c3.chiffre1.Text = chiffre1h
                        c3.chiffre2.Text = chiffre2b
                    End If
                    c3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        c3.chiffre1.Text = chiffre2b
                        c3.chiffre2.Text = chiffre1h
                    Else
                        c3.chiffre1.Text = chiffre1h
                        c3.chiffre2.Text = chiffre2b
                    End If
                    c3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        c3.chiffre3.Text = chiffre3d
                        c3.chiffre4.Text = chiffre1g
                        c3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If
                        c3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If
                        c3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If
                        c3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then

                    If operation = 1 Then
                        c3.chiffre5.Text = chiffre4g
                        c3.chiffre6.Text = chiffre1d
                        c3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            c3.chiffre5.Text = chiffre4g
                            c3.chiffre6.Text = chiffre1d
                        Else
                            c3.chiffre5.Text = chiffre1d
                            c3.chiffre6.Text = chiffre4g
                        End If
                        c3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c3.chiffre5.Text = chiffre4g
                            c3.chiffre6.Text = chiffre1d
                        Else
                            c3.chiffre5.Text = chiffre1d
                            c3.chiffre6.Text = chiffre4g
                        End If
                        c3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            c3.chiffre5.Text = chiffre4g
                            c3.chiffre6.Text = chiffre1d
                        Else
                            c3.chiffre5.Text = chiffre1d
                            c3.chiffre6.Text = chiffre4g
                        End If
                        c3.signe3.Text = ":"
                    End If
                End If
                ' The "/" handling of missing rows and of the total is again the same as in the
                ' side passes.
                If trd3 = 0 Then
                    c3.chiffre3.Text = "/"
                    c3.chiffre4.Text = "/"
                    c3.resultat2.Text = "/"
                    c3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    c3.chiffre5.Text = "/"
                    c3.chiffre6.Text = "/"
                    c3.resultat3.Text = "/"
                    c3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    c3.total.Text = "/"
                    c3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    c3.m1.Text = nombrechiffre & " x"
                    c3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        c3.m3.Text = nombrechiffre & " x"
                        c3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        c3.m5.Text = nombrechiffre & " x"
                        c3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' When no pass snapped, the piece returns to triangle59_1's position. This covers drops
        ' out of range of every target and drops at or below the height limit over socle1.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle59_2.Top = triangle59_1.Top
            triangle59_2.Left = triangle59_1.Left
        End If

        ' At most one trg flag can be set, because each later pass needs the earlier flags at 0.
        ' So a successful drop adds exactly one to compteurtriangle, whose value is then shown in
        ' compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
