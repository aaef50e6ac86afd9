' Decides where the triangle61_3 piece lands when a mouse button is released over it and, if it
' fits, fills a calculseul form with operations built from edge numbers. A right release swaps it
' for triangle61_4. Any other release tries three anchors in turn, each within 10 pixels: beside a
' placed piece on its left, beside one on its right, then on top of one. For each anchor it checks
' colour codes via couleur_triangle, reads numbers via chiffrage, looks for more touching pieces
' and rejects an occupied spot. Shared fields carry everything: couleur1 and chiffre must be set
' before each call, and the tr flags steer later steps.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works only from triangle61_3's Top and Left at release time and from the Enabled state of
    ''' the other pieces in Panel1. Enabled = False is what marks a piece as fixed in place: the
    ''' scans below only accept disabled pieces, and this handler disables triangle61_3 itself when
    ''' it snaps.
    ''' </summary>
    Private Sub triangle61_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle61_3.MouseUpEvent
        ' In this ActiveX event, button 1 is the left mouse button and 2 is the right. The placement
        ' checks below do not run after a right release.
        If (e.button = 2) Then
            ' The swap hides triangle61_3 and shows triangle61_4 in front of the other controls.
            ' No position is copied here, so triangle61_4 appears wherever it already stands.
            triangle61_3.Visible = False
            triangle61_4.Visible = True
            triangle61_4.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A release of any other button that is not the
        ' right one still goes through all the placement checks below, with _mouseDown left as it
        ' was.
        If (e.button = 1) Then
            _mouseDown = False
        End If

        ' These nine flags record which checks succeeded on this release. trg1, trg2 and trg3 mark
        ' the anchor found by the first, second or third block, and the trd and trh flags with the
        ' same digit mark a side or lower neighbour found after it. They are not declared in this
        ' method, so they keep their values between calls and must be cleared before every drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These fixed numbers are this piece's own side of every pairing in the forms. In each
        ' form, 5 is paired with the number of the neighbour on the left, 1 with the number of the
        ' neighbour on the right, and 6 with the number of the piece below.
        chiffre1g = 5
        chiffre1d = 1
        chiffre1b = 6

        ' First anchor: a placed piece whose spot 30 pixels to the right, at the same Top, is near
        ' the drop point. Only names ending in 2, 4 or 6 are tried here, with indexes 1 to 61.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                ' Each name is looked up by walking all of Panel1.Controls, and the walk does not
                ' stop at a match. If several placed pieces qualify, the last one in scan order
                ' decides where the piece snaps.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Anchors must be disabled, that is already placed, and must sit higher
                        ' than socle1.Top minus the height of triangle1_1. For example, with
                        ' socle1.Top at 500 and a height of 50, only pieces whose Top is under 450
                        ' count.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the 8 letters of "triangle", so
                            ' "triangle61_2" yields "61_2" and couleur1 becomes "coul61_2d". The
                            ' 12 is only an upper bound on how many characters are taken.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The colour test after the position test reads couleur, so couleur1
                            ' must already hold this key when couleur_triangle runs.
                            Call couleur_triangle()
                            ' The snap window is 10 pixels either way on both axes around the
                            ' point (ctrl.Left + 30, ctrl.Top). A placed piece at Left 200, Top
                            ' 100 gives a target Left of 230. A drop at Left 236, Top 95 is off by
                            ' 6 and -5, so the piece snaps to 230, 100; a drop at Left 241 is off
                            ' by 11 and misses.
                            If triangle61_3.Top - ctrl.Top <= 10 And triangle61_3.Top - ctrl.Top >= -10 And triangle61_3.Left - (ctrl.Left + 30) <= 10 And triangle61_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 2 and 4 are accepted from the anchor's d key. Any
                                ' other code sends the piece back to triangle61_2's position and
                                ' leaves the handler, with no form opened and no count added.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre gets the same key as couleur1, and the number is
                                    ' read back from chiffred right after chiffrage returns. The
                                    ' key therefore has to be set before the call.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    ' chiffre2d keeps the anchor's number for row 1 of the form
                                    ' built further down.
                                    chiffre2d = chiffred
                                    triangle61_3.Top = ctrl.Top
                                    triangle61_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, in the same way the
                                    ' scans here recognise other placed pieces. From this point
                                    ' on, any rejection must also set Enabled back to True.
                                    triangle61_3.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle61_3.Top = triangle61_2.Top
                                    triangle61_3.Left = triangle61_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second step for the first anchor: with the piece now snapped, look for a placed piece
        ' exactly 30 pixels to its right at the same Top. Exact equality is used instead of the
        ' 10-pixel window because this piece's position has just been set to snapped coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' For this right-hand neighbour the g key is used, and codes 1 to
                                ' 4 all pass.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle61_3.Left + 30 = ctrl2.Left And triangle61_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 only turns on row 2 of the form. The neighbour is
                                        ' not moved, and this piece is not moved again.
                                        trd1 = 1
                                    Else
                                        triangle61_3.Top = triangle61_2.Top
                                        triangle61_3.Left = triangle61_2.Left
                                        ' Enabled is restored because the piece was disabled when
                                        ' it snapped. Without this line it would sit at
                                        ' triangle61_2's spot still marked as placed.
                                        triangle61_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third step for the first anchor: a placed piece exactly 53 pixels below at the same
        ' Left, checked through its h key. Only codes 3 and 4 pass, and its number goes to
        ' chiffre4h for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                If triangle61_3.Top + 53 = ctrl3.Top And triangle61_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        ' chiffre4h is shared by all three blocks; it is
                                        ' overwritten only when a lower neighbour is found.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle61_3.Top = triangle61_2.Top
                                        triangle61_3.Left = triangle61_2.Left
                                        triangle61_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Occupancy check over the names ending in 1, 3 and 5. If any placed one already sits at
        ' exactly this Top and Left, the drop is undone. The check runs even when no anchor
        ' matched, and then it compares against the unsnapped drop point.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from matching itself, since suffix 3
                            ' is in this list. Leaving here skips the form and the counter, so the
                            ' flags and numbers gathered above have no effect on this path.
                            If triangle61_3.Top = ctrl4.Top And triangle61_3.Left = ctrl4.Left And ctrl4.Name <> "triangle61_3" Then
                                triangle61_3.Enabled = True
                                triangle61_3.Top = triangle61_2.Top
                                triangle61_3.Left = triangle61_2.Left
                                triangle61_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Builds the form for the first anchor. A new calculseul is created on every accepted
        ' drop. Form.Show is modeless and returns at once, so the fields are filled while the form
        ' is already on screen.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' Row 1 pairs the left neighbour's chiffre2d with this piece's 5. Operation 1 keeps
            ' that order; 2 and 4 put the larger value first, so chiffre2d = 3 shows 5 - 3 rather
            ' than 3 - 5; 3 picks the order at random. Any other operation value leaves the row as
            ' the form created it.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' On a tie the Else branch runs, which shows the same two numbers either way.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd lies in [0, 2). Int turns it into 0 or
                ' 1, and adding 1 gives 1 or 2 with equal odds. Randomize reseeds from the system
                ' timer before each draw.
                mul = CInt(Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's chiffre3g with this piece's 1, using the same
            ' ordering rules. For example, subtraction with chiffre3g = 4 shows 4 - 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the lower neighbour's chiffre4h with this piece's 6. For example,
            ' chiffre4h = 2 with operation 4 shows 6 : 2, because the larger value goes first.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If

            ' A row whose neighbour was not found shows "/" in every field and has its result box
            ' disabled, so only rows that were matched take input.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' The total is blanked only when both extra rows are missing. With at least one extra
            ' row it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, every operand label shown gets nombrechiffre followed by
            ' " x"; for example, nombrechiffre = 3 gives "3 x". Rows 2 and 3 get the label only
            ' when their neighbour was found.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second anchor, tried only when the first one failed: a placed piece whose spot 30 pixels
        ' to its left is near the drop point. Here the anchor's g key is checked, and codes 1 to 4
        ' pass.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' A placed piece at Left 200, Top 100 gives a target Left of 170.
                                ' A drop at Left 165, Top 108 is off by -5 and 8, so the piece
                                ' snaps to 170, 100.
                                If triangle61_3.Top - ctrl.Top <= 10 And triangle61_3.Top - ctrl.Top >= -10 And triangle61_3.Left - (ctrl.Left - 30) <= 10 And triangle61_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle61_3.Top = ctrl.Top
                                        triangle61_3.Left = ctrl.Left - 30
                                        triangle61_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and this handler
                                        ' never resets it.
                                        gauche = 1
                                    Else
                                        triangle61_3.Top = triangle61_2.Top
                                        triangle61_3.Left = triangle61_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Neighbour on the left, exactly 30 pixels away: its d key must give code 2 or 4, and
            ' its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle61_3.Left - 30 = ctrl2.Left And triangle61_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle61_3.Top = triangle61_2.Top
                                            triangle61_3.Left = triangle61_2.Left
                                            triangle61_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Lower neighbour, with the same rule as for the first anchor: exactly 53 pixels
            ' below, h code 3 or 4, and the number goes into chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle61_3.Top + 53 = ctrl3.Top And triangle61_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle61_3.Top = triangle61_2.Top
                                            triangle61_3.Left = triangle61_2.Left
                                            triangle61_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same occupancy check as after the first anchor, run against the position this block
            ' reached.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_3.Top = ctrl4.Top And triangle61_3.Left = ctrl4.Left And ctrl4.Name <> "triangle61_3" Then
                                    triangle61_3.Enabled = True
                                    triangle61_3.Top = triangle61_2.Top
                                    triangle61_3.Left = triangle61_2.Left
                                    triangle61_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the second anchor. The side rows are swapped compared with the first form:
            ' row 1 pairs the right anchor's chiffre2g with this piece's 1, row 2 pairs the left
            ' neighbour's chiffre3d with 5, and row 3 again pairs chiffre4h with 6.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' Same blanking rules as for the first form, driven by trd2 and trh2.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                ' Operand labels follow the same chiffremultiple rule as in the first form.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third anchor, tried only when neither side anchor matched: a placed piece below the drop
        ' point, checked through its h key with codes 3 or 4. The piece snaps to ctrl.Top - 53 at
        ' the same Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                ' Adding 53 to the Top difference makes the test hold when the
                                ' drop Top is within 10 of ctrl.Top - 53. For example, a placed
                                ' piece at Top 300 accepts drop Tops from 237 to 257, as long as
                                ' Left is within 10 of its Left.
                                If triangle61_3.Top - ctrl.Top + 53 <= 10 And triangle61_3.Top - ctrl.Top + 53 >= -10 And triangle61_3.Left - ctrl.Left <= 10 And triangle61_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle61_3.Top = ctrl.Top - 53
                                        triangle61_3.Left = ctrl.Left
                                        triangle61_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle61_3.Top = triangle61_2.Top
                                        triangle61_3.Left = triangle61_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Side neighbours of a piece snapped on top: the one on the left, exactly 30 pixels
            ' away, must give code 2 or 4 from its d key.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle61_3.Left - 30 = ctrl2.Left And triangle61_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle61_3.Top = triangle61_2.Top
                                            triangle61_3.Left = triangle61_2.Left
                                            triangle61_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The one on the right, exactly 30 pixels away, is checked through its g key with
            ' codes 1 to 4. It sets the same trd3 flag as the left one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle61_3.Left + 30 = ctrl3.Left And triangle61_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle61_3.Top = triangle61_2.Top
                                            triangle61_3.Left = triangle61_2.Left
                                            triangle61_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Occupancy check again, against the position the third block reached.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_3.Top = ctrl4.Top And triangle61_3.Left = ctrl4.Left And ctrl4.Name <> "triangle61_3" Then
                                    triangle61_3.Enabled = True
                                    triangle61_3.Top = triangle61_2.Top
                                    triangle61_3.Left = triangle61_2.Left
                                    triangle61_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the third anchor. Row 1 pairs the lower piece's chiffre2h with this piece's
            ' 6, and row 2, when trd3 is set, pairs chiffre3d with 5.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' Same blanking rules as the other two forms, driven by trd3 and trh3.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' The counter rises by one for each accepted drop. Every rejection above leaves through
        ' Exit Sub first, so only drops that passed all checks reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor was within reach, so the piece goes back to triangle61_2's position. Enabled
        ' is left alone because nothing snapped or disabled it on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle61_3.Top = triangle61_2.Top
            triangle61_3.Left = triangle61_2.Left
        End If

    End Sub
End Class
