' Handles the release of the triangle56_4 piece on Panel1. A right click swaps it for
' triangle56_5. A left release tries to snap it beside a disabled piece, and this handler disables
' a piece once it snaps. Three anchors are tried in order: about 30 px to its left, then about 30
' px to its right, then about 53 px above. For the first that fits, the handler checks the
' touching side's colour code, reads that side's number, and then looks for further neighbours at
' exact offsets around the snapped spot. A wrong colour, or an even-suffix disabled piece already
' at that spot, sends the piece back to triangle56_1's position and ends the handler; otherwise a
' calculseul form opens with one to three sums and the compteurtriangle counter goes up.
' Form-level fields carry the data: couleur1 and chiffre are set before couleur_triangle and
' chiffrage are called, and couleur, chiffred, chiffreg and chiffreb are read right after.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Three anchor branches run in priority order, each guarded by the flags of the earlier ones,
    ''' so at most one of trg1, trg2 and trg3 ends up set to 1 in a call.
    ''' </summary>
    Private Sub triangle56_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle56_4.MouseUpEvent
        ' Button 2 is the right button. triangle56_5 is shown on top in place of this piece, and the
        ' rest of the handler does not run for triangle56_4.
        If e.button = 2 Then
            triangle56_4.Visible = False
            triangle56_5.Visible = True
            triangle56_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; a release with any button code other than 2
        ' still runs all the snapping logic below.
        If e.button = 1 Then _mouseDown = False
        ' These flags are not declared in this handler, so they keep their values from the
        ' previous release; all nine are cleared before the branches test and set them. Each
        ' branch uses its own trio: trg for the anchor, trd and trh for its two extra neighbours.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own three values. Each sum pairs one of them with a neighbour's value:
        ' chiffre1g with a neighbour's d value, chiffre1d with a neighbour's g value, and
        ' chiffre1h with a neighbour's b value.
        chiffre1g = 4
        chiffre1d = 3
        chiffre1h = 2
        ' First branch: look for an anchor about 30 px to the left of the piece. The names
        ' triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5 are built, 183 in all, and each
        ' is matched by walking every control in Panel1.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' The scan does not stop at the first match. If a later anchor also falls within
                ' tolerance of the new position, the piece is snapped again and chiffre2d is
                ' overwritten.
                For Each ctrl In Panel1.Controls
                    If ctrl.name = triangle Then
                        ' Only disabled pieces count as anchors, and only while the piece's top is
                        ' more than one triangle1_1 height above socle1's top; a release lower
                        ' than that finds no anchor in this scan.
                        If ctrl.enabled = False And triangle56_4.top < socle1.top - triangle1_1.height Then
                            ' Mid from position 9 drops the 8-character prefix "triangle", so
                            ' triangle12_3 gives couleur1 = "coul12_3d"; the length 12 simply
                            ' covers the rest of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 has to be set
                            ' before it.
                            couleur_triangle()

                            ' The tolerance is 10 px each way around the spot 30 px right of the
                            ' anchor. With anchor left 100 and top 200, and piece left 138 and top
                            ' 195: 138 - 130 = 8 and 195 - 200 = -5 are both in range, so the
                            ' piece snaps to left 130, top 200.
                            If triangle56_4.top - ctrl.top <= 10 And triangle56_4.top - ctrl.top >= -10 And triangle56_4.left - (ctrl.left + 30) <= 10 And triangle56_4.left - (ctrl.left + 30) >= -10 Then
                                ' On this d side only codes 3 and 4 fit; any other code rejects
                                ' the drop.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is called with chiffre set to the same d key as
                                    ' couleur1, and chiffred is read right after it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps to the exact offset so that the
                                    ' exact-equality tests of the next scans line up with it.
                                    ' Disabling it is how the scans in this handler recognise a
                                    ' placed piece.
                                    triangle56_4.top = ctrl.top
                                    triangle56_4.left = ctrl.left + 30
                                    triangle56_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Wrong colour: the piece goes back to triangle56_1's position
                                    ' and the handler ends, so no form is shown and the counter is
                                    ' unchanged.
                                    triangle56_4.top = triangle56_1.top
                                    triangle56_4.left = triangle56_1.left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second scan, run only after an anchor was found. A disabled odd-suffix piece exactly 30
        ' px to the right of the snapped piece, at the same top, adds a second sum.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.name = triangle2 Then
                            If ctrl2.enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' This uses exact equality, not the 10 px tolerance, because the
                                ' piece now sits on the anchor's exact offsets.
                                If triangle56_4.left + 30 = ctrl2.left And triangle56_4.top = ctrl2.top Then
                                    ' Any code from 1 to 4 fits a g side; any other value rejects
                                    ' the whole drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with chiffre1d in row 2 of the
                                        ' form.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' A rejection after snapping must also re-enable the
                                        ' piece, because it was disabled when it snapped.
                                        triangle56_4.top = triangle56_1.top
                                        triangle56_4.left = triangle56_1.left
                                        triangle56_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third scan: a disabled odd-suffix piece exactly 53 px above the snapped piece, at the
        ' same left, adds the third sum.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.name = triangle3 Then
                            If ctrl3.enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle56_4.top - 53 = ctrl3.top And triangle56_4.left = ctrl3.left Then
                                    ' A b side fits only with codes 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is later paired with chiffre1h in row 3 of the
                                        ' form.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle56_4.top = triangle56_1.top
                                        triangle56_4.left = triangle56_1.left
                                        triangle56_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Occupancy check over the even suffixes 2, 4 and 6. If a disabled piece already sits at
        ' exactly this top and left, the drop is rejected even though the neighbours matched.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.name = triangle4 Then
                        If ctrl4.enabled = False Then
                            ' triangle56_4 is itself in the scanned set (h = 56, i = 4) and is
                            ' disabled once snapped, so its own name must be excluded or every
                            ' snap would be rejected.
                            If triangle56_4.top = ctrl4.top And triangle56_4.left = ctrl4.left And ctrl4.name <> "triangle56_4" Then
                                triangle56_4.Enabled = True
                                triangle56_4.top = triangle56_1.top
                                triangle56_4.left = triangle56_1.left
                                triangle56_4.Enabled = True
                                ' Leaving here means no form opens and the counter stays
                                ' unchanged, even though the neighbour flags were set.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' One calculseul form opens per successful drop. Row 1 always holds the anchor sum; rows 2
        ' and 3 are filled only for the extra neighbours found.
        If trg1 = 1 Then
            Dim calcul32 As calculseul
            calcul32 = New calculseul()
            calcul32.Show()
            ' operation selects the sign: 1 gives +, 2 gives -, 3 gives x, and 4 gives :. Any
            ' other value leaves row 1's fields untouched.
            If operation = 1 Then
                calcul32.chiffre1.Text = chiffre2d
                calcul32.chiffre2.Text = chiffre1g
                calcul32.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For - and : the larger value goes first, so chiffre2d = 7 and chiffre1g = 4 show
                ' 7 - 4. Equal values fall to the Else branch, which shows the same text either
                ' way.
                If chiffre2d > chiffre1g Then
                    calcul32.chiffre1.Text = chiffre2d
                    calcul32.chiffre2.Text = chiffre1g
                Else
                    calcul32.chiffre1.Text = chiffre1g
                    calcul32.chiffre2.Text = chiffre2d
                End If
                calcul32.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer. Rnd returns a value in [0, 1), so
                ' Int(2 * Rnd() + 1) is 1 or 2 and picks the order of the two factors.
                Randomize()

                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul32.chiffre1.Text = chiffre2d
                    calcul32.chiffre2.Text = chiffre1g
                Else
                    calcul32.chiffre1.Text = chiffre1g
                    calcul32.chiffre2.Text = chiffre2d
                End If
                calcul32.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul32.chiffre1.Text = chiffre2d
                    calcul32.chiffre2.Text = chiffre1g
                Else
                    calcul32.chiffre1.Text = chiffre1g
                    calcul32.chiffre2.Text = chiffre2d
                End If
                calcul32.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's g value chiffre3g with chiffre1d, using the same
            ' sign and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul32.chiffre3.Text = chiffre3g
                    calcul32.chiffre4.Text = chiffre1d
                    calcul32.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul32.chiffre3.Text = chiffre3g
                        calcul32.chiffre4.Text = chiffre1d
                    Else
                        calcul32.chiffre3.Text = chiffre1d
                        calcul32.chiffre4.Text = chiffre3g
                    End If
                    calcul32.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()

                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul32.chiffre3.Text = chiffre3g
                        calcul32.chiffre4.Text = chiffre1d
                    Else
                        calcul32.chiffre3.Text = chiffre1d
                        calcul32.chiffre4.Text = chiffre3g
                    End If
                    calcul32.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul32.chiffre3.Text = chiffre3g
                        calcul32.chiffre4.Text = chiffre1d
                    Else
                        calcul32.chiffre3.Text = chiffre1d
                        calcul32.chiffre4.Text = chiffre3g
                    End If
                    calcul32.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's b value chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul32.chiffre5.Text = chiffre4b
                    calcul32.chiffre6.Text = chiffre1h
                    calcul32.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul32.chiffre5.Text = chiffre4b
                        calcul32.chiffre6.Text = chiffre1h
                    Else
                        calcul32.chiffre5.Text = chiffre1h
                        calcul32.chiffre6.Text = chiffre4b
                    End If
                    calcul32.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()

                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul32.chiffre5.Text = chiffre4b
                        calcul32.chiffre6.Text = chiffre1h
                    Else
                        calcul32.chiffre5.Text = chiffre1h
                        calcul32.chiffre6.Text = chiffre4b
                    End If
                    calcul32.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul32.chiffre5.Text = chiffre4b
                        calcul32.chiffre6.Text = chiffre1h
                    Else
                        calcul32.chiffre5.Text = chiffre1h
                        calcul32.chiffre6.Text = chiffre4b
                    End If
                    calcul32.signe3.Text = ":"
                End If
            End If

            ' Rows without a neighbour show "/" in both operands and in the result box, and that
            ' box is disabled.
            If trd1 = 0 Then
                calcul32.chiffre3.Text = "/"
                calcul32.chiffre4.Text = "/"
                calcul32.resultat2.Text = "/"
                calcul32.resultat2.Enabled = False


            End If

            If trh1 = 0 Then
                calcul32.chiffre5.Text = "/"
                calcul32.chiffre6.Text = "/"
                calcul32.resultat3.Text = "/"
                calcul32.resultat3.Enabled = False

            End If

            ' When only the anchor sum exists, the total box also shows "/" and is disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul32.total.Text = "/"
                calcul32.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of every filled row gets nombrechiffre
            ' followed by " x"; rows 2 and 3 get it only when their neighbour was found.
            If chiffremultiple = 1 Then
                calcul32.m1.Text = nombrechiffre & " x"
                calcul32.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul32.m3.Text = nombrechiffre & " x"

                    calcul32.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul32.m5.Text = nombrechiffre & " x"

                    calcul32.m6.Text = nombrechiffre & " x"

                End If
            End If
        End If

        ' Second branch, reached only if no anchor was found to the left. It looks for an anchor
        ' about 30 px to the right of the piece and reads the anchor's g side.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.name = triangle Then

                            If ctrl.enabled = False And triangle56_4.top < socle1.top - triangle1_1.height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same 10 px tolerance now applies around ctrl.left - 30. With
                                ' anchor left 100 and piece left 65, 65 - 70 = -5 is in range, so
                                ' the piece snaps to left 70.
                                If triangle56_4.top - ctrl.top <= 10 And triangle56_4.top - ctrl.top >= -10 And triangle56_4.left - (ctrl.left - 30) <= 10 And triangle56_4.left - (ctrl.left - 30) >= -10 Then
                                    ' Any code from 1 to 4 is accepted on the anchor's g side.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg


                                        triangle56_4.top = ctrl.top
                                        triangle56_4.left = ctrl.left - 30
                                        triangle56_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle56_4.top = triangle56_1.top
                                        triangle56_4.left = triangle56_1.left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Extra neighbour exactly 30 px to the left, read on its d side with codes 3 or 4
            ' only, giving chiffre3d and trd2.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle56_4.left - 30 = ctrl2.left And triangle56_4.top = ctrl2.top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle56_4.top = triangle56_1.top
                                            triangle56_4.left = triangle56_1.left
                                            triangle56_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' Extra neighbour exactly 53 px above, read on its b side. It shares chiffre4b with
            ' the first branch, but only one branch sets and reads it in a given call.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle56_4.top - 53 = ctrl3.top And triangle56_4.left = ctrl3.left Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb


                                            trh2 = 1
                                        Else
                                            triangle56_4.top = triangle56_1.top
                                            triangle56_4.left = triangle56_1.left
                                            triangle56_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The same occupancy check as in the first branch, applied at the position the piece
            ' was snapped to in this branch.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle56_4.top = ctrl4.top And triangle56_4.left = ctrl4.left And ctrl4.name <> "triangle56_4" Then
                                    triangle56_4.Enabled = True
                                    triangle56_4.top = triangle56_1.top
                                    triangle56_4.left = triangle56_1.left
                                    triangle56_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the anchor's g value chiffre2g with chiffre1d; the sign and ordering
            ' rules are the same as in the first branch.
            If trg2 = 1 Then
                Dim calcul32 As calculseul
                calcul32 = New calculseul()
                calcul32.Show()
                If operation = 1 Then
                    calcul32.chiffre1.Text = chiffre2g
                    calcul32.chiffre2.Text = chiffre1d
                    calcul32.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul32.chiffre1.Text = chiffre2g
                        calcul32.chiffre2.Text = chiffre1d
                    Else
                        calcul32.chiffre1.Text = chiffre1d
                        calcul32.chiffre2.Text = chiffre2g
                    End If
                    calcul32.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()

                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul32.chiffre1.Text = chiffre2g
                        calcul32.chiffre2.Text = chiffre1d
                    Else
                        calcul32.chiffre1.Text = chiffre1d
                        calcul32.chiffre2.Text = chiffre2g
                    End If
                    calcul32.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul32.chiffre1.Text = chiffre2g
                        calcul32.chiffre2.Text = chiffre1d
                    Else
                        calcul32.chiffre1.Text = chiffre1d
                        calcul32.chiffre2.Text = chiffre2g
                    End If
                    calcul32.signe1.Text = ":"
                End If

                ' Row 2 pairs the left neighbour's d value chiffre3d with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul32.chiffre3.Text = chiffre3d
                        calcul32.chiffre4.Text = chiffre1g
                        calcul32.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul32.chiffre3.Text = chiffre3d
                            calcul32.chiffre4.Text = chiffre1g
                        Else
                            calcul32.chiffre3.Text = chiffre1g
                            calcul32.chiffre4.Text = chiffre3d
                        End If
                        calcul32.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul32.chiffre3.Text = chiffre3d
                            calcul32.chiffre4.Text = chiffre1g
                        Else
                            calcul32.chiffre3.Text = chiffre1g
                            calcul32.chiffre4.Text = chiffre3d
                        End If
                        calcul32.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul32.chiffre3.Text = chiffre3d
                            calcul32.chiffre4.Text = chiffre1g
                        Else
                            calcul32.chiffre3.Text = chiffre1g
                            calcul32.chiffre4.Text = chiffre3d
                        End If
                        calcul32.signe2.Text = ":"
                    End If
                End If
                ' Row 3 pairs the upper neighbour's b value chiffre4b with chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul32.chiffre5.Text = chiffre4b
                        calcul32.chiffre6.Text = chiffre1h
                        calcul32.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul32.chiffre5.Text = chiffre4b
                            calcul32.chiffre6.Text = chiffre1h
                        Else
                            calcul32.chiffre5.Text = chiffre1h
                            calcul32.chiffre6.Text = chiffre4b
                        End If
                        calcul32.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul32.chiffre5.Text = chiffre4b
                            calcul32.chiffre6.Text = chiffre1h
                        Else
                            calcul32.chiffre5.Text = chiffre1h
                            calcul32.chiffre6.Text = chiffre4b
                        End If
                        calcul32.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul32.chiffre5.Text = chiffre4b
                            calcul32.chiffre6.Text = chiffre1h
                        Else
                            calcul32.chiffre5.Text = chiffre1h
                            calcul32.chiffre6.Text = chiffre4b
                        End If
                        calcul32.signe3.Text = ":"
                    End If
                End If

                ' Missing neighbours again give "/" rows with disabled result boxes, and the total
                ' box is disabled too when both are missing.
                If trd2 = 0 Then
                    calcul32.chiffre3.Text = "/"
                    calcul32.chiffre4.Text = "/"
                    calcul32.resultat2.Text = "/"
                    calcul32.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calcul32.chiffre5.Text = "/"
                    calcul32.chiffre6.Text = "/"
                    calcul32.resultat3.Text = "/"
                    calcul32.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul32.total.Text = "/"
                    calcul32.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as in the first branch, keyed on trd2
                ' and trh2.
                If chiffremultiple = 1 Then
                    calcul32.m1.Text = nombrechiffre & " x"
                    calcul32.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul32.m3.Text = nombrechiffre & " x"

                        calcul32.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul32.m5.Text = nombrechiffre & " x"

                        calcul32.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If
        End If


        ' Third branch, reached only when neither side anchor matched. It looks for an anchor
        ' about 53 px above the piece and reads the anchor's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.name = triangle Then

                            If ctrl.enabled = False And triangle56_4.top < socle1.top - triangle1_1.height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The vertical offset 53 is subtracted before the ±10 test. With
                                ' anchor top 200 and piece top 260, 260 - 200 - 53 = 7; with the
                                ' lefts within 10, the piece snaps to top 253 and the anchor's
                                ' left.
                                If triangle56_4.top - ctrl.top - 53 <= 10 And triangle56_4.top - ctrl.top - 53 >= -10 And triangle56_4.left - ctrl.left <= 10 And triangle56_4.left - ctrl.left >= -10 Then
                                    ' On the anchor's b side only codes 2 or 4 fit.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle56_4.top = ctrl.top + 53
                                        triangle56_4.left = ctrl.left

                                        triangle56_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle56_4.top = triangle56_1.top
                                        triangle56_4.left = triangle56_1.left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Extra neighbour exactly 30 px to the left, read on its d side with codes 3 or 4,
            ' giving chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle56_4.left - 30 = ctrl2.left And triangle56_4.top = ctrl2.top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle56_4.top = triangle56_1.top
                                            triangle56_4.left = triangle56_1.left
                                            triangle56_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' Extra neighbour exactly 30 px to the right, read on its g side with codes 1 to 4,
            ' giving chiffre4g. In this branch trh3 marks a side neighbour, not an upper one.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle56_4.left + 30 = ctrl3.left And triangle56_4.top = ctrl3.top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle56_4.top = triangle56_1.top
                                            triangle56_4.left = triangle56_1.left
                                            triangle56_4.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Occupancy check for the position taken under the anchor.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle56_4.top = ctrl4.top And triangle56_4.left = ctrl4.left And ctrl4.name <> "triangle56_4" Then
                                    triangle56_4.Enabled = True
                                    triangle56_4.top = triangle56_1.top
                                    triangle56_4.left = triangle56_1.left
                                    triangle56_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the anchor's b value chiffre2b with chiffre1h.
            If trg3 = 1 Then
                Dim calcul32 As calculseul
                calcul32 = New calculseul()
                calcul32.Show()


                If operation = 1 Then
                    calcul32.chiffre1.Text = chiffre2b
                    calcul32.chiffre2.Text = chiffre1h
                    calcul32.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul32.chiffre1.Text = chiffre2b
                        calcul32.chiffre2.Text = chiffre1h
                    Else
                        calcul32.chiffre1.Text = chiffre1h
                        calcul32.chiffre2.Text = chiffre2b
                    End If
                    calcul32.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()

                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul32.chiffre1.Text = chiffre2b
                        calcul32.chiffre2.Text = chiffre1h
                    Else
                        calcul32.chiffre1.Text = chiffre1h
                        calcul32.chiffre2.Text = chiffre2b
                    End If
                    calcul32.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul32.chiffre1.Text = chiffre2b
                        calcul32.chiffre2.Text = chiffre1h
                    Else
                        calcul32.chiffre1.Text = chiffre1h
                        calcul32.chiffre2.Text = chiffre2b
                    End If
                    calcul32.signe1.Text = ":"
                End If

                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul32.chiffre3.Text = chiffre3d
                        calcul32.chiffre4.Text = chiffre1g
                        calcul32.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul32.chiffre3.Text = chiffre3d
                            calcul32.chiffre4.Text = chiffre1g

                        Else
                            calcul32.chiffre3.Text = chiffre1g
                            calcul32.chiffre4.Text = chiffre3d
                        End If
                        calcul32.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul32.chiffre3.Text = chiffre3d
                            calcul32.chiffre4.Text = chiffre1g
                        Else
                            calcul32.chiffre3.Text = chiffre1g
                            calcul32.chiffre4.Text = chiffre3d
                        End If
                        calcul32.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul32.chiffre3.Text = chiffre3d
                            calcul32.chiffre4.Text = chiffre1g

                        Else
                            calcul32.chiffre3.Text = chiffre1g
                            calcul32.chiffre4.Text = chiffre3d
                        End If
                        calcul32.signe2.Text = ":"
                    End If
                End If

                ' Row 3 here holds the right neighbour: chiffre4g paired with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul32.chiffre5.Text = chiffre4g
                        calcul32.chiffre6.Text = chiffre1d
                        calcul32.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul32.chiffre5.Text = chiffre4g
                            calcul32.chiffre6.Text = chiffre1d

                        Else
                            calcul32.chiffre5.Text = chiffre1d
                            calcul32.chiffre6.Text = chiffre4g
                        End If
                        calcul32.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul32.chiffre5.Text = chiffre4g
                            calcul32.chiffre6.Text = chiffre1d
                        Else
                            calcul32.chiffre5.Text = chiffre1d
                            calcul32.chiffre6.Text = chiffre4g
                        End If
                        calcul32.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul32.chiffre5.Text = chiffre4g
                            calcul32.chiffre6.Text = chiffre1d

                        Else
                            calcul32.chiffre5.Text = chiffre1d
                            calcul32.chiffre6.Text = chiffre4g
                        End If
                        calcul32.signe3.Text = ":"
                    End If
                End If

                ' Rows for missing neighbours show "/" with disabled result boxes, as in the other
                ' branches.
                If trd3 = 0 Then
                    calcul32.chiffre3.Text = "/"
                    calcul32.chiffre4.Text = "/"
                    calcul32.resultat2.Text = "/"
                    calcul32.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    calcul32.chiffre5.Text = "/"
                    calcul32.chiffre6.Text = "/"
                    calcul32.resultat3.Text = "/"
                    calcul32.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul32.total.Text = "/"
                    calcul32.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul32.m1.Text = nombrechiffre & " x"
                    calcul32.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul32.m3.Text = nombrechiffre & " x"

                        calcul32.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul32.m5.Text = nombrechiffre & " x"

                        calcul32.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If
        End If


        ' No branch found an anchor, so the piece returns to triangle56_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle56_4.top = triangle56_1.top
            triangle56_4.left = triangle56_1.left
        End If
        ' compteurtriangle goes up by one and is shown in compteur only when an anchor matched and
        ' no rejection ended the handler earlier.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
