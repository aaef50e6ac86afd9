' Handles the mouse-up that ends a drag of one triangle piece on Panel1. A right release swaps the
' piece for its twin triangle25_2 and stops there. A left release tries to snap the piece beside,
' or above, an already placed triangle: first to the right of one, then to the left, then above.
' It checks edge colours through couleur_triangle and reads edge numbers through chiffrage. When
' the piece snaps, it opens a calculseul window with up to three arithmetic rows pairing this
' piece's edge numbers with its neighbours', and it counts the placement. A refused or failed drop
' sends the piece back to triangle25_2's position.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle25_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle25_1.MouseUpEvent
        ' The handler leaves here, so after a right-click swap the placement tests below do not run.
        If e.button = vbRightButton Then

            ' Only one of the pair is visible at a time. BringToFront puts triangle25_2 at the top
            ' of its parent's z-order, so it is drawn over any piece it overlaps.
            triangle25_1.Visible = False
            triangle25_2.Visible = True
            triangle25_2.BringToFront()
            Exit Sub

        End If


        ' Only a left release clears _mouseDown. Any other button that is not the right button
        ' leaves the flag alone but still runs all the placement tests below.
        If e.button = vbLeftButton Then _mouseDown = False


        ' trg1, trg2 and trg3 record a first attachment to the right of, to the left of, or above
        ' a placed piece. The trd and trh flags record the extra neighbours found after that snap.
        ' All are cleared on every release so nothing carries over from an earlier drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are this piece's own edge numbers. Each exercise row pairs one of them with the
        ' number on the matching edge of a neighbour.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1b = 9


        ' Scans the names triangle1_2 to triangle61_6, using only the even suffixes 2, 4 and 6:
        ' 183 names in all. Each name is found by walking every control in Panel1.
        For a = 1 To 61 Step 1

            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b


                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A neighbour counts only if it is disabled and its Top is above
                        ' socle1.Top by more than one triangle1_1 height. The follow-up neighbour
                        ' scans further down test Enabled only.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle". For
                            ' example, "triangle7_4" gives "7_4", so couleur1 becomes "coul7_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The code relies on couleur holding the colour for couleur1 once this
                            ' call returns. Each test below reads couleur straight after the call.
                            couleur_triangle()


                            ' Accepts a drop within 10 pixels either way of the spot 30 pixels
                            ' right of the neighbour. With the neighbour at Left 200 and Top 100,
                            ' a drop at 236, 95 passes: 236 - 230 = 6 and 95 - 100 = -5.
                            If triangle25_1.Top - ctrl.Top <= 10 And triangle25_1.Top - ctrl.Top >= -10 And triangle25_1.Left - (ctrl.Left + 30) <= 10 And triangle25_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' To join on this side, the neighbour's d edge must have colour 2
                                ' or 4.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snaps the piece exactly to the target, so the exact equality
                                    ' tests in the follow-up scans can match. Setting Enabled to
                                    ' False gives it the same placed mark these scans look for.
                                    triangle25_1.Top = ctrl.Top
                                    triangle25_1.Left = ctrl.Left + 30
                                    triangle25_1.Enabled = False
                                    ' The scan does not stop at the first match. A later neighbour
                                    ' that also matches overwrites chiffre2d and the snapped
                                    ' position.
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the piece back to triangle25_2's
                                    ' position. The handler then ends with no exercise window and
                                    ' no count.
                                    triangle25_1.Top = triangle25_2.Top
                                    triangle25_1.Left = triangle25_2.Left

                                    Exit Sub

                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' After a snap, this looks for a second placed piece sitting directly to the right of this
        ' one.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality is enough because the piece was snapped. A piece
                                ' snapped to Left 230, Top 100 matches a neighbour at Left 260,
                                ' Top 100.
                                If triangle25_1.Left + 30 = ctrl2.Left And triangle25_1.Top = ctrl2.Top Then
                                    ' On this side, the neighbour's g edge must have colour 3 or
                                    ' 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired with chiffre1d in the second
                                        ' exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else

                                        ' Undoes the placed mark set at the snap as well as the
                                        ' position, so the piece is left as it was before the
                                        ' drop.
                                        triangle25_1.Top = triangle25_2.Top
                                        triangle25_1.Left = triangle25_2.Left
                                        triangle25_1.Enabled = True

                                        Exit Sub


                                    End If
                                End If

                            End If

                        End If

                    Next
                Next

            Next
        End If

        ' Looks for a placed piece directly below, at the same Left and 53 pixels lower.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' With the piece at Top 100, only a neighbour at Top 153 with the
                                ' same Left matches.
                                If triangle25_1.Top + 53 = ctrl3.Top And triangle25_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is paired with chiffre1b in the third exercise
                                        ' row.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else

                                        triangle25_1.Top = triangle25_2.Top
                                        triangle25_1.Left = triangle25_2.Left
                                        triangle25_1.Enabled = True

                                        Exit Sub


                                    End If
                                End If

                            End If

                        End If

                    Next
                Next

            Next
        End If

        ' Checks the odd suffixes 1, 3 and 5, which the neighbour scans never look at. The drop is
        ' refused if the piece now sits exactly on a placed one of these.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle25_1 itself has suffix _1
                            ' and is disabled after a snap. Without it, the piece would always
                            ' collide with itself.
                            If triangle25_1.Top = ctrl4.Top And triangle25_1.Left = ctrl4.Left And ctrl4.Name <> "triangle25_1" Then
                                ' The piece is returned to triangle25_2's position and re-enabled
                                ' before the handler stops.
                                triangle25_1.Enabled = True
                                triangle25_1.Top = triangle25_2.Top
                                triangle25_1.Left = triangle25_2.Left
                                triangle25_1.Enabled = True

                                Exit Sub

                            End If
                        End If

                    End If

                Next
            Next
        Next

        ' The exercise window is built only when the right-hand attachment succeeded. Row one
        ' always exists, and rows two and three depend on trd1 and trh1.
        If trg1 = 1 Then


            ' A new calculseul window is created and shown on every successful snap. This handler
            ' does not close earlier ones.
            Dim calculseul As New calculseul
            calculseul.Show()
            ' For operation 1, addition keeps the neighbour's number first.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
                ' The jump skips the remaining operation tests. If operation is outside 1 to 4, no
                ' test matches and the row keeps whatever calculseul was created with.
                GoTo 20
            End If
            If operation = 2 Then
                ' Subtraction puts the larger value first. With chiffre2d = 3, the test 3 > 9
                ' fails, so the row reads 9 - 3.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
                GoTo 20
            End If

            If operation = 3 Then
                ' Int(2 * Rnd() + 1) yields 1 or 2 because Rnd returns a value below 1. For
                ' example, 0.73 gives 2.46, which becomes 2, so the piece's own number goes first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
                GoTo 20
            End If

            ' Division also puts the larger value first, as subtraction does, using ":" as the
            ' sign.
            If operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
                GoTo 20
            End If

