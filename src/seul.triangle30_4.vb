' Handles dropping the puzzle piece triangle30_4 on Panel1, where a control counts as placed on
' the board when its Enabled is False. On release the code tries three snap positions in turn:
' just right of a placed piece, just left of one, and just below one. Each later attempt runs only
' if the earlier ones did not snap. After a snap it checks the piece's other neighbours by exact
' offsets. It also rejects the drop if another placed piece already sits there. Colour and number
' data come from couleur_triangle and chiffrage, which read the name set in couleur1 or chiffre
' first. A successful snap opens a calculseul exercise form built from up to three number pairs
' and adds one to compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the release of triangle30_4. A right click swaps it for triangle30_5. Every other
    ''' release then tries to snap the piece beside or below a piece already on the board. If it
    ''' snaps, an exercise form opens and the counter goes up. On a colour mismatch or an occupied
    ''' spot, the piece goes back to where triangle30_1 sits and nothing is counted.
    ''' </summary>
    Private Sub triangle30_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle30_4.MouseUpEvent
        ' Button value 2 is the right mouse button. The swap returns before the flags are reset
        ' and before any snapping or counting, so a right click never changes the board or
        ' compteurtriangle.
        If e.button = 2 Then
            triangle30_4.Visible = False
            triangle30_5.Visible = True
            ' BringToFront raises triangle30_5 in Panel1's z-order so it is drawn over any piece
            ' it overlaps.
            triangle30_5.BringToFront()
            Exit Sub

        End If

        ' Only a left release (value 1) clears _mouseDown. Any other button value still goes
        ' through all the placement logic below and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are not declared in this method, so they keep their values between releases
        ' and must be zeroed first. trg1, trg2 and trg3 record which snap attempt succeeded. The
        ' trd and trh flags record whether the second and third neighbour matched for that
        ' attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed numbers for this piece's g, d and h sides. Each becomes the second
        ' operand of one exercise row, paired with the number of the neighbour that touches that
        ' side.
        chiffre1g = 1
        chiffre1d = 9
        chiffre1h = 4

        ' First attempt: snap the piece to the right of a placed piece. The loops build every name
        ' triangleA_B, with A from 1 to 61 and B in 1, 3 and 5. Each name is compared against
        ' every control in Panel1. triangle30_4 has an even second index, so it never matches
        ' itself here.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & (a & "_") & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A drop counts only while the piece's Top is above socle1.Top minus one
                        ' piece height. Lower drops match nothing in any attempt and end up back
                        ' at triangle30_1's position.
                        If ctrl.Enabled = False And triangle30_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle". For
                            ' example, triangle12_3 gives "coul12_3d". couleur_triangle is called
                            ' right after, and couleur is read below for this neighbour's d side.
                            couleur1 = ("coul" & Mid(triangle, 9, 12)) & "d"
                            couleur_triangle()


                            ' Accepts a drop within 10 pixels either way of the spot 30 pixels
                            ' right of ctrl, at ctrl's Top. Example: ctrl at Left 100, Top 200 and
                            ' a drop at Left 135, Top 195 give 135 - 130 = 5 and 195 - 200 = -5.
                            ' Both are in range, so the piece moves to Left 130, Top 200.
                            If (triangle30_4.Top - ctrl.Top <= 10 And triangle30_4.Top - ctrl.Top >= -10 And triangle30_4.Left - (ctrl.Left + 30) <= 10 And triangle30_4.Left - (ctrl.Left + 30) >= -10) Then

                                ' Only couleur 3 or 4 lets this side join; any other value rejects
                                ' the drop.
                                If couleur = 3 Or couleur = 4 Then
                                    ' Uses the same name pattern as couleur1. chiffred is copied
                                    ' into chiffre2d right after chiffrage, before the later scans
                                    ' call chiffrage again for other sides.
                                    chiffre = ("coul" & Mid(triangle, 9, 12)) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap writes exact coordinates. The neighbour and
                                    ' occupancy checks below compare by equality with no
                                    ' tolerance, so they rely on these values.
                                    triangle30_4.Top = ctrl.Top
                                    triangle30_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. Every scan in this
                                    ' method recognises board pieces that way.
                                    triangle30_4.Enabled = False
                                    trg1 = 1

                                Else


                                    ' A colour mismatch sends the piece back to triangle30_1's
                                    ' position and returns before any form opens or the counter
                                    ' changes.
                                    triangle30_4.Top = triangle30_1.Top
                                    triangle30_4.Left = triangle30_1.Left
                                    Exit Sub

                                End If


                            End If


                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' Right-neighbour check: a placed piece exactly 30 pixels to the right, at the same Top,
        ' must show couleur 2 or 4 on its g side. If no piece is there, trd1 stays 0 and row 2 of
        ' the form is blanked.
        If trg1 = 1 Then



            ' This scan uses the same 183 names as the snap scan. Here only disabled controls are
            ' read, with no height limit.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & (c & "_") & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = ("coul" & Mid(triangle2, 9, 12)) & "g"
                                couleur_triangle()

                                ' Exact equality means the neighbour is found only when it sits on
                                ' the same 30-pixel step the snap produced.
                                If triangle30_4.Left + 30 = ctrl2.Left And triangle30_4.Top = ctrl2.Top Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle2, 9, 12)) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else


                                        ' The reject path re-enables the piece, undoing the placed
                                        ' mark set when it snapped, so it can be dragged again.
                                        ' Returning here also skips the form and the counter.
                                        triangle30_4.Top = triangle30_1.Top
                                        triangle30_4.Left = triangle30_1.Left
                                        triangle30_4.Enabled = True

                                        Exit Sub

                                    End If


                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        ' Upper-neighbour check: a placed piece 53 pixels higher, at the same Left, must show
        ' couleur 1 or 4 on its b side. Its number is paired with chiffre1h in row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & (f & "_") & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = ("coul" & Mid(triangle3, 9, 12)) & "b"
                                couleur_triangle()

                                If triangle30_4.Top - 53 = ctrl3.Top And triangle30_4.Left = ctrl3.Left Then


                                    ' couleur 1 or 4 is the accepted set for a b side in every
                                    ' attempt.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle3, 9, 12)) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else


                                        triangle30_4.Top = triangle30_1.Top
                                        triangle30_4.Left = triangle30_1.Left
                                        triangle30_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f

        End If


        ' Occupancy check over the names with second index 2, 4 or 6. If another placed piece sits
        ' at exactly these coordinates, the snap is undone and the method returns with no form and
        ' no count. The name test stops the piece from matching itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & (h & "_") & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle30_4.Top = ctrl4.Top And triangle30_4.Left = ctrl4.Left And ctrl4.Name <> "triangle30_4" Then

                                triangle30_4.Enabled = True
                                triangle30_4.Top = triangle30_1.Top
                                triangle30_4.Left = triangle30_1.Left
                                triangle30_4.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        ' A successful first attempt opens a new calculseul form. operation chooses the operator
        ' for every row. Each row pairs a neighbour's number with this piece's number for the
        ' shared side.
        If trg1 = 1 Then

            Dim droitg = New calculseul
            droitg.Show()
            ' Timer2 is started and valide is set to "1" each time a form opens. Both are shared
            ' with the rest of the form.
            Timer2.Enabled = True
            valide.Text = "1"

            ' For "+" the neighbour's number is always written first.
            If operation = 1 Then


                droitg.chiffre1.Text = chiffre2d
                droitg.chiffre2.Text = chiffre1g
                droitg.signe1.Text = "+"


            ElseIf operation = 2 Then
                ' For "-" the larger number is written first, so the difference is never negative.
                ' On a tie the else branch runs and writes the same pair. Example: chiffre2d = 7
                ' and chiffre1g = 1 show 7 - 1.
                If chiffre2d > chiffre1g Then
                    droitg.chiffre1.Text = chiffre2d
                    droitg.chiffre2.Text = chiffre1g
                Else
                    droitg.chiffre1.Text = chiffre1g
                    droitg.chiffre2.Text = chiffre2d
                End If
                droitg.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd + 1) is 1
                ' or 2, each about half the time. For "x" this only decides which number comes
                ' first. Randomize reseeds from the system timer on each call.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    droitg.chiffre1.Text = chiffre2d
                    droitg.chiffre2.Text = chiffre1g
                Else
                    droitg.chiffre1.Text = chiffre1g
                    droitg.chiffre2.Text = chiffre2d
                End If
                droitg.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction. When operation is none
                ' of 1 to 4, no operands or sign are written for the row.
                If chiffre2d > chiffre1g Then
                    droitg.chiffre1.Text = chiffre2d
                    droitg.chiffre2.Text = chiffre1g
                Else
                    droitg.chiffre1.Text = chiffre1g
                    droitg.chiffre2.Text = chiffre2d
                End If
                droitg.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right neighbour matched. It pairs chiffre3g with
            ' chiffre1d under the same operator rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then


                    ' The neighbour's number leads for "+" in every row, as in row 1.
                    droitg.chiffre3.Text = chiffre3g
                    droitg.chiffre4.Text = chiffre1d
                    droitg.signe2.Text = "+"


                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        droitg.chiffre3.Text = chiffre3g
                        droitg.chiffre4.Text = chiffre1d
                    Else
                        droitg.chiffre3.Text = chiffre1d
                        droitg.chiffre4.Text = chiffre3g
                    End If
                    droitg.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Each row draws its own random order, so the rows of one "x" form can differ
                    ' in order.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        droitg.chiffre3.Text = chiffre3g
                        droitg.chiffre4.Text = chiffre1d
                    Else
                        droitg.chiffre3.Text = chiffre1d
                        droitg.chiffre4.Text = chiffre3g
                    End If
                    droitg.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        droitg.chiffre3.Text = chiffre3g
                        droitg.chiffre4.Text = chiffre1d
                    Else
                        droitg.chiffre3.Text = chiffre1d
                        droitg.chiffre4.Text = chiffre3g
                    End If
                    droitg.signe2.Text = ":"
                End If


            End If


            ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then


                    droitg.chiffre5.Text = chiffre4b
                    droitg.chiffre6.Text = chiffre1h
                    droitg.signe3.Text = "+"


                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        droitg.chiffre5.Text = chiffre4b
                        droitg.chiffre6.Text = chiffre1h
                    Else
                        droitg.chiffre5.Text = chiffre1h
                        droitg.chiffre6.Text = chiffre4b
                    End If
                    droitg.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        droitg.chiffre5.Text = chiffre4b
                        droitg.chiffre6.Text = chiffre1h
                    Else
                        droitg.chiffre5.Text = chiffre1h
                        droitg.chiffre6.Text = chiffre4b
                    End If
                    droitg.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        droitg.chiffre5.Text = chiffre4b
                        droitg.chiffre6.Text = chiffre1h
                    Else
                        droitg.chiffre5.Text = chiffre1h
                        droitg.chiffre6.Text = chiffre4b
                    End If
                    droitg.signe3.Text = ":"
                End If
            End If

            ' A row with no matching neighbour shows "/" in both operands and its result box. The
            ' result box is also disabled, so nothing can be typed there.
            If trd1 = 0 Then
                droitg.chiffre3.Text = "/"
                droitg.chiffre4.Text = "/"
                droitg.resultat2.Text = "/"
                droitg.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                droitg.chiffre5.Text = "/"
                droitg.chiffre6.Text = "/"
                droitg.resultat3.Text = "/"
                droitg.resultat3.Enabled = False

            End If
            ' When only row 1 is filled, the total box is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                droitg.total.Text = "/"
                droitg.total.Enabled = False

            End If

            ' When chiffremultiple is 1, every filled row gets nombrechiffre followed by " x"
            ' before both operands. Blanked rows keep their m labels unchanged.
            If chiffremultiple = 1 Then
                droitg.m1.Text = nombrechiffre & " x"
                droitg.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    droitg.m3.Text = nombrechiffre & " x"
                    droitg.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    droitg.m5.Text = nombrechiffre & " x"
                    droitg.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second attempt, tried only when the first did not snap: place the piece 30 pixels left
        ' of a placed piece. This reads that piece's g side and accepts couleur 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & (a & "_") & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle30_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12)) & "g"
                                couleur_triangle()


                                ' This is the same 10-pixel window, centred 30 pixels left of
                                ' ctrl. Example: ctrl at Left 100, Top 200 and a drop at Left 62,
                                ' Top 208 give 62 - 70 = -8 and 8. The piece moves to Left 70, Top
                                ' 200.
                                If (triangle30_4.Top - ctrl.Top <= 10 And triangle30_4.Top - ctrl.Top >= -10 And triangle30_4.Left - (ctrl.Left - 30) <= 10 And triangle30_4.Left - (ctrl.Left - 30) >= -10) Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12)) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle30_4.Top = ctrl.Top
                                        triangle30_4.Left = ctrl.Left - 30
                                        triangle30_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else


                                        triangle30_4.Top = triangle30_1.Top
                                        triangle30_4.Left = triangle30_1.Left
                                        Exit Sub


                                    End If


                                End If


                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' Left-neighbour check: a placed piece exactly 30 pixels to the left, at the same Top,
            ' must show couleur 3 or 4 on its d side. Its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & (c & "_") & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()

                                    If triangle30_4.Left - 30 = ctrl2.Left And triangle30_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else


                                            ' As in the first attempt, a mismatch re-enables and
                                            ' returns the piece, so no form opens.
                                            triangle30_4.Top = triangle30_1.Top
                                            triangle30_4.Left = triangle30_1.Left
                                            triangle30_4.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' Upper-neighbour check, as in the first attempt, writing chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & (f & "_") & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12)) & "b"
                                    couleur_triangle()

                                    If triangle30_4.Top - 53 = ctrl3.Top And triangle30_4.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12)) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else


                                            triangle30_4.Top = triangle30_1.Top
                                            triangle30_4.Left = triangle30_1.Left
                                            triangle30_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If


                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f

            End If


            ' Same occupancy check as after the first attempt. It must run before the form opens,
            ' because Exit Sub here is the only way to cancel the snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & (h & "_") & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle30_4.Top = ctrl4.Top And triangle30_4.Left = ctrl4.Left And ctrl4.Name <> "triangle30_4" Then


                                    triangle30_4.Enabled = True
                                    triangle30_4.Top = triangle30_1.Top
                                    triangle30_4.Left = triangle30_1.Left
                                    triangle30_4.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Form rows for this attempt: row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h. The operator
            ' rules are the same as before.
            If trg2 = 1 Then
                Dim droitd = New calculseul
                droitd.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then


                    droitd.chiffre1.Text = chiffre2g
                    droitd.chiffre2.Text = chiffre1d
                    droitd.signe1.Text = "+"


                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        droitd.chiffre1.Text = chiffre2g
                        droitd.chiffre2.Text = chiffre1d
                    Else
                        droitd.chiffre1.Text = chiffre1d
                        droitd.chiffre2.Text = chiffre2g
                    End If
                    droitd.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        droitd.chiffre1.Text = chiffre2g
                        droitd.chiffre2.Text = chiffre1d
                    Else
                        droitd.chiffre1.Text = chiffre1d
                        droitd.chiffre2.Text = chiffre2g
                    End If
                    droitd.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        droitd.chiffre1.Text = chiffre2g
                        droitd.chiffre2.Text = chiffre1d
                    Else
                        droitd.chiffre1.Text = chiffre1d
                        droitd.chiffre2.Text = chiffre2g
                    End If
                    droitd.signe1.Text = ":"
                End If
                ' Row 2 depends on trd2, the left-neighbour match of this attempt.
                If trd2 = 1 Then

                    If operation = 1 Then


                        droitd.chiffre3.Text = chiffre3d
                        droitd.chiffre4.Text = chiffre1g
                        droitd.signe2.Text = "+"


                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            droitd.chiffre3.Text = chiffre3d
                            droitd.chiffre4.Text = chiffre1g
                        Else
                            droitd.chiffre3.Text = chiffre1g
                            droitd.chiffre4.Text = chiffre3d
                        End If
                        droitd.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            droitd.chiffre3.Text = chiffre3d
                            droitd.chiffre4.Text = chiffre1g
                        Else
                            droitd.chiffre3.Text = chiffre1g
                            droitd.chiffre4.Text = chiffre3d
                        End If
                        droitd.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            droitd.chiffre3.Text = chiffre3d
                            droitd.chiffre4.Text = chiffre1g
                        Else
                            droitd.chiffre3.Text = chiffre1g
                            droitd.chiffre4.Text = chiffre3d
                        End If
                        droitd.signe2.Text = ":"
                    End If


                End If
                If trh2 = 1 Then
                    If operation = 1 Then


                        droitd.chiffre5.Text = chiffre4b
                        droitd.chiffre6.Text = chiffre1h
                        droitd.signe3.Text = "+"


                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            droitd.chiffre5.Text = chiffre4b
                            droitd.chiffre6.Text = chiffre1h
                        Else
                            droitd.chiffre5.Text = chiffre1h
                            droitd.chiffre6.Text = chiffre4b
                        End If
                        droitd.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            droitd.chiffre5.Text = chiffre4b
                            droitd.chiffre6.Text = chiffre1h
                        Else
                            droitd.chiffre5.Text = chiffre1h
                            droitd.chiffre6.Text = chiffre4b
                        End If
                        droitd.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            droitd.chiffre5.Text = chiffre4b
                            droitd.chiffre6.Text = chiffre1h
                        Else
                            droitd.chiffre5.Text = chiffre1h
                            droitd.chiffre6.Text = chiffre4b
                        End If
                        droitd.signe3.Text = ":"
                    End If

                End If
                ' Rows without a neighbour are blanked and disabled the same way as in the first
                ' form.
                If trd2 = 0 Then
                    droitd.chiffre3.Text = "/"
                    droitd.chiffre4.Text = "/"
                    droitd.resultat2.Text = "/"
                    droitd.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    droitd.chiffre5.Text = "/"
                    droitd.chiffre6.Text = "/"
                    droitd.resultat3.Text = "/"
                    droitd.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    droitd.total.Text = "/"
                    droitd.total.Enabled = False

                End If

                ' The multiplier labels follow trd2 and trh2 for this form.
                If chiffremultiple = 1 Then
                    droitd.m1.Text = nombrechiffre & " x"
                    droitd.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        droitd.m3.Text = nombrechiffre & " x"
                        droitd.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        droitd.m5.Text = nombrechiffre & " x"
                        droitd.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Third attempt, tried only when neither side snap worked: place the piece 53 pixels below
        ' a placed piece. This reads that piece's b side and accepts couleur 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & (a & "_") & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle30_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12)) & "b"
                                couleur_triangle()

                                ' Accepts a Top within 10 pixels of ctrl.Top + 53 and a Left
                                ' within 10 pixels of ctrl.Left. Example: ctrl at Top 200, Left
                                ' 100 and a drop at Top 260, Left 95 give 260 - 200 - 53 = 7 and
                                ' -5. The piece moves to Top 253, Left 100.
                                If (triangle30_4.Top - ctrl.Top - 53 <= 10 And triangle30_4.Top - ctrl.Top - 53 >= -10 And triangle30_4.Left - ctrl.Left <= 10 And triangle30_4.Left - ctrl.Left >= -10) Then


                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12)) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle30_4.Top = ctrl.Top + 53
                                        triangle30_4.Left = ctrl.Left
                                        triangle30_4.Enabled = False
                                        trg3 = 1

                                    Else


                                        triangle30_4.Top = triangle30_1.Top
                                        triangle30_4.Left = triangle30_1.Left
                                        Exit Sub


                                    End If


                                End If


                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' Left-neighbour check for this attempt, stored in chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & (c & "_") & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()

                                    If triangle30_4.Left - 30 = ctrl2.Left And triangle30_4.Top = ctrl2.Top Then


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else


                                            triangle30_4.Top = triangle30_1.Top
                                            triangle30_4.Left = triangle30_1.Left
                                            triangle30_4.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' Right-neighbour check: it reads the g side and accepts couleur 2 or 4. The match
            ' fills chiffre4g and trh3, which feed row 3 of this form.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & (f & "_") & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12)) & "g"
                                    couleur_triangle()

                                    If triangle30_4.Left + 30 = ctrl3.Left And triangle30_4.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12)) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else


                                            triangle30_4.Top = triangle30_1.Top
                                            triangle30_4.Left = triangle30_1.Left
                                            triangle30_4.Enabled = True

                                            Exit Sub

                                        End If


                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f

            End If


            ' Occupancy check again, the last chance to cancel before the form opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & (h & "_") & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle30_4.Top = ctrl4.Top And triangle30_4.Left = ctrl4.Left And ctrl4.Name <> "triangle30_4" Then


                                    triangle30_4.Enabled = True
                                    triangle30_4.Top = triangle30_1.Top
                                    triangle30_4.Left = triangle30_1.Left
                                    triangle30_4.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Form rows for this attempt: row 1 pairs chiffre2b with chiffre1h, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim centre = New calculseul
                centre.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    centre.chiffre1.Text = chiffre2b
                    centre.chiffre2.Text = chiffre1h
                    centre.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        centre.chiffre1.Text = chiffre2b
                        centre.chiffre2.Text = chiffre1h
                    Else
                        centre.chiffre1.Text = chiffre1h
                        centre.chiffre2.Text = chiffre2b
                    End If
                    centre.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        centre.chiffre1.Text = chiffre2b
                        centre.chiffre2.Text = chiffre1h
                    Else
                        centre.chiffre1.Text = chiffre1h
                        centre.chiffre2.Text = chiffre2b
                    End If
                    centre.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        centre.chiffre1.Text = chiffre2b
                        centre.chiffre2.Text = chiffre1h
                    Else
                        centre.chiffre1.Text = chiffre1h
                        centre.chiffre2.Text = chiffre2b
                    End If
                    centre.signe1.Text = ":"
                End If

                If trd3 = 1 Then

                    If operation = 1 Then


                        centre.chiffre3.Text = chiffre3d
                        centre.chiffre4.Text = chiffre1g
                        centre.signe2.Text = "+"


                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            centre.chiffre3.Text = chiffre3d
                            centre.chiffre4.Text = chiffre1g
                        Else
                            centre.chiffre3.Text = chiffre1g
                            centre.chiffre4.Text = chiffre3d
                        End If
                        centre.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            centre.chiffre3.Text = chiffre3d
                            centre.chiffre4.Text = chiffre1g
                        Else
                            centre.chiffre3.Text = chiffre1g
                            centre.chiffre4.Text = chiffre3d
                        End If
                        centre.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            centre.chiffre3.Text = chiffre3d
                            centre.chiffre4.Text = chiffre1g
                        Else
                            centre.chiffre3.Text = chiffre1g
                            centre.chiffre4.Text = chiffre3d
                        End If
                        centre.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then

                    If operation = 1 Then
                        centre.chiffre5.Text = chiffre4g
                        centre.chiffre6.Text = chiffre1d
                        centre.signe3.Text = "+"


                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            centre.chiffre5.Text = chiffre4g
                            centre.chiffre6.Text = chiffre1d
                        Else
                            centre.chiffre5.Text = chiffre1d
                            centre.chiffre6.Text = chiffre4g
                        End If
                        centre.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            centre.chiffre5.Text = chiffre4g
                            centre.chiffre6.Text = chiffre1d
                        Else
                            centre.chiffre5.Text = chiffre1d
                            centre.chiffre6.Text = chiffre4g
                        End If
                        centre.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            centre.chiffre5.Text = chiffre4g
                            centre.chiffre6.Text = chiffre1d
                        Else
                            centre.chiffre5.Text = chiffre1d
                            centre.chiffre6.Text = chiffre4g
                        End If
                        centre.signe3.Text = ":"
                    End If
                End If

                ' Blanking follows trd3 and trh3 for this form.
                If trd3 = 0 Then
                    centre.chiffre3.Text = "/"
                    centre.chiffre4.Text = "/"
                    centre.resultat2.Text = "/"
                    centre.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    centre.chiffre5.Text = "/"
                    centre.chiffre6.Text = "/"
                    centre.resultat3.Text = "/"
                    centre.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    centre.total.Text = "/"
                    centre.total.Enabled = False

                End If
                If chiffremultiple = 1 Then
                    centre.m1.Text = nombrechiffre & " x"
                    centre.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        centre.m3.Text = nombrechiffre & " x"
                        centre.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        centre.m5.Text = nombrechiffre & " x"
                        centre.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt snapped, which includes drops below the socle1 limit or far from any placed
        ' piece. The piece goes back to triangle30_1's position, and its Enabled state is left as
        ' it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle30_4.Top = triangle30_1.Top
            triangle30_4.Left = triangle30_1.Left

        End If
        ' Each attempt runs only when the earlier ones failed, so at most one of these flags is 1.
        ' One release adds at most 1 to compteurtriangle, and compteur shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
