' Handles the drop of the draggable piece triangle34_2 on Panel1. It tries to snap the piece
' beside a placed triangle, checks the piece's other sides against any neighbors there, and opens
' a calculseul window with one arithmetic row per matched side. Three placements are tried in
' order: the piece to the right of a triangle, then to its left, then below it. Each later
' placement runs only when the earlier ones snapped nothing. Side colours come from
' couleur_triangle, given a key in couleur1 and read back through couleur, and side values come
' from chiffrage, given a key in chiffre and read back through chiffreg, chiffred or chiffreb.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Every rejection path moves the piece back onto triangle34_1 and leaves with Exit Sub, so no
    ''' later stage runs on a rejected drop. Only a drop that passes every check it meets reaches
    ''' the counter update at the end.
    ''' </summary>
    Private Sub triangle34_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle34_2.MouseUpEvent


        ' A right-button release does no placement. It swaps this piece for triangle34_3, shown
        ' and raised above the other controls, and leaves every flag and the counter untouched.
        If e.button = vbRightButton Then
            triangle34_2.Visible = False
            triangle34_3.Visible = True
            triangle34_3.BringToFront()
            Exit Sub
        End If


        ' Only the left button clears the drag state kept in _mouseDown. A release with any other
        ' non-right button still runs the placement checks below.
        If e.button = vbLeftButton Then
            _mouseDown = False
        End If

        ' The tr flags record, for placement 1 (right of a triangle), 2 (left) and 3 (below),
        ' whether the main side matched (trg), the second side (trd) and the third side (trh).
        ' They must be cleared on every drop because each section below branches on them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed values for this piece's g, d and h sides. In the calculation window each one is
        ' paired with the value read from the neighbor side it faces.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1h = 8

        ' Placement 1 looks for a placed triangle whose second index is 1, 3 or 5 and that sits
        ' about 30 px left of the piece. The name is rebuilt for each of the 183 candidates and
        ' the whole Panel1.Controls list is searched for it, so names absent from the panel are
        ' simply skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' The search does not stop on a match. It keeps checking the remaining controls
                ' and candidates, and a later rejecting candidate can still end the drop.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled marks a triangle already placed. The height test only admits
                        ' drops whose top lies more than one triangle height above socle1's top,
                        ' so a piece released lower than that does not snap here.
                        If ctrl.Enabled = False And triangle34_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_3" gives the key "coul12_3d". This is the key of the
                            ' candidate's side that faces the piece in this placement.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' This is a tolerance window of ±10 px on both axes around the spot 30
                            ' px right of the candidate. Example: a candidate at Left 100, Top 200
                            ' and a piece released at Left 137, Top 195 give offsets 7 and -5,
                            ' both inside, so the piece snaps.
                            If triangle34_2.Top - ctrl.Top <= 10 And triangle34_2.Top - ctrl.Top >= -10 And triangle34_2.Left - (ctrl.Left + 30) <= 10 And triangle34_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' Accepts side colour 2 or 4; colour 4 appears in every accepted
                                ' set in this method. Any other colour on a nearby candidate
                                ' rejects the drop at once, even if a later candidate in the scan
                                ' would have matched.
                                If couleur = 2 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    ' Kept as the first operand of row 1 in the calculation
                                    ' window.
                                    chiffre2d = chiffred

                                    ' Snapping to the exact offset matters because the neighbor
                                    ' checks below compare positions with equality, not with a
                                    ' tolerance.
                                    triangle34_2.Top = ctrl.Top
                                    triangle34_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. It also makes the piece
                                    ' pass the Enabled = False test in the overlap scan, which is
                                    ' why that scan excludes its own name.
                                    triangle34_2.Enabled = False

                                    ' trg1 = 1 gates the neighbor checks and the window for
                                    ' placement 1, and it keeps placements 2 and 3 from running.
                                    trg1 = 1

                                Else
                                    ' Rejection returns the piece to triangle34_1's position and
                                    ' stops before any window opens or the counter changes.
                                    triangle34_2.Top = triangle34_1.Top
                                    triangle34_2.Left = triangle34_1.Left
                                    Exit Sub


                                End If

                            End If


                        End If

                    End If
                Next ctrl


            Next b
        Next a


        ' With the piece snapped, this looks for a placed triangle exactly 30 px to its right at
        ' the same Top. That triangle's facing side has the g suffix, and a match fills row 2.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' A neighbor counts only when it is disabled. Unlike the snap search,
                            ' the neighbor search applies no height limit.
                            If ctrl2.Enabled = False Then

                                ' Key for the neighbor's side that faces the piece's d side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle34_2.Left + 30 = ctrl2.Left And triangle34_2.Top = ctrl2.Top Then
                                    ' Colour 3 or 4 is required; any other colour undoes the snap.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' Row 2's first operand, paired with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1


                                    Else
                                        ' Undoing the snap here also re-enables the piece, since
                                        ' the snap above disabled it. Without this step it would
                                        ' be left disabled at its home position.
                                        triangle34_2.Top = triangle34_1.Top
                                        triangle34_2.Left = triangle34_1.Left
                                        triangle34_2.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If
                    Next ctrl2

                Next d
            Next c

        End If

        ' Looks for a placed triangle exactly 53 px above the piece at the same Left. Its
        ' b-suffixed side must be colour 1 or 4, and its value fills row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' The test is exact. The 53 px vertical step and the 30 px
                                ' horizontal step are the offsets this method uses between
                                ' adjacent triangles.
                                If triangle34_2.Top - 53 = ctrl3.Top And triangle34_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()

                                        ' Row 3's first operand. Placements 1 and 2 both write
                                        ' chiffre4b.
                                        chiffre4b = chiffreb

                                        trh1 = 1


                                    Else
                                        triangle34_2.Top = triangle34_1.Top
                                        triangle34_2.Left = triangle34_1.Left
                                        triangle34_2.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If
                    Next ctrl3

                Next g
            Next f

        End If

        ' Overlap guard: if any placed triangle with second index 2, 4 or 6 has exactly the
        ' piece's Top and Left, the drop is undone, even after a successful snap. This guard runs
        ' whether or not placement 1 matched.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test skips the piece itself, which has the same position
                            ' and, once snapped, is also disabled.
                            If triangle34_2.Top = ctrl4.Top And triangle34_2.Left = ctrl4.Left And ctrl4.Name <> "triangle34_2" Then
                                ' Enabled is set True both before and after the move; either
                                ' assignment alone gives the same end state.
                                triangle34_2.Enabled = True
                                triangle34_2.Top = triangle34_1.Top
                                triangle34_2.Left = triangle34_1.Left
                                triangle34_2.Enabled = True
                                Exit Sub

                            End If

                        End If
                    End If
                Next ctrl4

            Next i
        Next h

        ' Only a drop that matched its main side opens a calculseul window. Each drop creates a
        ' new instance, which is shown before its fields are filled.
        If trg1 = 1 Then

            ' Declared inside this branch, so placements 2 and 3 each build their own window
            ' variable.
            Dim calcul As New calculseul

            calcul.Show()

            ' operation picks the sign: 1 is +, 2 is -, 3 is x and 4 is :. Any other value leaves
            ' row 1's operands and sign unset here.
            If operation = 1 Then

                calcul.chiffre1.Text = chiffre2d

                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For - and :, the operand that compares greater with > is written first. Example:
                ' chiffre2d = 5 against chiffre1g = 2 gives "5 - 2", while chiffre2d = 1 gives "2
                ' - 1". Equal values take the Else branch and show the same number twice.
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g


                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Because Rnd returns a value in [0, 1),
                ' Int(2 * Rnd() + 1) yields 1 or 2. A 1 keeps the neighbor value first; a 2 swaps
                ' the order, which leaves the product unchanged.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g


                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbor matched. It pairs that neighbor's
            ' g value with this piece's d value, using the same sign rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then

                    calcul.chiffre3.Text = chiffre3g

                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then

                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d


                    Else

                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g

                    End If

                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d

                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g

                    End If

                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then

                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d


                    Else

                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g

                    End If

                    calcul.signe2.Text = ":"
                End If

            End If
            ' Row 3 is filled only when the triangle above matched. It pairs that triangle's b
            ' value with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then

                    calcul.chiffre5.Text = chiffre4b

                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then

                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h


                    Else

                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b

                    End If

                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h

                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b

                    End If

                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then

                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h


                    Else

                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b


                    End If

                    calcul.signe3.Text = ":"
                End If

            End If
            ' A row with no matching neighbor shows "/" in its operands and result, and its result
            ' box is disabled.
            If trd1 = 0 Then

                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False

            End If
            If trh1 = 0 Then

                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False

            End If
            ' When neither extra row matched, the total box is disabled as well, leaving row 1 as
            ' the only active row.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If

            ' When chiffremultiple is 1, the two labels of each filled row get nombrechiffre
            ' followed by " x"; for example, a nombrechiffre of 3 gives "3 x". Rows shown as "/"
            ' keep their labels.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If


            End If

        End If

        ' Placement 2 runs only when placement 1 snapped nothing. The piece snaps 30 px left of a
        ' placed triangle, and that triangle's g-suffixed side must be colour 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle34_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Uses the same ±10 px window, now centred on ctrl.Left - 30.
                                ' Example: for a candidate at Left 100, a piece at Left 65 gives
                                ' 65 - 70 = -5, which is inside the window.
                                If triangle34_2.Top - ctrl.Top <= 10 And triangle34_2.Top - ctrl.Top >= -10 And triangle34_2.Left - (ctrl.Left - 30) <= 10 And triangle34_2.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        ' Row 1's first operand for this placement, paired with
                                        ' chiffre1d.
                                        chiffre2g = chiffreg

                                        triangle34_2.Top = ctrl.Top
                                        triangle34_2.Left = ctrl.Left - 30
                                        triangle34_2.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only by this placement and is never
                                        ' cleared in this method.
                                        gauche = 1

                                    Else
                                        triangle34_2.Top = triangle34_1.Top
                                        triangle34_2.Left = triangle34_1.Left
                                        Exit Sub


                                    End If

                                End If


                            End If

                        End If
                    Next ctrl


                Next b
            Next a


            ' Looks for a neighbor exactly 30 px left of the snapped piece whose d side is colour
            ' 2 or 4. A match fills row 2 against chiffre1g, and a mismatch undoes the snap.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle34_2.Left - 30 = ctrl2.Left And triangle34_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1


                                        Else
                                            triangle34_2.Top = triangle34_1.Top
                                            triangle34_2.Left = triangle34_1.Left
                                            triangle34_2.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If
                        Next ctrl2

                    Next d
                Next c

            End If

            ' Same check as in placement 1 for a placed triangle 53 px above.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle34_2.Top - 53 = ctrl3.Top And triangle34_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1


                                        Else
                                            triangle34_2.Top = triangle34_1.Top
                                            triangle34_2.Left = triangle34_1.Left
                                            triangle34_2.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If
                        Next ctrl3

                    Next g
                Next f

            End If

            ' Same overlap guard as in placement 1, run whether or not placement 2 snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle34_2.Top = ctrl4.Top And triangle34_2.Left = ctrl4.Left And ctrl4.Name <> "triangle34_2" Then
                                    triangle34_2.Enabled = True
                                    triangle34_2.Top = triangle34_1.Top
                                    triangle34_2.Left = triangle34_1.Left
                                    triangle34_2.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If
                    Next ctrl4

                Next i
            Next h

            ' Builds the window as placement 1 does, with the pairs (chiffre2g, chiffre1d),
            ' (chiffre3d, chiffre1g) and (chiffre4b, chiffre1h).
            If trg2 = 1 Then

                Dim calcul As New calculseul

                calcul.Show()

                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2g

                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Uses the same larger-first ordering for - and : as placement 1.
                    If chiffre2g > chiffre1d Then

                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d


                    Else

                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g

                    End If

                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d

                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g

                    End If

                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then

                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d


                    Else

                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g

                    End If

                    calcul.signe1.Text = ":"
                End If

                ' Row 2 is filled only when the left neighbor matched.
                If trd2 = 1 Then
                    If operation = 1 Then

                        calcul.chiffre3.Text = chiffre3d

                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g


                        Else

                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d

                        End If

                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g

                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d

                        End If

                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g


                        Else

                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d

                        End If

                        calcul.signe2.Text = ":"
                    End If

                End If
                If trh2 = 1 Then
                    If operation = 1 Then

                        calcul.chiffre5.Text = chiffre4b

                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then

                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h


                        Else

                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b

                        End If

                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h

                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b

                        End If

                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then

                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h


                        Else

                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b

                        End If

                        calcul.signe3.Text = ":"
                    End If

                End If

                ' Unmatched rows and the total are blanked and disabled as in placement 1.
                If trd2 = 0 Then

                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False


                End If
                If trh2 = 0 Then

                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False

                End If


                ' Applies the same label rule as placement 1, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' Placement 3 runs only when neither side placement snapped. The piece goes directly below
        ' a placed triangle, 53 px lower at the same Left, and that triangle's b side must be
        ' colour 1 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle34_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The window is centred on ctrl.Top + 53. Example: a candidate at
                                ' Top 200 and a piece released at Top 258 give 258 - 200 - 53 = 5,
                                ' which is inside; Left must also be within 10 px of the
                                ' candidate's.
                                If triangle34_2.Top - ctrl.Top - 53 <= 10 And triangle34_2.Top - ctrl.Top - 53 >= -10 And triangle34_2.Left - ctrl.Left <= 10 And triangle34_2.Left - ctrl.Left >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()

                                        chiffre2b = chiffreb

                                        ' Sets the exact position below the candidate, which the
                                        ' equality tests that follow depend on.
                                        triangle34_2.Top = ctrl.Top + 53
                                        triangle34_2.Left = ctrl.Left
                                        triangle34_2.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle34_2.Top = triangle34_1.Top
                                        triangle34_2.Left = triangle34_1.Left
                                        Exit Sub


                                    End If

                                End If


                            End If

                        End If
                    Next ctrl


                Next b
            Next a


            ' Looks for a neighbor exactly 30 px left of the piece whose d side is colour 2 or 4.
            ' A match fills row 2 against chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle34_2.Left - 30 = ctrl2.Left And triangle34_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1


                                        Else
                                            triangle34_2.Top = triangle34_1.Top
                                            triangle34_2.Left = triangle34_1.Left
                                            triangle34_2.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If
                        Next ctrl2

                    Next d
                Next c

            End If

            ' Looks for a neighbor exactly 30 px right of the piece whose g side is colour 3 or 4.
            ' A match fills row 3 against chiffre1d. Unlike the side placements, this placement
            ' checks no triangle above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle34_2.Left + 30 = ctrl3.Left And triangle34_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            ' Row 3's first operand; only placement 3 sets
                                            ' chiffre4g.
                                            chiffre4g = chiffreg

                                            trh3 = 1


                                        Else
                                            triangle34_2.Top = triangle34_1.Top
                                            triangle34_2.Left = triangle34_1.Left
                                            triangle34_2.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If
                        Next ctrl3

                    Next g
                Next f

            End If


            ' Same overlap guard as in the other placements.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle34_2.Top = ctrl4.Top And triangle34_2.Left = ctrl4.Left And ctrl4.Name <> "triangle34_2" Then
                                    triangle34_2.Enabled = True
                                    triangle34_2.Top = triangle34_1.Top
                                    triangle34_2.Left = triangle34_1.Left
                                    triangle34_2.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If
                    Next ctrl4

                Next i
            Next h

            ' Pairs for this placement: (chiffre2b, chiffre1h), (chiffre3d, chiffre1g) and
            ' (chiffre4g, chiffre1d), with the same sign and ordering rules.
            If trg3 = 1 Then

                Dim calcul As New calculseul

                calcul.Show()

                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then

                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h


                    Else

                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b

                    End If

                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h

                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b

                    End If

                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then

                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h


                    Else

                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b


                    End If

                    calcul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then

                        calcul.chiffre3.Text = chiffre3d

                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g


                        Else

                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d

                        End If

                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g

                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d

                        End If

                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g


                        Else

                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d

                        End If

                        calcul.signe2.Text = ":"
                    End If

                End If
                If trh3 = 1 Then
                    If operation = 1 Then

                        calcul.chiffre5.Text = chiffre4g

                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then

                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d


                        Else

                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g

                        End If

                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d

                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g

                        End If

                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then

                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d


                        Else

                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g

                        End If

                        calcul.signe3.Text = ":"
                    End If

                End If

                ' Blanking rules as in the other placements, keyed on trd3 and trh3.
                If trd3 = 0 Then

                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False

                End If
                If trh3 = 0 Then

                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False

                End If

                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' Nothing snapped in any placement, so the piece returns to triangle34_1's position. No
        ' snap in this call disabled it, so Enabled needs no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle34_2.Top = triangle34_1.Top
            triangle34_2.Left = triangle34_1.Left

        End If

        ' One more placed piece is counted and compteur shows the running total. Reaching this
        ' point means no rejection exited early.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub

End Class