20:
            ' The second row exists only if a right-hand neighbour matched. It pairs chiffre3g
            ' with chiffre1d under the same per-operation ordering rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                    GoTo 21
                End If
                If operation = 2 Then
                    ' Larger value first. If both are equal, the test fails and chiffre1d comes
                    ' first.
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                    GoTo 21
                End If

                If operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                    GoTo 21
                End If

                If operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                    GoTo 21
                End If

21:
            End If

            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4h
                    calculseul.chiffre6.Text = chiffre1b
                    calculseul.signe3.Text = "+"
                    GoTo 22
                End If
                If operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "-"
                    GoTo 22
                End If

                If operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "x"
                    GoTo 22
                End If

                If operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = ":"
                    GoTo 22
                End If

            End If
22:
            ' Rows with no neighbour are shown as "/" and their result box is disabled, so only
            ' real pairs can be answered.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing. With only one extra
            ' row, it stays usable.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row's two operand labels get the
            ' nombrechiffre prefix. Missing rows get none.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If
        ' Tried only when the right-hand attachment failed. It uses the same steps, mirrored to
        ' the neighbour's left side.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' The target spot is 30 pixels left of the neighbour. With the
                                ' neighbour at Left 200, a drop between Left 160 and 180 passes
                                ' the horizontal test.
                                If triangle25_1.Top - ctrl.Top <= 10 And triangle25_1.Top - ctrl.Top >= -10 And triangle25_1.Left - (ctrl.Left - 30) <= 10 And triangle25_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' To join on this side, the neighbour's g edge must have
                                    ' colour 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle25_1.Top = ctrl.Top
                                        triangle25_1.Left = ctrl.Left - 30
                                        triangle25_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch and is not reset
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle25_1.Top = triangle25_2.Top
                                        triangle25_1.Left = triangle25_2.Left

                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' After snapping, this looks for a placed piece exactly 30 pixels to the left, whose d
            ' edge must have colour 2 or 4.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle25_1.Left - 30 = ctrl2.Left And triangle25_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is paired with chiffre1g in the second
                                            ' row.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else

                                            triangle25_1.Top = triangle25_2.Top
                                            triangle25_1.Left = triangle25_2.Left
                                            triangle25_1.Enabled = True

                                            Exit Sub


                                        End If
                                    End If

                                End If

                            End If

                        Next
                    Next

                Next
            End If

            ' The lower-neighbour test is the same as in the first branch, feeding chiffre4h and
            ' trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle25_1.Top + 53 = ctrl3.Top And triangle25_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else

                                            triangle25_1.Top = triangle25_2.Top
                                            triangle25_1.Left = triangle25_2.Left
                                            triangle25_1.Enabled = True

                                            Exit Sub


                                        End If
                                    End If

                                End If

                            End If

                        Next
                    Next

                Next
            End If

            ' The same overlap refusal as above, run again because this branch may have moved the
            ' piece.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle25_1.Top = ctrl4.Top And triangle25_1.Left = ctrl4.Left And ctrl4.Name <> "triangle25_1" Then
                                    triangle25_1.Enabled = True
                                    triangle25_1.Top = triangle25_2.Top
                                    triangle25_1.Left = triangle25_2.Left
                                    triangle25_1.Enabled = True

                                    Exit Sub

                                End If
                            End If

                        End If

                    Next
                Next
            Next
            ' Row one pairs the neighbour's chiffre2g with this piece's chiffre1d.
            If trg2 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                    GoTo 23
                End If
                If operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                    GoTo 23
                End If

                If operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                    GoTo 23
                End If

                If operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                    GoTo 23
                End If

