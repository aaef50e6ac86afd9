' Handles the release of the draggable piece triangle14_6 inside Panel1. It tries to snap the
' piece against an already placed piece, checks that the touching edges are compatible, and on
' success opens a calculseul window with one arithmetic exercise per touching edge. A piece counts
' as placed when its Enabled is False. A neighbour's edge colour and number are read from the
' shared fields couleur and chiffred/chiffreg/chiffreb, which are filled by couleur_triangle and
' chiffrage after couleur1 or chiffre has been set. Three placements are tried in order: 30 px
' right of a piece, 30 px left of one, then 53 px below one, and each later placement runs only if
' the earlier ones found no anchor. A rejected edge or an exact overlap puts the piece back at
' triangle14_1's position and ends the handler; a successful snap increments compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle14_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle14_6.MouseUpEvent
        ' Button 2 is the right button, which swaps this piece for triangle14_1 shown in front.
        ' The snapping below does not run after a right release.
        If e.button = 2 Then
            triangle14_6.Visible = False
            triangle14_1.Visible = True
            triangle14_1.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown, but any button other than 2 still goes through all the
        ' snapping below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Every flag starts at 0 on each release. A trg flag marks that the piece snapped to an
        ' anchor in one of the three placements. The matching trd and trh flags mark that a second
        ' and a third touching edge matched in that placement. Later steps branch only on these
        ' flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own edge numbers. chiffre1g is paired with a neighbour's d value,
        ' chiffre1d with a neighbour's g value and chiffre1h with a neighbour's b value in the
        ' exercises built below.
        chiffre1g = 6
        chiffre1d = 9
        chiffre1h = 6

        ' Each name triangleA_B with A from 1 to 61 and B in 1, 3, 5 is built, and every control
        ' in Panel1 is scanned for that name, so only odd-suffixed pieces can serve as anchors or
        ' neighbours. That is 183 full passes over Panel1.Controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must already be placed (Enabled = False). The piece must also
                        ' have been dropped higher than one piece height above socle1; a drop
                        ' lower than that never snaps in this placement.
                        If ctrl.Enabled = False And triangle14_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle3_5" gives "3_5" and couleur1 becomes "coul3_5d". The
                            ' length 12 only has to reach the end of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The drop is accepted if it is within 10 px, in both directions, of
                            ' the spot 30 px right of the anchor. Example: anchor at Left 100 and
                            ' Top 200, piece dropped at Left 137 and Top 195; 137 - 130 = 7 and
                            ' 195 - 200 = -5, so it matches.
                            If triangle14_6.Top - ctrl.Top <= 10 And triangle14_6.Top - ctrl.Top >= -10 And triangle14_6.Left - (ctrl.Left + 30) <= 10 And triangle14_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' For an anchor's d edge, only couleur 1 or 4 is accepted. Value 4
                                ' is accepted for every edge kind checked in this handler.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre uses the same key as couleur1, and the number
                                    ' chiffrage produces for a d edge is read from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved to the exact grid spot, which the
                                    ' exact-equality neighbour checks below depend on. Setting
                                    ' Enabled to False marks it as placed for later scans.
                                    triangle14_6.Top = ctrl.Top
                                    triangle14_6.Left = ctrl.Left + 30
                                    triangle14_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece returns to triangle14_1's
                                    ' position and the handler ends, so no exercise window opens
                                    ' and the counter is not incremented.
                                    triangle14_6.Top = triangle14_1.Top
                                    triangle14_6.Left = triangle14_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The second edge is checked by exact equality: a neighbour counts only if it sits exactly
        ' 30 px further right on the same Top as the snapped piece.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The neighbour's g edge touches the piece here, so its colour
                                ' must be 2 or 4.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle14_6.Left + 30 = ctrl2.Left And triangle14_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is stored for the second exercise, where it is
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Undoing a snap also sets Enabled back to True. Without
                                        ' that, the returned piece would still look placed to the
                                        ' Enabled = False tests.
                                        triangle14_6.Top = triangle14_1.Top
                                        triangle14_6.Left = triangle14_1.Left
                                        triangle14_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The third edge is a neighbour exactly 53 px above, at the same Left. Its b edge must
        ' have colour 3 or 4, and its number is then paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle14_6.Top - 53 = ctrl3.Top And triangle14_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is shared by this placement and the left-side
                                        ' placement, and only one of them runs in a single
                                        ' release.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle14_6.Top = triangle14_1.Top
                                        triangle14_6.Left = triangle14_1.Left
                                        triangle14_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check: each even-suffixed name (2, 4, 6) is searched for a placed control at
        ' exactly the piece's Top and Left. It runs whether or not a snap happened, but without a
        ' snap only an exact pixel coincidence with the drop point can trigger it.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle14_6 has suffix 6, so it is part of this scan, and it is
                            ' disabled after a snap. Without the name test, every successful snap
                            ' would match the piece itself and bounce it back.
                            If triangle14_6.Top = ctrl4.Top And triangle14_6.Left = ctrl4.Left And ctrl4.Name <> "triangle14_6" Then
                                triangle14_6.Enabled = True
                                triangle14_6.Top = triangle14_1.Top
                                triangle14_6.Left = triangle14_1.Left
                                triangle14_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul window is created and shown, and its fields are filled afterwards. Row
        ' 1 always holds the anchor edge; rows 2 and 3 are filled only when their edges matched.
        If trg1 = 1 Then
            Dim c1 As New calculseul
            c1.Show()
            ' operation selects the exercise: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other
            ' value leaves row 1's numbers and sign as calculseul created them.
            If operation = 1 Then
                c1.chiffre1.Text = chiffre2d
                c1.chiffre2.Text = chiffre1g
                c1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":" the larger value is written first. Example: chiffre2d = 4 and
                ' chiffre1g = 6 gives 4 > 6 false, so the exercise reads 6 - 4. On a tie the else
                ' branch writes the piece's own number first.
                If chiffre2d > chiffre1g Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd is in [0, 1), so 2 * Rnd() + 1 is in [1, 3) and Int yields 1 or 2. That
                ' picks the operand order for "x" at random, and Randomize reseeds before each
                ' draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1) 'genere des entiers aleatoires.
                If mul = 1 Then 'de 1 a 2
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's g number with the piece's own chiffre1d,
            ' using the same operation rules as row 1.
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
                    mul = Int((2 * Rnd()) + 1) 'genere des entiers aleatoires.
                    If mul = 1 Then 'de 1 a 2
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

            ' Row 3 pairs the upper neighbour's b number with chiffre1h.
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
                    mul = Int((2 * Rnd()) + 1) 'genere des entiers aleatoires.
                    If mul = 1 Then 'de 1 a 2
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

            ' A missing edge shows "/" in both operands and the result, and its result field is
            ' disabled so nothing can be entered there.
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

            ' total is disabled only when both extra rows are missing. With one extra row present
            ' it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                c1.total.Text = "/"
                c1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label that is in use gets the prefix
            ' nombrechiffre followed by " x". Rows 2 and 3 get it only if their edge matched.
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

        ' The left-side placement is tried only when no anchor was found to the left of the piece.
        ' It uses the same scan, height limit and 10 px tolerance.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle14_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot here is 30 px left of the anchor. Example:
                                ' anchor at Left 100, piece dropped at Left 74, and 74 - 70 = 4
                                ' falls within tolerance.
                                If triangle14_6.Top - ctrl.Top <= 10 And triangle14_6.Top - ctrl.Top >= -10 And triangle14_6.Left - (ctrl.Left - 30) <= 10 And triangle14_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's g edge touches the piece, so colour 2 or 4 is
                                    ' required and its number goes to chiffre2g.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle14_6.Top = ctrl.Top
                                        triangle14_6.Left = ctrl.Left - 30
                                        triangle14_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch and is not reset
                                        ' anywhere in this handler, so it keeps its value across
                                        ' later releases.
                                        gauche = 1
                                    Else
                                        triangle14_6.Top = triangle14_1.Top
                                        triangle14_6.Left = triangle14_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second edge for the left-side placement: a neighbour exactly 30 px further left on
            ' the same Top, whose d edge (colour 1 or 4) is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle14_6.Left - 30 = ctrl2.Left And triangle14_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle14_6.Top = triangle14_1.Top
                                            triangle14_6.Left = triangle14_1.Left
                                            triangle14_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third edge for the left-side placement, which works like the right-side case: a
            ' neighbour exactly 53 px above whose b edge is paired with chiffre1h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle14_6.Top - 53 = ctrl3.Top And triangle14_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle14_6.Top = triangle14_1.Top
                                            triangle14_6.Left = triangle14_1.Left
                                            triangle14_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same exact-overlap check, now for the piece's left-side position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle14_6.Top = ctrl4.Top And triangle14_6.Left = ctrl4.Left And ctrl4.Name <> "triangle14_6" Then
                                    triangle14_6.Enabled = True
                                    triangle14_6.Top = triangle14_1.Top
                                    triangle14_6.Left = triangle14_1.Left
                                    triangle14_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In window c2, row 1 pairs the anchor's g number (chiffre2g) with chiffre1d, so the
            ' operand pairing is mirrored compared with the right-side placement.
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
                    mul = Int((2 * Rnd()) + 1) 'genere des entiers aleatoires.
                    If mul = 1 Then 'de 1 a 2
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

                ' Row 2 pairs the left neighbour's d number (chiffre3d) with chiffre1g.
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
                        mul = Int((2 * Rnd()) + 1) 'genere des entiers aleatoires.
                        If mul = 1 Then 'de 1 a 2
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

                ' Row 3 uses the upper neighbour's b number with chiffre1h, as in the right-side
                ' window.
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
                        mul = Int((2 * Rnd()) + 1) 'genere des entiers aleatoires.
                        If mul = 1 Then 'de 1 a 2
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

                ' The same "/" placeholders and disabled fields are applied for edges that did not
                ' match.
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

        ' The placement below an anchor is tried last, only when neither side placement found an
        ' anchor.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle14_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The piece must be about 53 px below the anchor and aligned on
                                ' Left, within 10 px each way. Example: anchor at Top 200, piece
                                ' dropped at Top 258; 258 - 200 - 53 = 5, so it matches.
                                If triangle14_6.Top - ctrl.Top - 53 <= 10 And triangle14_6.Top - ctrl.Top - 53 >= -10 And triangle14_6.Left - ctrl.Left <= 10 And triangle14_6.Left - ctrl.Left >= -10 Then
                                    ' The anchor's b edge touches the piece from above, so colour
                                    ' 3 or 4 is required.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece snaps to exactly 53 px below the anchor, and
                                        ' its own h number will be paired with the anchor's b
                                        ' number.
                                        triangle14_6.Top = ctrl.Top + 53
                                        triangle14_6.Left = ctrl.Left
                                        triangle14_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle14_6.Top = triangle14_1.Top
                                        triangle14_6.Left = triangle14_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In this placement, the neighbour exactly 30 px to the left supplies its d edge
            ' (colour 1 or 4), which is stored in chiffre3d for row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle14_6.Left - 30 = ctrl2.Left And triangle14_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle14_6.Top = triangle14_1.Top
                                            triangle14_6.Left = triangle14_1.Left
                                            triangle14_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The neighbour exactly 30 px to the right supplies its g edge (colour 2 or 4). It is
            ' stored in chiffre4g and paired with chiffre1d in row 3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle14_6.Left + 30 = ctrl3.Left And triangle14_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle14_6.Top = triangle14_1.Top
                                            triangle14_6.Left = triangle14_1.Left
                                            triangle14_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The exact-overlap check runs once more, for the position below the anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle14_6.Top = ctrl4.Top And triangle14_6.Left = ctrl4.Left And ctrl4.Name <> "triangle14_6" Then
                                    triangle14_6.Enabled = True
                                    triangle14_6.Top = triangle14_1.Top
                                    triangle14_6.Left = triangle14_1.Left
                                    triangle14_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In window c3, row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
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
                    mul = Int((2 * Rnd()) + 1) 'genere des entiers aleatoires.
                    If mul = 1 Then 'de 1 a 2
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
                        mul = Int((2 * Rnd()) + 1) 'genere des entiers aleatoires.
                        If mul = 1 Then 'de 1 a 2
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

                ' For this placement, row 3 is the right-hand neighbour rather than a piece above.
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
                        mul = Int((2 * Rnd()) + 1) 'genere des entiers aleatoires.
                        If mul = 1 Then 'de 1 a 2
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

                ' Missing side edges get the same "/" placeholders and disabled result fields as
                ' in the other windows.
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

                ' Operand labels for row 2 and row 3 are filled only if their edges matched.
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

        'REMETTRE LE TRIANGLE14_6 A SA PLACE ---------------------------------------------
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No anchor was found in any placement, so the piece goes back to triangle14_1's
            ' position. Enabled was not changed on this path.
            triangle14_6.Top = triangle14_1.Top
            triangle14_6.Left = triangle14_1.Left
        End If

        ' The counter grows by one per successful snap, however many edges matched, and compteur
        ' shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub
End Class
