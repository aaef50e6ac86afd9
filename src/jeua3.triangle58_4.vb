' Handles the mouse release on the triangle58_4 piece in Panel1. A right click swaps it for
' triangle58_5. Otherwise the code tries to snap it next to a placed (disabled) triangle: first to
' the right of one, then to its left, then below it. Each try checks colour codes on every
' touching edge through couleur1/couleur_triangle and chiffre/chiffrage. A refused or unmatched
' drop sends the piece back to triangle58_1's position. An accepted drop locks the piece, opens a
' calculseul form with one exercise per touching edge and adds one to the placement counter.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' The whole placement check runs on every release. The piece stays Enabled until a drop is
    ''' accepted, and Enabled False is the "placed" marker that every scan below tests on other
    ''' triangles.
    ''' </summary>
    Private Sub triangle58_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle58_4.MouseUpEvent
        ' Button 2 swaps this piece for triangle58_5 and returns at once, so a right click never
        ' snaps, opens a form or changes the counter.
        If e.button = 2 Then
            triangle58_4.Visible = False
            triangle58_5.Visible = True
            ' BringToFront makes the newly shown triangle58_5 draw over the other controls in
            ' Panel1 at the same spot.
            triangle58_5.BringToFront()
            Return
        End If
        ' _mouseDown is cleared only for button 1, yet any button other than 2 still runs the
        ' placement check below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' trg1..trg3 record a snap in the first, second or third try. trd and trh record a second
        ' and a third touching neighbour for that try. These are fields, so they are reset on each
        ' release; otherwise values left over from the previous drop would add rows to the new
        ' form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge values, paired with the neighbours' values in the
        ' exercises. For example, the first try pairs the neighbour's chiffre2d with chiffre1g.
        chiffre1g = 8
        chiffre1d = 1
        chiffre1h = 1
        ' First try. The loops build 183 names, triangle1_1 to triangle61_5, using only the odd
        ' suffixes 1, 3 and 5. They look for a placed triangle whose right-hand slot (30 px to its
        ' right, same Top) lies within 10 px of the piece.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                ' Panel1.Controls is walked once per built name, so each scan in this handler
                ' costs 183 passes over the panel's controls.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled triangles count, and only while the piece is higher than
                        ' socle1's top minus one triangle height. For example, with socle1.Top 500
                        ' and a height of 53, the piece's Top must be under 447, or no snap is
                        ' tried in this loop.
                        If ctrl.Enabled = False And triangle58_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8-letter prefix "triangle", so
                            ' "triangle12_3" gives "coul12_3d". couleur is read right after
                            ' couleur_triangle, so couleur1 must be set before that call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a ±10 px window around (ctrl.Left + 30, ctrl.Top). For
                            ' example, ctrl.Left 110 and piece Left 145 give 145 - 140 = 5, which
                            ' passes, and the piece is then placed at Left 140.
                            If triangle58_4.Top - ctrl.Top <= 10 And triangle58_4.Top - ctrl.Top >= -10 And triangle58_4.Left - (ctrl.Left + 30) <= 10 And triangle58_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side only codes 3 and 4 accept the piece. Any other code
                                ' on a nearby placed triangle sends the piece home and ends the
                                ' handler without counting.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre gets the same key as couleur1. The value read from
                                    ' chiffred after chiffrage is kept in chiffre2d for row 1 of
                                    ' the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping writes exact grid coordinates. The neighbour checks
                                    ' below compare positions with = and no tolerance, so they
                                    ' depend on this.
                                    triangle58_4.Top = ctrl.Top
                                    triangle58_4.Left = ctrl.Left + 30
                                    ' From here the piece counts as placed. The refusal paths
                                    ' further down set Enabled back to True when they undo the
                                    ' snap.
                                    triangle58_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle58_1's location is the home position. Enabled has
                                    ' not been cleared on this path, so only the position is
                                    ' restored.
                                    triangle58_4.Top = triangle58_1.Top
                                    triangle58_4.Left = triangle58_1.Left
                                    Return
                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' Right-neighbour check after the first snap. A placed triangle exactly 30 px to the right
        ' at the same Top must show code 1, 2, 3 or 4 on its g key. A match stores chiffre3g for
        ' row 2; any other code undoes the snap.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then


                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle58_4.Left + 30 = ctrl2.Left And triangle58_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' Undoing the snap restores the home position and
                                        ' re-enables the piece. Return skips the form and the
                                        ' counter.
                                        triangle58_4.Top = triangle58_1.Top
                                        triangle58_4.Left = triangle58_1.Left
                                        triangle58_4.Enabled = True
                                        Return
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Upper-neighbour check. A placed triangle exactly 53 px above, at the same Left, must
        ' show code 2 or 4 on its b key; this stores chiffre4b for row 3.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then


                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' 53 is the same vertical step the third try uses when it places a
                                ' piece below a triangle (ctrl.Top + 53).
                                If triangle58_4.Top - 53 = ctrl3.Top And triangle58_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        ' Refusing here, after the snap and possibly after a
                                        ' matching right neighbour, still sends the piece home and
                                        ' leaves no form open.
                                        triangle58_4.Top = triangle58_1.Top
                                        triangle58_4.Left = triangle58_1.Left
                                        triangle58_4.Enabled = True
                                        Return
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Occupancy check over the even-suffixed names (_2, _4, _6). If another placed triangle
        ' sits exactly where the piece now is, the slot is taken and the piece goes home. This
        ' check runs even when trg1 is 0.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then


                        If ctrl4.Enabled = False Then

                            ' The name test stops the piece from matching itself, since
                            ' triangle58_4 is in this even-suffixed set.
                            If triangle58_4.Top = ctrl4.Top And triangle58_4.Left = ctrl4.Left And ctrl4.Name <> "triangle58_4" Then
                                triangle58_4.Enabled = True
                                triangle58_4.Top = triangle58_1.Top
                                triangle58_4.Left = triangle58_1.Left
                                triangle58_4.Enabled = True
                                Return
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The exercise form is built only after every refusal check has passed. Row 1 is always
        ' filled; rows 2 and 3 only when trd1 or trh1 was set.
        If trg1 = 1 Then
            ' Each accepted drop creates and shows a new calculseul instance.
            Dim cr As New calculseul
            cr.Show()
            ' operation picks the sign. 1 adds with the neighbour's value first, 2 and 4 put the
            ' larger value first, and 3 picks the order at random.
            If operation = 1 Then
                cr.chiffre1.Text = chiffre2d
                cr.chiffre2.Text = chiffre1g
                cr.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. For example, chiffre2d 3 and
                ' chiffre1g 8 give 8 - 3. On a tie the Else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    cr.chiffre1.Text = chiffre2d
                    cr.chiffre2.Text = chiffre1g
                Else
                    cr.chiffre1.Text = chiffre1g
                    cr.chiffre2.Text = chiffre2d
                End If

                cr.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns values in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2 with even odds, and that picks the operand order.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    cr.chiffre1.Text = chiffre2d
                    cr.chiffre2.Text = chiffre1g
                Else
                    cr.chiffre1.Text = chiffre1g
                    cr.chiffre2.Text = chiffre2d
                End If
                cr.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction; a tie puts chiffre1g
                ' first.
                If chiffre2d > chiffre1g Then
                    cr.chiffre1.Text = chiffre2d
                    cr.chiffre2.Text = chiffre1g
                Else
                    cr.chiffre1.Text = chiffre1g
                    cr.chiffre2.Text = chiffre2d
                End If
                cr.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's chiffre3g with this piece's chiffre1d, using the
            ' same operand rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    cr.chiffre3.Text = chiffre3g
                    cr.chiffre4.Text = chiffre1d
                    cr.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        cr.chiffre3.Text = chiffre3g
                        cr.chiffre4.Text = chiffre1d
                    Else
                        cr.chiffre3.Text = chiffre1d
                        cr.chiffre4.Text = chiffre3g
                    End If

                    cr.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cr.chiffre3.Text = chiffre3g
                        cr.chiffre4.Text = chiffre1d
                    Else
                        cr.chiffre3.Text = chiffre1d
                        cr.chiffre4.Text = chiffre3g
                    End If
                    cr.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        cr.chiffre3.Text = chiffre3g
                        cr.chiffre4.Text = chiffre1d
                    Else
                        cr.chiffre3.Text = chiffre1d
                        cr.chiffre4.Text = chiffre3g
                    End If
                    cr.signe2.Text = ":"
                End If

            End If
            ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    cr.chiffre5.Text = chiffre4b
                    cr.chiffre6.Text = chiffre1h
                    cr.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        cr.chiffre5.Text = chiffre4b
                        cr.chiffre6.Text = chiffre1h
                    Else
                        cr.chiffre5.Text = chiffre1h
                        cr.chiffre6.Text = chiffre4b
                    End If

                    cr.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cr.chiffre5.Text = chiffre4b
                        cr.chiffre6.Text = chiffre1h
                    Else
                        cr.chiffre5.Text = chiffre1h
                        cr.chiffre6.Text = chiffre4b
                    End If
                    cr.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        cr.chiffre5.Text = chiffre4b
                        cr.chiffre6.Text = chiffre1h
                    Else
                        cr.chiffre5.Text = chiffre1h
                        cr.chiffre6.Text = chiffre4b
                    End If
                    cr.signe3.Text = ":"
                End If
            End If
            ' A row with no touching neighbour shows "/" in its operands and result, and its
            ' result control is disabled.
            If trd1 = 0 Then
                cr.chiffre3.Text = "/"
                cr.chiffre4.Text = "/"
                cr.resultat2.Text = "/"
                cr.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                cr.chiffre5.Text = "/"
                cr.chiffre6.Text = "/"
                cr.resultat3.Text = "/"
                cr.resultat3.Enabled = False
            End If
            ' When row 1 is the only exercise, the total is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                cr.total.Text = "/"
                cr.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each active row show nombrechiffre
            ' followed by " x". m3–m6 are left untouched for inactive rows.
            If chiffremultiple = 1 Then
                cr.m1.Text = nombrechiffre & " x"
                cr.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    cr.m3.Text = nombrechiffre & " x"
                    cr.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    cr.m5.Text = nombrechiffre & " x"
                    cr.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Second try, reached only when the first did not snap. The piece's slot is 30 px to the
        ' left of a placed triangle, and the g-key code decides. gauche is set to 1 here and
        ' nowhere else in this handler.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle58_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is centred on ctrl.Left - 30. For example, ctrl.Left
                                ' 200 and piece Left 165 give 165 - 170 = -5, which passes, and
                                ' the piece is placed at Left 170.
                                If triangle58_4.Top - ctrl.Top <= 10 And triangle58_4.Top - ctrl.Top >= -10 And triangle58_4.Left - (ctrl.Left - 30) <= 10 And triangle58_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' On this side any code from 1 to 4 accepts; other codes send
                                    ' the piece home before it was disabled.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle58_4.Top = ctrl.Top
                                        triangle58_4.Left = ctrl.Left - 30
                                        triangle58_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle58_4.Top = triangle58_1.Top
                                        triangle58_4.Left = triangle58_1.Left
                                        Return

                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next
            ' Left-neighbour check for the snapped piece. A placed triangle exactly 30 px further
            ' left at the same Top needs code 3 or 4 on its d key, which stores chiffre3d and
            ' trd2.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle58_4.Left - 30 = ctrl2.Left And triangle58_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else

                                            triangle58_4.Top = triangle58_1.Top
                                            triangle58_4.Left = triangle58_1.Left
                                            triangle58_4.Enabled = True
                                            Return
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same upper-neighbour rule as the first try: a triangle 53 px above with b-key code 2
            ' or 4 gives chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle58_4.Top - 53 = ctrl3.Top And triangle58_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle58_4.Top = triangle58_1.Top
                                            triangle58_4.Left = triangle58_1.Left
                                            triangle58_4.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The occupancy check runs before the form opens. Because a taken slot returns early,
            ' no exercise is shown for a slot that is then refused.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then

                                If triangle58_4.Top = ctrl4.Top And triangle58_4.Left = ctrl4.Left And ctrl4.Name <> "triangle58_4" Then
                                    triangle58_4.Enabled = True
                                    triangle58_4.Top = triangle58_1.Top
                                    triangle58_4.Left = triangle58_1.Left
                                    triangle58_4.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second try's pairs are chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim ca As New calculseul
                ca.Show()
                If operation = 1 Then
                    ca.chiffre1.Text = chiffre2g
                    ca.chiffre2.Text = chiffre1d
                    ca.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction puts the larger value first; on a tie chiffre1d comes first.
                    If chiffre2g > chiffre1d Then
                        ca.chiffre1.Text = chiffre2g
                        ca.chiffre2.Text = chiffre1d
                    Else
                        ca.chiffre1.Text = chiffre1d
                        ca.chiffre2.Text = chiffre2g
                    End If

                    ca.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        ca.chiffre1.Text = chiffre2g
                        ca.chiffre2.Text = chiffre1d
                    Else
                        ca.chiffre1.Text = chiffre1d
                        ca.chiffre2.Text = chiffre2g
                    End If
                    ca.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        ca.chiffre1.Text = chiffre2g
                        ca.chiffre2.Text = chiffre1d
                    Else
                        ca.chiffre1.Text = chiffre1d
                        ca.chiffre2.Text = chiffre2g
                    End If
                    ca.signe1.Text = ":"
                End If
                ' Row 2 exists only when a left neighbour touched the piece.
                If trd2 = 1 Then
                    If operation = 1 Then
                        ca.chiffre3.Text = chiffre3d
                        ca.chiffre4.Text = chiffre1g
                        ca.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            ca.chiffre3.Text = chiffre3d
                            ca.chiffre4.Text = chiffre1g
                        Else
                            ca.chiffre3.Text = chiffre1g
                            ca.chiffre4.Text = chiffre3d
                        End If

                        ca.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            ca.chiffre3.Text = chiffre3d
                            ca.chiffre4.Text = chiffre1g
                        Else
                            ca.chiffre3.Text = chiffre1g
                            ca.chiffre4.Text = chiffre3d
                        End If
                        ca.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            ca.chiffre3.Text = chiffre3d
                            ca.chiffre4.Text = chiffre1g
                        Else
                            ca.chiffre3.Text = chiffre1g
                            ca.chiffre4.Text = chiffre3d
                        End If
                        ca.signe2.Text = ":"
                    End If

                End If
                ' Row 3 uses the upper neighbour's chiffre4b against chiffre1h, as in the first
                ' try.
                If trh2 = 1 Then
                    If operation = 1 Then
                        ca.chiffre5.Text = chiffre4b
                        ca.chiffre6.Text = chiffre1h
                        ca.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            ca.chiffre5.Text = chiffre4b
                            ca.chiffre6.Text = chiffre1h
                        Else
                            ca.chiffre5.Text = chiffre1h
                            ca.chiffre6.Text = chiffre4b
                        End If

                        ca.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            ca.chiffre5.Text = chiffre4b
                            ca.chiffre6.Text = chiffre1h
                        Else
                            ca.chiffre5.Text = chiffre1h
                            ca.chiffre6.Text = chiffre4b
                        End If
                        ca.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            ca.chiffre5.Text = chiffre4b
                            ca.chiffre6.Text = chiffre1h
                        Else
                            ca.chiffre5.Text = chiffre1h
                            ca.chiffre6.Text = chiffre4b
                        End If
                        ca.signe3.Text = ":"
                    End If
                End If
                ' Missing rows get "/" placeholders and a disabled result, as in the first try.
                If trd2 = 0 Then
                    ca.chiffre3.Text = "/"
                    ca.chiffre4.Text = "/"
                    ca.resultat2.Text = "/"
                    ca.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    ca.chiffre5.Text = "/"
                    ca.chiffre6.Text = "/"
                    ca.resultat3.Text = "/"
                    ca.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    ca.total.Text = "/"
                    ca.total.Enabled = False
                End If
                ' The m-label rule is the same as in the first try, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    ca.m1.Text = nombrechiffre & " x"
                    ca.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        ca.m3.Text = nombrechiffre & " x"
                        ca.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        ca.m5.Text = nombrechiffre & " x"
                        ca.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '*************TRIANGLE 3********************
        If trg1 = 0 And trg2 = 0 Then
            ' Third try, reached only when neither side try snapped. The piece goes 53 px below a
            ' placed triangle at the same Left, and that triangle's b-key code must be 2 or 4.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle58_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The vertical gap has 53 taken off before the ±10 test. For
                                ' example, ctrl.Top 100 and piece Top 160 give 160 - 100 - 53 = 7,
                                ' which passes, and the piece is placed at Top 153.
                                If triangle58_4.Top - ctrl.Top - 53 <= 10 And triangle58_4.Top - ctrl.Top - 53 >= -10 And triangle58_4.Left - ctrl.Left <= 10 And triangle58_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle58_4.Top = ctrl.Top + 53
                                        triangle58_4.Left = ctrl.Left
                                        triangle58_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle58_4.Top = triangle58_1.Top
                                        triangle58_4.Left = triangle58_1.Left
                                        Return
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour of the lowered piece: code 3 or 4 on the d key gives chiffre3d and
            ' trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle58_4.Left - 30 = ctrl2.Left And triangle58_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle58_4.Top = triangle58_1.Top
                                            triangle58_4.Left = triangle58_1.Left
                                            triangle58_4.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right neighbour of the lowered piece: a placed triangle 30 px to the right with
            ' g-key code 1 to 4 gives chiffre4g. The flag set is trh3, so this side neighbour
            ' fills row 3 of the form.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle58_4.Left + 30 = ctrl3.Left And triangle58_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle58_4.Top = triangle58_1.Top
                                            triangle58_4.Left = triangle58_1.Left
                                            triangle58_4.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Occupancy check for the third try, again before any form is shown.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then

                                If triangle58_4.Top = ctrl4.Top And triangle58_4.Left = ctrl4.Left And ctrl4.Name <> "triangle58_4" Then
                                    triangle58_4.Enabled = True
                                    triangle58_4.Top = triangle58_1.Top
                                    triangle58_4.Left = triangle58_1.Left
                                    triangle58_4.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The third try's pairs are chiffre2b with chiffre1h, chiffre3d with chiffre1g, and
            ' chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim cl As New calculseul
                cl.Show()
                If operation = 1 Then
                    cl.chiffre1.Text = chiffre2b
                    cl.chiffre2.Text = chiffre1h
                    cl.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction puts the larger value first; on a tie chiffre1h comes first.
                    If chiffre2b > chiffre1h Then
                        cl.chiffre1.Text = chiffre2b
                        cl.chiffre2.Text = chiffre1h
                    Else
                        cl.chiffre1.Text = chiffre1h
                        cl.chiffre2.Text = chiffre2b
                    End If

                    cl.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cl.chiffre1.Text = chiffre2b
                        cl.chiffre2.Text = chiffre1h
                    Else
                        cl.chiffre1.Text = chiffre1h
                        cl.chiffre2.Text = chiffre2b
                    End If
                    cl.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        cl.chiffre1.Text = chiffre2b
                        cl.chiffre2.Text = chiffre1h
                    Else
                        cl.chiffre1.Text = chiffre1h
                        cl.chiffre2.Text = chiffre2b
                    End If
                    cl.signe1.Text = ":"
                End If
                ' Row 2 is filled only when a left neighbour touched the lowered piece.
                If trd3 = 1 Then
                    If operation = 1 Then
                        cl.chiffre3.Text = chiffre3d
                        cl.chiffre4.Text = chiffre1g
                        cl.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cl.chiffre3.Text = chiffre3d
                            cl.chiffre4.Text = chiffre1g
                        Else
                            cl.chiffre3.Text = chiffre1g
                            cl.chiffre4.Text = chiffre3d
                        End If

                        cl.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cl.chiffre3.Text = chiffre3d
                            cl.chiffre4.Text = chiffre1g
                        Else
                            cl.chiffre3.Text = chiffre1g
                            cl.chiffre4.Text = chiffre3d
                        End If
                        cl.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cl.chiffre3.Text = chiffre3d
                            cl.chiffre4.Text = chiffre1g
                        Else
                            cl.chiffre3.Text = chiffre1g
                            cl.chiffre4.Text = chiffre3d
                        End If
                        cl.signe2.Text = ":"
                    End If

                End If
                ' In this try row 3 uses chiffre4g and chiffre1d, not the b values the other two
                ' tries use.
                If trh3 = 1 Then
                    If operation = 1 Then
                        cl.chiffre5.Text = chiffre4g
                        cl.chiffre6.Text = chiffre1d
                        cl.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            cl.chiffre5.Text = chiffre4g
                            cl.chiffre6.Text = chiffre1d
                        Else
                            cl.chiffre5.Text = chiffre1d
                            cl.chiffre6.Text = chiffre4g
                        End If

                        cl.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cl.chiffre5.Text = chiffre4g
                            cl.chiffre6.Text = chiffre1d
                        Else
                            cl.chiffre5.Text = chiffre1d
                            cl.chiffre6.Text = chiffre4g
                        End If

                        cl.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            cl.chiffre5.Text = chiffre4g
                            cl.chiffre6.Text = chiffre1d
                        Else
                            cl.chiffre5.Text = chiffre1d
                            cl.chiffre6.Text = chiffre4g
                        End If
                        cl.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked and disabled, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    cl.chiffre3.Text = "/"
                    cl.chiffre4.Text = "/"
                    cl.resultat2.Text = "/"
                    cl.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    cl.chiffre5.Text = "/"
                    cl.chiffre6.Text = "/"
                    cl.resultat3.Text = "/"
                    cl.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    cl.total.Text = "/"
                    cl.total.Enabled = False
                End If
                ' The m-label rule is the same as in the first try, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    cl.m1.Text = nombrechiffre & " x"
                    cl.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        cl.m3.Text = nombrechiffre & " x"
                        cl.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        cl.m5.Text = nombrechiffre & " x"
                        cl.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Reached with no flag set when nothing was near or the piece was too low. It goes home,
        ' and Enabled is already True because no path that ends here clears it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle58_4.Top = triangle58_1.Top
            triangle58_4.Left = triangle58_1.Left
        End If
        ' Every refusal returned earlier, so a set flag here means an accepted drop. At most one
        ' of trg1..trg3 can be set, so compteurtriangle grows by exactly one, and compteur shows
        ' the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