23:
                ' Row two pairs chiffre3d from the left neighbour with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                        GoTo 24
                    End If
                    If operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                        GoTo 24
                    End If

                    If operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                        GoTo 24
                    End If

                    If operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                        GoTo 24
                    End If

24:
                End If

                ' Row three is built exactly as in the first branch, from chiffre4h and chiffre1b.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                        GoTo 222
                    End If
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                        GoTo 222
                    End If

                    If operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                        GoTo 222
                    End If

                    If operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                        GoTo 222
                    End If

                End If
222:
                ' Blanking rows and the total follows the same rule as the first branch, driven by
                ' trd2 and trh2.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                ' The nombrechiffre prefix is applied as in the first branch, for rows two and
                ' three only when they are active.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If

        End If

        ' Tried only when neither side attachment succeeded. The piece sits 53 pixels above a
        ' placed neighbour.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()


                                ' Accepts a drop within 10 pixels of ctrl.Top - 53 and within 10
                                ' pixels of ctrl.Left. With the neighbour at Top 300, a drop at
                                ' Top 250 gives 250 - 300 + 53 = 3.
                                If triangle25_1.Top - ctrl.Top + 53 <= 10 And triangle25_1.Top - ctrl.Top + 53 >= -10 And triangle25_1.Left - ctrl.Left <= 10 And triangle25_1.Left - ctrl.Left >= -10 Then
                                    ' The neighbour's h edge must have colour 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is paired with chiffre1b in row one of this
                                        ' branch's exercise.
                                        chiffre2h = chiffreh

                                        triangle25_1.Top = ctrl.Top - 53
                                        triangle25_1.Left = ctrl.Left
                                        triangle25_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle25_1.Top = triangle25_2.Top
                                        triangle25_1.Left = triangle25_2.Left

                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' Looks for a placed piece exactly 30 pixels to the left, using its d edge.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle25_1.Left - 30 = ctrl2.Left And triangle25_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            triangle25_1.Top = triangle25_2.Top
                                            triangle25_1.Left = triangle25_2.Left
                                            triangle25_1.Enabled = True

                                            Exit Sub


                                        End If
                                    End If

                                End If

                            End If

                        Next
                    Next

                Next
            End If


            ' Also looks 30 pixels to the right, using the g edge. A match on either side sets
            ' trd3.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle25_1.Left + 30 = ctrl3.Left And triangle25_1.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' This side fills chiffre3g, while row two of this
                                            ' branch is built from chiffre3d.
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else

                                            triangle25_1.Top = triangle25_2.Top
                                            triangle25_1.Left = triangle25_2.Left
                                            triangle25_1.Enabled = True

                                            Exit Sub


                                        End If
                                    End If

                                End If

                            End If

                        Next
                    Next

                Next
            End If


            ' The same overlap refusal, run after this branch's snap.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle25_1.Top = ctrl4.Top And triangle25_1.Left = ctrl4.Left And ctrl4.Name <> "triangle25_1" Then
                                    triangle25_1.Enabled = True
                                    triangle25_1.Top = triangle25_2.Top
                                    triangle25_1.Left = triangle25_2.Left
                                    triangle25_1.Enabled = True

                                    Exit Sub

                                End If
                            End If

                        End If

                    Next
                Next
            Next
            ' Row one pairs chiffre2h from the piece below with chiffre1b.
            If trg3 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2h
                    calculseul.chiffre2.Text = chiffre1b
                    calculseul.signe1.Text = "+"
                    GoTo 25
                End If
                If operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "-"
                    GoTo 25
                End If

                If operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "x"
                    GoTo 25
                End If

                If operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = ":"
                    GoTo 25
                End If

25:
                ' Row two pairs chiffre3d with chiffre1g under the usual ordering rules.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                        GoTo 26
                    End If
                    If operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                        GoTo 26
                    End If

                    If operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                        GoTo 26
                    End If

                    If operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                        GoTo 26
                    End If
26:
                End If

                ' Row three appears only when trh3 is 1, built from chiffre4h and chiffre1b.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                        GoTo 27
                    End If
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                        GoTo 27
                    End If

                    If operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                        GoTo 27
                    End If

                    If operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                        GoTo 27
                    End If

                End If
27:
                ' Blanks missing rows and, when both are missing, the total, driven by trd3 and
                ' trh3.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                ' The nombrechiffre prefix is applied for this branch's active rows.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If

        End If

        ' A drop counts only once, whichever of the three attachments succeeded. The running count
        ' is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle


        End If

        ' A left release that attached nowhere returns the piece to triangle25_2's position. Its
        ' Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle25_1.Top = triangle25_2.Top
            triangle25_1.Left = triangle25_2.Left


        End If

    End Sub
End Class
