' Handles the mouse release on the draggable piece triangle23_3. A right-button release swaps it
' for triangle23_4. A left-button release tries to snap it beside an already placed piece, trying
' in turn to the right of that piece, to its left, then above it. After a snap it looks for
' further exact neighbours, rejects a spot that another placed piece already holds, and opens a
' calculseul form with one arithmetic row per touching pair of sides. The values passed between
' steps (tr flags, chiffre values, couleur, couleur1, chiffre) are not declared here, so they are
' shared with the rest of the form, and any drop that fails sends the piece back to triangle23_2's
' position.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' e.button carries the released mouse button, where 1 is the left button and 2 the right.
    ''' Every rejected placement ends with Exit Sub, so the pieces found so far are never
    ''' half-reported in a calculseul form.
    ''' </summary>
    Private Sub triangle23_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle23_3.MouseUpEvent

        ' A right-button release never tries to place the piece. It hides this piece and shows
        ' triangle23_4, brought to the front so it is drawn above any overlapping control, then
        ' leaves before the placement flags are reset.
        If e.button = 2 Then

            triangle23_3.Visible = False
            triangle23_4.Visible = True
            triangle23_4.BringToFront()
            Exit Sub

        End If

        ' Releasing the left button clears _mouseDown, the pressed state for this piece. Any other
        ' button falls through and still runs the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not declared in this handler, so they keep their values from earlier
        ' drops until cleared here. trg, trd and trh mark the first, second and third touching
        ' pair, and the digit 1, 2 or 3 names the placement case (right of, left of, or above the
        ' anchor).
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The numbers on this piece's own sides, with g for the left side, d for the right side
        ' and b for the bottom. Each arithmetic row pairs one of them with the number on the
        ' touching side of a neighbour.
        chiffre1g = 3
        chiffre1d = 7
        chiffre1b = 8

        ' First case: look for an anchor among controls named triangle{1..61}_{2,4,6}. The inner
        ' For Each compares names because the controls are reached through Panel1.Controls by name
        ' rather than held in an array.
        For a = 1 To 61

            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls


                    If ctrl.Name = triangle Then

                        ' Only disabled pieces whose Top lies more than one triangle1_1 height
                        ' above socle1's Top can serve as anchors. The neighbour scans further
                        ' down do not apply this height filter.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight characters of "triangle". For
                            ' "triangle5_2" this gives "5_2", so couleur1 becomes "coul5_2d",
                            ' naming the right side of that anchor.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The handler sets couleur1 just before each call and reads couleur
                            ' right after, so here the two act as couleur_triangle's input and
                            ' output. The call runs for every disabled candidate, even one far
                            ' from the drop point.
                            Call couleur_triangle()

                            ' Accepts a drop within 10 pixels both ways of the spot 30 pixels
                            ' right of the anchor. Example: anchor at Top 200, Left 120, and the
                            ' piece dropped at Top 207, Left 148. Then 207-200 = 7 and 148-150 =
                            ' -2, both inside -10..10, so it matches.
                            If (triangle23_3.Top - ctrl.Top <= 10 And triangle23_3.Top - ctrl.Top >= -10) And (((triangle23_3.Left - (ctrl.Left + 30)) <= 10) And ((triangle23_3.Left - (ctrl.Left + 30)) >= -10)) Then


                                ' Colour code 1 or 4 on the anchor's right side allows a joint
                                ' here. Any other code rejects the whole drop, even if a later
                                ' candidate would have fitted.
                                If couleur = 1 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre plays the same part for chiffrage that couleur1
                                    ' plays for couleur_triangle: it is set just before the call,
                                    ' and chiffred is read right after as the number on the
                                    ' anchor's right side.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offsets (+30 left, same top) is what
                                    ' lets the neighbour scans below use strict equality instead
                                    ' of a tolerance.
                                    triangle23_3.Top = ctrl.Top
                                    triangle23_3.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The scans test Enabled
                                    ' = False to find placed pieces, which is why the overlap
                                    ' check later has to exclude this piece by name.
                                    triangle23_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong-coloured joint sends the piece back to
                                    ' triangle23_2's position and ends the handler before any
                                    ' counter or form update.
                                    triangle23_3.Top = triangle23_2.Top
                                    triangle23_3.Left = triangle23_2.Left
                                    Exit Sub
                                End If

                            End If

                        End If

                    End If

                Next
            Next

        Next

        ' With an anchor on the left, look for a placed piece exactly one step to the right (Left
        ' + 30, same Top) whose left side (g) would touch this piece's right side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Strict equality works only because the piece was just snapped. A
                                ' neighbour placed off the 30-pixel step is treated as absent and
                                ' is not rejected.
                                If triangle23_3.Left + 30 = ctrl2.Left And triangle23_3.Top = ctrl2.Top Then

                                    ' Codes 2 or 4 on the neighbour's left side are accepted, and
                                    ' its number is kept in chiffre3g for the second row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On a colour clash the piece is both moved back and
                                        ' re-enabled, undoing the Enabled = False set during the
                                        ' snap so it can be dragged again.
                                        triangle23_3.Top = triangle23_2.Top
                                        triangle23_3.Left = triangle23_2.Left
                                        triangle23_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next
            Next

        End If

        ' Then look for a placed piece straight below: same Left, Top exactly 53 pixels lower. Its
        ' top side (h) must be colour 3 or 4, and its number goes to chiffre4h for the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                If triangle23_3.Top + 53 = ctrl3.Top And triangle23_3.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        triangle23_3.Top = triangle23_2.Top
                                        triangle23_3.Left = triangle23_2.Left
                                        triangle23_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If


                            End If

                        End If

                    Next

                Next
            Next
        End If

        ' Overlap check over the odd-suffixed names triangle{1..61}_{1,3,5}. A disabled piece
        ' sitting at exactly the snapped Top and Left means the spot is taken, so this piece goes
        ' back and is re-enabled.
        For h = 1 To 61

            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The name test is needed because triangle23_3 itself has an odd
                            ' suffix and is now disabled at this very position. Without it, every
                            ' successful snap would match itself and be undone.
                            If triangle23_3.Top = ctrl4.Top And triangle23_3.Left = ctrl4.Left And ctrl4.Name <> "triangle23_3" Then
                                triangle23_3.Enabled = True
                                triangle23_3.Top = triangle23_2.Top
                                triangle23_3.Left = triangle23_2.Left
                                triangle23_3.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If

                Next
            Next
        Next

        ' Builds the exercise form for case one. Row 1 is always filled and pairs the anchor's
        ' right side with this piece's left side.
        If trg1 = 1 Then

            ' A new calculseul is created and shown on every successful drop, and the handler
            ' keeps no reference to it after it returns.
            Dim calcultg As New calculseul
            calcultg.Show()

            ' operation picks the arithmetic: 1 add, 2 subtract, 3 multiply, 4 divide. Any other
            ' value leaves the sign and number boxes of every row as the form created them.
            If operation = 1 Then


                calcultg.chiffre1.Text = chiffre2d
                calcultg.chiffre2.Text = chiffre1g
                calcultg.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the larger number goes first, so the result is never negative.
                ' Example: chiffre2d = 5 and chiffre1g = 3 gives "5 - 3". On a tie the Else branch
                ' runs, which shows the same pair.
                If chiffre2d > chiffre1g Then

                    calcultg.chiffre1.Text = chiffre2d
                    calcultg.chiffre2.Text = chiffre1g

                Else

                    calcultg.chiffre1.Text = chiffre1g
                    calcultg.chiffre2.Text = chiffre2d

                End If


                calcultg.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Randomize reseeds Rnd from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2*Rnd()+1 lies in [1, 3) and Int yields 1 or
                ' 2. Each is about equally likely and picks which factor is shown first, since
                ' order does not change a product.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calcultg.chiffre1.Text = chiffre2d
                    calcultg.chiffre2.Text = chiffre1g
                Else
                    calcultg.chiffre1.Text = chiffre1g
                    calcultg.chiffre2.Text = chiffre2d
                End If


                calcultg.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division also puts the larger number first, as subtraction does. Nothing here
                ' checks that the first number divides evenly by the second.
                If chiffre2d > chiffre1g Then

                    calcultg.chiffre1.Text = chiffre2d
                    calcultg.chiffre2.Text = chiffre1g

                Else

                    calcultg.chiffre1.Text = chiffre1g
                    calcultg.chiffre2.Text = chiffre2d

                End If


                calcultg.signe1.Text = ":"

            End If

            ' Row 2 is filled only when the right-hand neighbour was found. It pairs that
            ' neighbour's left side (chiffre3g) with this piece's right side (chiffre1d), using
            ' the same operator rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then


                    calcultg.chiffre3.Text = chiffre3g
                    calcultg.chiffre4.Text = chiffre1d
                    calcultg.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        calcultg.chiffre3.Text = chiffre3g
                        calcultg.chiffre4.Text = chiffre1d

                    Else

                        calcultg.chiffre3.Text = chiffre1d
                        calcultg.chiffre4.Text = chiffre3g

                    End If


                    calcultg.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcultg.chiffre3.Text = chiffre3g
                        calcultg.chiffre4.Text = chiffre1d
                    Else
                        calcultg.chiffre3.Text = chiffre1d
                        calcultg.chiffre4.Text = chiffre3g
                    End If


                    calcultg.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        calcultg.chiffre3.Text = chiffre3g
                        calcultg.chiffre4.Text = chiffre1d

                    Else

                        calcultg.chiffre3.Text = chiffre1d
                        calcultg.chiffre4.Text = chiffre3g

                    End If


                    calcultg.signe2.Text = ":"

                End If

            End If

            ' Row 3 uses the piece below: its top side (chiffre4h) against this piece's bottom
            ' side (chiffre1b).
            If trh1 = 1 Then

                If operation = 1 Then


                    calcultg.chiffre5.Text = chiffre4h
                    calcultg.chiffre6.Text = chiffre1b
                    calcultg.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then

                        calcultg.chiffre5.Text = chiffre4h
                        calcultg.chiffre6.Text = chiffre1b

                    Else

                        calcultg.chiffre5.Text = chiffre1b
                        calcultg.chiffre6.Text = chiffre4h

                    End If


                    calcultg.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcultg.chiffre5.Text = chiffre4h
                        calcultg.chiffre6.Text = chiffre1b
                    Else
                        calcultg.chiffre5.Text = chiffre1b
                        calcultg.chiffre6.Text = chiffre4h
                    End If


                    calcultg.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then

                        calcultg.chiffre5.Text = chiffre4h
                        calcultg.chiffre6.Text = chiffre1b

                    Else

                        calcultg.chiffre5.Text = chiffre1b
                        calcultg.chiffre6.Text = chiffre4h

                    End If


                    calcultg.signe3.Text = ":"

                End If

            End If

            ' Rows with no neighbour show "/" in both numbers and the result, and the result box
            ' is disabled so nothing can be typed there.
            If trd1 = 0 Then

                calcultg.chiffre3.Text = "/"
                calcultg.chiffre4.Text = "/"
                calcultg.resultat2.Text = "/"
                calcultg.resultat2.Enabled = False
            End If

            If trh1 = 0 Then

                calcultg.chiffre5.Text = "/"
                calcultg.chiffre6.Text = "/"
                calcultg.resultat3.Text = "/"
                calcultg.resultat3.Enabled = False

            End If

            ' With only row 1 present, the total box gets the same treatment, since there is
            ' nothing to add up.
            If trd1 = 0 And trh1 = 0 Then

                calcultg.total.Text = "/"
                calcultg.total.Enabled = False
            End If



            ' When chiffremultiple is 1, each number box of a filled row gets the label
            ' nombrechiffre & " x". Rows 2 and 3 get it only when their neighbour was found.
            If chiffremultiple = 1 Then

                calcultg.m1.Text = nombrechiffre & " x"
                calcultg.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcultg.m3.Text = nombrechiffre & " x"
                    calcultg.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcultg.m5.Text = nombrechiffre & " x"
                    calcultg.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ' Second case, tried only if the first case did not snap: the piece goes 30 pixels to the
        ' left of an anchor, and the anchor's left side (g) must be colour 2 or 4.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()

                                ' Example: anchor at Top 200, Left 120, with the target Left at
                                ' 90. A drop at Top 195, Left 97 gives -5 and 7, both within 10,
                                ' so the piece snaps to Top 200, Left 90.
                                If (triangle23_3.Top - ctrl.Top <= 10 And triangle23_3.Top - ctrl.Top >= -10) And (triangle23_3.Left - (ctrl.Left - 30) <= 10 And triangle23_3.Left - (ctrl.Left - 30) >= -10) Then


                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle23_3.Top = ctrl.Top
                                        triangle23_3.Left = ctrl.Left - 30
                                        triangle23_3.Enabled = False
                                        trg2 = 1
                                        ' gauche records that the last snap came from this
                                        ' left-hand case. This handler never reads it.
                                        gauche = 1
                                    Else
                                        triangle23_3.Top = triangle23_2.Top
                                        triangle23_3.Left = triangle23_2.Left
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next
                Next

            Next

            ' Now the extra neighbour is looked for one step further left (Left - 30). Its right
            ' side (d) touches this piece's left side and must be colour 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    ' As in case one, the exact comparison relies on the snap to
                                    ' Left - 30 just above.
                                    If triangle23_3.Left - 30 = ctrl2.Left And triangle23_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle23_3.Top = triangle23_2.Top
                                            triangle23_3.Left = triangle23_2.Left
                                            triangle23_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If


                                End If

                            End If

                        Next

                    Next
                Next

            End If

            ' The piece below is checked exactly as in case one, but the result goes to trh2 so
            ' that only this case's form reads it.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()

                                    If triangle23_3.Top + 53 = ctrl3.Top And triangle23_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle23_3.Top = triangle23_2.Top
                                            triangle23_3.Left = triangle23_2.Left
                                            triangle23_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next
                Next
            End If

            ' Same overlap rule as in case one. The name test again keeps the freshly disabled
            ' triangle23_3 from matching itself.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle23_3.Top = ctrl4.Top And triangle23_3.Left = ctrl4.Left And ctrl4.Name <> "triangle23_3" Then
                                    triangle23_3.Enabled = True
                                    triangle23_3.Top = triangle23_2.Top
                                    triangle23_3.Left = triangle23_2.Left
                                    triangle23_3.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next
            Next

            ' Case-two form. Row 1 pairs the anchor's left side (chiffre2g) with this piece's
            ' right side (chiffre1d), the mirror of case one.
            If trg2 = 1 Then

                Dim calcultg As New calculseul
                calcultg.Show()

                If operation = 1 Then

                    calcultg.chiffre1.Text = chiffre2g
                    calcultg.chiffre2.Text = chiffre1d
                    calcultg.signe1.Text = "+"


                ElseIf operation = 2 Then
                    ' Larger number first for subtraction. Example: chiffre2g = 2 and chiffre1d =
                    ' 7, so 2 > 7 fails and the Else branch shows "7 - 2".
                    If chiffre2g > chiffre1d Then

                        calcultg.chiffre1.Text = chiffre2g
                        calcultg.chiffre2.Text = chiffre1d

                    Else

                        calcultg.chiffre1.Text = chiffre1d
                        calcultg.chiffre2.Text = chiffre2g

                    End If

                    calcultg.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcultg.chiffre1.Text = chiffre2g
                        calcultg.chiffre2.Text = chiffre1d
                    Else
                        calcultg.chiffre1.Text = chiffre1d
                        calcultg.chiffre2.Text = chiffre2g
                    End If

                    calcultg.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        calcultg.chiffre1.Text = chiffre2g
                        calcultg.chiffre2.Text = chiffre1d


                    Else
                        calcultg.chiffre1.Text = chiffre1d
                        calcultg.chiffre2.Text = chiffre2g

                    End If

                    calcultg.signe1.Text = ":"

                End If

                ' Row 2 pairs the left-hand neighbour's right side (chiffre3d) with this piece's
                ' left side (chiffre1g).
                If trd2 = 1 Then
                    If operation = 1 Then

                        calcultg.chiffre3.Text = chiffre3d
                        calcultg.chiffre4.Text = chiffre1g
                        calcultg.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calcultg.chiffre3.Text = chiffre3d
                            calcultg.chiffre4.Text = chiffre1g
                        Else

                            calcultg.chiffre3.Text = chiffre1g
                            calcultg.chiffre4.Text = chiffre3d

                        End If

                        calcultg.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calcultg.chiffre3.Text = chiffre3d
                            calcultg.chiffre4.Text = chiffre1g
                        Else
                            calcultg.chiffre3.Text = chiffre1g
                            calcultg.chiffre4.Text = chiffre3d
                        End If

                        calcultg.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcultg.chiffre3.Text = chiffre3d
                            calcultg.chiffre4.Text = chiffre1g
                        Else
                            calcultg.chiffre3.Text = chiffre1g
                            calcultg.chiffre4.Text = chiffre3d

                        End If

                        calcultg.signe2.Text = ":"

                    End If

                End If

                ' Row 3 is identical to case one's, driven by trh2.
                If trh2 = 1 Then
                    If operation = 1 Then

                        calcultg.chiffre5.Text = chiffre4h
                        calcultg.chiffre6.Text = chiffre1b
                        calcultg.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calcultg.chiffre5.Text = chiffre4h
                            calcultg.chiffre6.Text = chiffre1b
                        Else

                            calcultg.chiffre5.Text = chiffre1b
                            calcultg.chiffre6.Text = chiffre4h

                        End If

                        calcultg.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calcultg.chiffre5.Text = chiffre4h
                            calcultg.chiffre6.Text = chiffre1b
                        Else
                            calcultg.chiffre5.Text = chiffre1b
                            calcultg.chiffre6.Text = chiffre4h
                        End If

                        calcultg.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcultg.chiffre5.Text = chiffre4h
                            calcultg.chiffre6.Text = chiffre1b
                        Else
                            calcultg.chiffre5.Text = chiffre1b
                            calcultg.chiffre6.Text = chiffre4h

                        End If

                        calcultg.signe3.Text = ":"

                    End If

                End If

                ' Missing rows and the total are blanked and disabled by the same rules as in case
                ' one, using the case-two flags.
                If trd2 = 0 Then

                    calcultg.chiffre3.Text = "/"
                    calcultg.chiffre4.Text = "/"
                    calcultg.resultat2.Text = "/"
                    calcultg.resultat2.Enabled = False
                End If

                If trh2 = 0 Then

                    calcultg.chiffre5.Text = "/"
                    calcultg.chiffre6.Text = "/"
                    calcultg.resultat3.Text = "/"
                    calcultg.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then

                    calcultg.total.Text = "/"
                    calcultg.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as in case one, driven by trd2 and
                ' trh2.
                If chiffremultiple = 1 Then

                    calcultg.m1.Text = nombrechiffre & " x"
                    calcultg.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcultg.m3.Text = nombrechiffre & " x"
                        calcultg.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcultg.m5.Text = nombrechiffre & " x"
                        calcultg.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Third case, tried only when neither side case snapped: the piece sits directly above an
        ' anchor. The anchor's top side (h) must be colour 3 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()

                                ' The test shifts the vertical gap by 53, so it matches when the
                                ' piece's Top is within 10 of the anchor's Top minus 53. Example:
                                ' anchor Top 300, piece Top 250 gives 250-300+53 = 3, which is
                                ' accepted.
                                If (triangle23_3.Top - ctrl.Top + 53 <= 10 And triangle23_3.Top - ctrl.Top + 53 >= -10) And (triangle23_3.Left - ctrl.Left <= 10 And triangle23_3.Left - ctrl.Left >= -10) Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snap puts the piece exactly 53 pixels above the
                                        ' anchor, in the same column.
                                        triangle23_3.Top = ctrl.Top - 53
                                        triangle23_3.Left = ctrl.Left
                                        triangle23_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle23_3.Top = triangle23_2.Top
                                        triangle23_3.Left = triangle23_2.Left
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next
                Next

            Next

            ' From the raised spot, look for a neighbour one step left whose right side (d) is
            ' colour 1 or 4, storing its number in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If triangle23_3.Left - 30 = ctrl2.Left And triangle23_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle23_3.Top = triangle23_2.Top
                                            triangle23_3.Left = triangle23_2.Left
                                            triangle23_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next
                Next

            End If

            ' Then look one step right for a neighbour whose left side (g) is colour 2 or 4. A
            ' match also sets trd3, so either side neighbour turns on row 2.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()

                                    If triangle23_3.Left + 30 = ctrl3.Left And triangle23_3.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle23_3.Top = triangle23_2.Top
                                            triangle23_3.Left = triangle23_2.Left
                                            triangle23_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next
                Next
            End If

            ' Same overlap rejection at the snapped position as in the other two cases.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle23_3.Top = ctrl4.Top And triangle23_3.Left = ctrl4.Left And ctrl4.Name <> "triangle23_3" Then
                                    triangle23_3.Enabled = True
                                    triangle23_3.Top = triangle23_2.Top
                                    triangle23_3.Left = triangle23_2.Left
                                    triangle23_3.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next
            Next

            ' Case-three form. Row 1 pairs the anchor's top side (chiffre2h) with this piece's
            ' bottom side (chiffre1b).
            If trg3 = 1 Then

                Dim calcultg As New calculseul
                calcultg.Show()

                If operation = 1 Then

                    calcultg.chiffre1.Text = chiffre2h
                    calcultg.chiffre2.Text = chiffre1b
                    calcultg.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then

                        calcultg.chiffre1.Text = chiffre2h
                        calcultg.chiffre2.Text = chiffre1b

                    Else

                        calcultg.chiffre1.Text = chiffre1b
                        calcultg.chiffre2.Text = chiffre2h

                    End If

                    calcultg.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcultg.chiffre1.Text = chiffre2h
                        calcultg.chiffre2.Text = chiffre1b
                    Else
                        calcultg.chiffre1.Text = chiffre1b
                        calcultg.chiffre2.Text = chiffre2h
                    End If

                    calcultg.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then

                        calcultg.chiffre1.Text = chiffre2h
                        calcultg.chiffre2.Text = chiffre1b


                    Else
                        calcultg.chiffre1.Text = chiffre1b
                        calcultg.chiffre2.Text = chiffre2h

                    End If

                    calcultg.signe1.Text = ":"

                End If

                ' Row 2 shows chiffre3d against chiffre1g whenever trd3 is set, with the same
                ' operator rules.
                If trd3 = 1 Then
                    If operation = 1 Then

                        calcultg.chiffre3.Text = chiffre3d
                        calcultg.chiffre4.Text = chiffre1g
                        calcultg.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calcultg.chiffre3.Text = chiffre3d
                            calcultg.chiffre4.Text = chiffre1g
                        Else

                            calcultg.chiffre3.Text = chiffre1g
                            calcultg.chiffre4.Text = chiffre3d

                        End If

                        calcultg.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calcultg.chiffre3.Text = chiffre3d
                            calcultg.chiffre4.Text = chiffre1g
                        Else
                            calcultg.chiffre3.Text = chiffre1g
                            calcultg.chiffre4.Text = chiffre3d
                        End If

                        calcultg.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcultg.chiffre3.Text = chiffre3d
                            calcultg.chiffre4.Text = chiffre1g
                        Else
                            calcultg.chiffre3.Text = chiffre1g
                            calcultg.chiffre4.Text = chiffre3d

                        End If

                        calcultg.signe2.Text = ":"

                    End If

                End If

                ' Row 3 is filled when trh3 is 1, with the same layout as the other cases.
                If trh3 = 1 Then
                    If operation = 1 Then

                        calcultg.chiffre5.Text = chiffre4h
                        calcultg.chiffre6.Text = chiffre1b
                        calcultg.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calcultg.chiffre5.Text = chiffre4h
                            calcultg.chiffre6.Text = chiffre1b
                        Else

                            calcultg.chiffre5.Text = chiffre1b
                            calcultg.chiffre6.Text = chiffre4h

                        End If

                        calcultg.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calcultg.chiffre5.Text = chiffre4h
                            calcultg.chiffre6.Text = chiffre1b
                        Else
                            calcultg.chiffre5.Text = chiffre1b
                            calcultg.chiffre6.Text = chiffre4h
                        End If

                        calcultg.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcultg.chiffre5.Text = chiffre4h
                            calcultg.chiffre6.Text = chiffre1b
                        Else
                            calcultg.chiffre5.Text = chiffre1b
                            calcultg.chiffre6.Text = chiffre4h

                        End If

                        calcultg.signe3.Text = ":"

                    End If

                End If

                ' Blanking of rows without a neighbour, the total and the multiplier labels follow
                ' the same rules as in the first two cases, using the case-three flags.
                If trd3 = 0 Then

                    calcultg.chiffre3.Text = "/"
                    calcultg.chiffre4.Text = "/"
                    calcultg.resultat2.Text = "/"
                    calcultg.resultat2.Enabled = False
                End If

                If trh3 = 0 Then

                    calcultg.chiffre5.Text = "/"
                    calcultg.chiffre6.Text = "/"
                    calcultg.resultat3.Text = "/"
                    calcultg.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then

                    calcultg.total.Text = "/"
                    calcultg.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    calcultg.m1.Text = nombrechiffre & " x"
                    calcultg.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcultg.m3.Text = nombrechiffre & " x"
                        calcultg.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcultg.m5.Text = nombrechiffre & " x"
                        calcultg.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If


        ' Each successful snap adds one to compteurtriangle and shows it in compteur. Drops
        ' rejected earlier exit before reaching this line, so they are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No case found an anchor in range, so the piece returns to triangle23_2's position. It
        ' was never disabled, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle23_3.Top = triangle23_2.Top
            triangle23_3.Left = triangle23_2.Left
        End If

    End Sub


End Class
