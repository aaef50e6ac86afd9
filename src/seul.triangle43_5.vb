' Handles the release of the draggable piece triangle43_5 on the seul form. A right click swaps it
' for triangle43_6; any other release tries three placements in turn against pieces already placed
' in Panel1: to their right, to their left, then above them. Each placement checks edge colours
' through couleur_triangle and gathers numbers through chiffrage, both working through form fields
' such as couleur1, couleur, chiffre and chiffred/chiffreg/chiffreh. A successful fit opens a new
' calculseul window filled with one to three operations chosen by the operation field. A rejected
' or unmatched drop puts the piece back at triangle43_2's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle43_5. Each early Exit Sub leaves the piece where
    ''' the preceding lines put it, and no calculseul window or counter update happens.
    ''' </summary>
    Private Sub triangle43_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle43_5.MouseUpEvent
        ' Right button (2) swaps this piece for its counterpart triangle43_6 and skips every fit
        ' test. BringToFront keeps the newly shown piece above the other controls in the panel.
        If e.button = 2 Then
            triangle43_5.Visible = False
            triangle43_6.Visible = True
            triangle43_6.BringToFront()
            Exit Sub
        End If
        ' Button 1 ends the drag. The fit tests below run for any button but the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If

        'test triangle pourquoi je mets les variable a 0 car touche echap
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' Fixed numbers carried by this piece's own three edges (g, d, b). Each one is paired with
        ' the number read from the matching neighbour edge when the operations are built.
        chiffre1g = 4
        chiffre1d = 3
        chiffre1b = 3

        ' First placement: look for a placed even-numbered piece that triangle43_5 can sit to the
        ' right of. The loops build the names triangle1_2, triangle1_4, triangle1_6 …
        ' triangle61_6, which is 183 names, and compare each one with every control in Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled controls are the pieces already placed, since a snapped piece
                        ' is disabled below. The Top test keeps only pieces lying at least one
                        ' triangle1_1 height above socle1.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the 8-character prefix "triangle". For
                            ' example, triangle12_4 gives couleur1 = "coul12_4d", the right-edge
                            ' key of that neighbour.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 has to be set
                            ' first. The same order holds for chiffre before each chiffrage call
                            ' below.
                            couleur_triangle()
                            ' Snap tolerance is ±10 on both axes around the point 30 to the right
                            ' of the neighbour. Example: neighbour at Left 100, Top 200 and the
                            ' piece dropped at Left 135, Top 205 gives differences of 5 and 5, so
                            ' it fits and snaps to Left 130, Top 200.
                            If (triangle43_5.Top - ctrl.Top <= 10 And triangle43_5.Top - ctrl.Top >= -10) And (triangle43_5.Left - (ctrl.Left + 30) <= 10 And triangle43_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only colour codes 2 and 4 on the neighbour's right edge accept
                                ' this piece. Any other code sends the piece back to triangle43_2
                                ' and stops the handler.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' The number read from the neighbour's right edge is stored
                                    ' for the first operation row.
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates lets the later passes find
                                    ' further neighbours with exact equality tests instead of the
                                    ' ±10 tolerance.
                                    triangle43_5.Top = ctrl.Top
                                    triangle43_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. This is the same state
                                    ' the loops use to recognise placed pieces, which is why the
                                    ' overlap test further down must exclude triangle43_5 by name.
                                    triangle43_5.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle43_5.Top = triangle43_2.Top
                                    triangle43_5.Left = triangle43_2.Left

                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next ctrl
            Next b
        Next a
        ' With the piece snapped, look for a placed even-numbered piece exactly 30 to its right at
        ' the same Top. If one is found, its left edge ("g" key) must carry colour 1 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works here only because the piece was snapped in
                                ' the first pass. A neighbour that is off by even one pixel is
                                ' ignored rather than rejected.
                                If (triangle43_5.Left + 30) = ctrl2.Left And triangle43_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's left-edge number feeds the second
                                        ' operation row, paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A colour mismatch on this second neighbour undoes the
                                        ' placement completely. The piece returns to triangle43_2
                                        ' and is enabled again, so it can be dragged once more.
                                        triangle43_5.Top = triangle43_2.Top
                                        triangle43_5.Left = triangle43_2.Left
                                        triangle43_5.Enabled = True

                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If
        ' Third check for the right placement: a placed even-numbered piece exactly 53 below at
        ' the same Left, reading its "h" key. Any colour from 1 to 4 is accepted; other codes
        ' reject the drop.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle43_5.Top + 53) = ctrl3.Top And triangle43_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' The lower neighbour's number feeds the third operation
                                        ' row, paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle43_5.Top = triangle43_2.Top
                                        triangle43_5.Left = triangle43_2.Left
                                        triangle43_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If



        ' Overlap test against placed odd-numbered pieces (triangle1_1, _3, _5 … triangle61_5). If
        ' triangle43_5 now shares an exact position with one of them, the drop is undone before
        ' any window opens.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle43_5 is itself an odd-numbered disabled piece once snapped.
                            ' Without the name check it would always collide with itself.
                            If triangle43_5.Top = ctrl4.Top And triangle43_5.Left = ctrl4.Left And ctrl4.Name <> "triangle43_5" Then
                                triangle43_5.Enabled = True
                                triangle43_5.Top = triangle43_2.Top
                                triangle43_5.Left = triangle43_2.Left
                                triangle43_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        ' Only reached when no check above rejected the drop. Each successful release creates a
        ' fresh calculseul window, shown with Show so this form stays usable.
        If trg1 = 1 Then
            Dim pose As New calculseul
            pose.Show()
            ' Timer2 is started and valide set to "1" whenever a window opens, in all three
            ' placements.
            Timer2.Enabled = True
            valide.Text = "1"
            ' The operation field picks the row format: 1 is addition, 2 subtraction, 3
            ' multiplication and 4 division, each with its own sign in signe1.
            If operation = 1 Then
                pose.chiffre1.Text = chiffre2d
                pose.chiffre2.Text = chiffre1g
                pose.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first. Example: chiffre2d = 7 and
                ' chiffre1g = 4 shows 7 - 4; with 3 and 4 it shows 4 - 3.
                If chiffre2d > chiffre1g Then
                    pose.chiffre1.Text = chiffre2d
                    pose.chiffre2.Text = chiffre1g
                Else
                    pose.chiffre1.Text = chiffre1g
                    pose.chiffre2.Text = chiffre2d
                End If
                pose.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) gives 1 or 2 with equal chance, because Rnd returns a value
                ' at least 0 and below 1. The outcome only decides the order of the two factors.
                ' Randomize reseeds from the system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    pose.chiffre1.Text = chiffre2d
                    pose.chiffre2.Text = chiffre1g
                Else
                    pose.chiffre1.Text = chiffre1g
                    pose.chiffre2.Text = chiffre2d
                End If
                pose.signe1.Text = "x"


            ElseIf operation = 4 Then
                ' Division also puts the larger number first, using the same comparison as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    pose.chiffre1.Text = chiffre2d
                    pose.chiffre2.Text = chiffre1g
                Else
                    pose.chiffre1.Text = chiffre1g
                    pose.chiffre2.Text = chiffre2d
                End If
                pose.signe1.Text = ":"

            End If

            ' The second row is filled only when the right-hand neighbour matched. It pairs
            ' chiffre3g with this piece's chiffre1d, using the same operation rules as the first
            ' row.
            If trd1 = 1 Then
                If operation = 1 Then
                    pose.chiffre3.Text = chiffre3g
                    pose.chiffre4.Text = chiffre1d
                    pose.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        pose.chiffre3.Text = chiffre3g
                        pose.chiffre4.Text = chiffre1d
                    Else
                        pose.chiffre3.Text = chiffre1d
                        pose.chiffre4.Text = chiffre3g
                    End If
                    pose.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        pose.chiffre3.Text = chiffre3g
                        pose.chiffre4.Text = chiffre1d
                    Else
                        pose.chiffre3.Text = chiffre1d
                        pose.chiffre4.Text = chiffre3g
                    End If
                    pose.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        pose.chiffre3.Text = chiffre3g
                        pose.chiffre4.Text = chiffre1d
                    Else
                        pose.chiffre3.Text = chiffre1d
                        pose.chiffre4.Text = chiffre3g
                    End If
                    pose.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b in the same way.
            If trh1 = 1 Then
                If operation = 1 Then
                    pose.chiffre5.Text = chiffre4h
                    pose.chiffre6.Text = chiffre1b
                    pose.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        pose.chiffre5.Text = chiffre4h
                        pose.chiffre6.Text = chiffre1b
                    Else
                        pose.chiffre5.Text = chiffre1b
                        pose.chiffre6.Text = chiffre4h
                    End If
                    pose.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        pose.chiffre5.Text = chiffre4h
                        pose.chiffre6.Text = chiffre1b
                    Else
                        pose.chiffre5.Text = chiffre1b
                        pose.chiffre6.Text = chiffre4h
                    End If
                    pose.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        pose.chiffre5.Text = chiffre4h
                        pose.chiffre6.Text = chiffre1b
                    Else
                        pose.chiffre5.Text = chiffre1b
                        pose.chiffre6.Text = chiffre4h
                    End If
                    pose.signe3.Text = ":"
                End If
            End If

            ' A missing second neighbour leaves its row as "/" with the result box disabled, so
            ' only matched edges produce questions.
            If trd1 = 0 Then
                pose.chiffre3.Text = "/"
                pose.chiffre4.Text = "/"
                pose.resultat2.Text = "/"
                pose.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                pose.chiffre5.Text = "/"
                pose.chiffre6.Text = "/"
                pose.resultat3.Text = "/"
                pose.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are absent. With at least one extra
            ' neighbour, the window keeps a total box.
            If trd1 = 0 And trh1 = 0 Then
                pose.total.Text = "/"
                pose.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each filled row's labels are prefixed with nombrechiffre.
            ' For example, nombrechiffre = 3 shows "3 x".
            If chiffremultiple = 1 Then
                pose.m1.Text = nombrechiffre & " x"
                pose.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    pose.m3.Text = nombrechiffre & " x"
                    pose.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    pose.m5.Text = nombrechiffre & " x"
                    pose.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second placement, tried only when the right placement did not fit: the piece goes to the
        ' left of a placed even-numbered piece, and the neighbour's left edge ("g") is tested.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 tolerance as the first placement, but around the point
                                ' 30 to the left of the neighbour. A drop at Left 65, Top 195
                                ' beside a neighbour at 100, 200 snaps to 70, 200.
                                If (triangle43_5.Top - ctrl.Top <= 10 And triangle43_5.Top - ctrl.Top >= -10) And (triangle43_5.Left - (ctrl.Left - 30) <= 10 And triangle43_5.Left - (ctrl.Left - 30) >= -10) Then
                                    ' Colour codes 1 and 4 accept the piece. This mirrors the
                                    ' 2-or-4 rule used on right edges in the first placement.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle43_5.Top = ctrl.Top
                                        triangle43_5.Left = ctrl.Left - 30
                                        triangle43_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this placement, to record that the
                                        ' piece went to the left.
                                        gauche = 1
                                    Else
                                        triangle43_5.Top = triangle43_2.Top
                                        triangle43_5.Left = triangle43_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' After the left snap, a placed piece exactly 30 further left is checked through its
            ' right edge ("d"). Colour 2 or 4 accepts it, and its number goes into chiffre3d for
            ' the second row.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle43_5.Left - 30) = ctrl2.Left And triangle43_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle43_5.Top = triangle43_2.Top
                                            triangle43_5.Left = triangle43_2.Left
                                            triangle43_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The piece below is checked exactly as in the first placement: 53 lower, same Left,
            ' any colour 1 to 4. Its number overwrites chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle43_5.Top + 53) = ctrl3.Top And triangle43_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle43_5.Top = triangle43_2.Top
                                            triangle43_5.Left = triangle43_2.Left
                                            triangle43_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' Same overlap rejection against odd-numbered placed pieces as in the first placement.
            ' It runs after the snap and before the window opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_5.Top = ctrl4.Top And triangle43_5.Left = ctrl4.Left And ctrl4.Name <> "triangle43_5" Then
                                    triangle43_5.Enabled = True
                                    triangle43_5.Top = triangle43_2.Top
                                    triangle43_5.Left = triangle43_2.Left
                                    triangle43_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Builds the window for the left placement. The pairs are mirrored: the neighbour's
            ' left-edge number chiffre2g meets this piece's right number chiffre1d, and chiffre3d
            ' meets chiffre1g.
            If trg2 = 1 Then
                Dim pose2 As New calculseul
                pose2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' Same four operation formats as before. Subtraction and division still put the
                ' larger value first, and multiplication randomises the order.
                If operation = 1 Then
                    pose2.chiffre1.Text = chiffre2g
                    pose2.chiffre2.Text = chiffre1d
                    pose2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        pose2.chiffre1.Text = chiffre2g
                        pose2.chiffre2.Text = chiffre1d
                    Else
                        pose2.chiffre1.Text = chiffre1d
                        pose2.chiffre2.Text = chiffre2g
                    End If
                    pose2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        pose2.chiffre1.Text = chiffre2g
                        pose2.chiffre2.Text = chiffre1d
                    Else
                        pose2.chiffre1.Text = chiffre1d
                        pose2.chiffre2.Text = chiffre2g
                    End If
                    pose2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        pose2.chiffre1.Text = chiffre2g
                        pose2.chiffre2.Text = chiffre1d
                    Else
                        pose2.chiffre1.Text = chiffre1d
                        pose2.chiffre2.Text = chiffre2g
                    End If
                    pose2.signe1.Text = ":"
                End If

                ' Second row for the left placement, filled only when the far-left neighbour
                ' matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        pose2.chiffre3.Text = chiffre3d
                        pose2.chiffre4.Text = chiffre1g
                        pose2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            pose2.chiffre3.Text = chiffre3d
                            pose2.chiffre4.Text = chiffre1g
                        Else
                            pose2.chiffre3.Text = chiffre1g
                            pose2.chiffre4.Text = chiffre3d
                        End If
                        pose2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            pose2.chiffre3.Text = chiffre3d
                            pose2.chiffre4.Text = chiffre1g
                        Else
                            pose2.chiffre3.Text = chiffre1g
                            pose2.chiffre4.Text = chiffre3d
                        End If
                        pose2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            pose2.chiffre3.Text = chiffre3d
                            pose2.chiffre4.Text = chiffre1g
                        Else
                            pose2.chiffre3.Text = chiffre1g
                            pose2.chiffre4.Text = chiffre3d
                        End If
                        pose2.signe2.Text = ":"
                    End If
                End If
                ' Third row again uses the piece below and chiffre1b, identical to the first
                ' placement.
                If trh2 = 1 Then
                    If operation = 1 Then
                        pose2.chiffre5.Text = chiffre4h
                        pose2.chiffre6.Text = chiffre1b
                        pose2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            pose2.chiffre5.Text = chiffre4h
                            pose2.chiffre6.Text = chiffre1b
                        Else
                            pose2.chiffre5.Text = chiffre1b
                            pose2.chiffre6.Text = chiffre4h
                        End If
                        pose2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            pose2.chiffre5.Text = chiffre4h
                            pose2.chiffre6.Text = chiffre1b
                        Else
                            pose2.chiffre5.Text = chiffre1b
                            pose2.chiffre6.Text = chiffre4h
                        End If
                        pose2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            pose2.chiffre5.Text = chiffre4h
                            pose2.chiffre6.Text = chiffre1b
                        Else
                            pose2.chiffre5.Text = chiffre1b
                            pose2.chiffre6.Text = chiffre4h
                        End If
                        pose2.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows are blanked with "/" and disabled, following the same rules as
                ' the first window.
                If trd2 = 0 Then
                    pose2.chiffre3.Text = "/"
                    pose2.chiffre4.Text = "/"
                    pose2.resultat2.Text = "/"
                    pose2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    pose2.chiffre5.Text = "/"
                    pose2.chiffre6.Text = "/"
                    pose2.resultat3.Text = "/"
                    pose2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    pose2.total.Text = "/"
                    pose2.total.Enabled = False
                End If
                ' The nombrechiffre prefixes are applied only to rows that were filled.
                If chiffremultiple = 1 Then
                    pose2.m1.Text = nombrechiffre & " x"
                    pose2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        pose2.m3.Text = nombrechiffre & " x"
                        pose2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        pose2.m5.Text = nombrechiffre & " x"
                        pose2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third placement, tried only when neither side placement fit: the piece sits 53 above a
        ' placed even-numbered piece, whose top edge ("h") is tested.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The tolerance is centred on ctrl.Top - 53. Example: neighbour at
                                ' Top 300, Left 100 and the piece dropped at Top 250, Left 104
                                ' gives -3 and 4, so it snaps to Top 247, Left 100.
                                If (triangle43_5.Top - ctrl.Top + 53) <= 10 And (triangle43_5.Top - ctrl.Top + 53) >= -10 And (triangle43_5.Left - ctrl.Left) <= 10 And (triangle43_5.Left - ctrl.Left) >= -10 Then
                                    ' Any colour from 1 to 4 on the lower piece accepts the
                                    ' placement, as with every "h" test in this handler.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle43_5.Top = ctrl.Top - 53
                                        triangle43_5.Left = ctrl.Left
                                        triangle43_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle43_5.Top = triangle43_2.Top
                                        triangle43_5.Left = triangle43_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' After snapping above, a placed piece exactly 30 to the left is checked through its
            ' right edge. Colour 2 or 4 is required, and its number fills chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle43_5.Left - 30) = ctrl2.Left And triangle43_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle43_5.Top = triangle43_2.Top
                                            triangle43_5.Left = triangle43_2.Left
                                            triangle43_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' Also checks a placed piece exactly 30 to the right through its left edge, requiring
            ' colour 1 or 4. A mismatch returns the piece to triangle43_2, enabled.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle43_5.Left + 30) = ctrl3.Left And triangle43_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle43_5.Top = triangle43_2.Top
                                            triangle43_5.Left = triangle43_2.Left
                                            triangle43_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' Same overlap rejection as in the other placements, so a snapped piece can never
            ' share the exact position of a placed odd-numbered piece.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_5.Top = ctrl4.Top And triangle43_5.Left = ctrl4.Left And ctrl4.Name <> "triangle43_5" Then
                                    triangle43_5.Enabled = True
                                    triangle43_5.Top = triangle43_2.Top
                                    triangle43_5.Left = triangle43_2.Left
                                    triangle43_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Builds the window for the above placement. The first row pairs the lower neighbour's
            ' chiffre2h with chiffre1b.
            If trg3 = 1 Then
                Dim pose3 As New calculseul
                pose3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' The operation rules are unchanged. Subtraction and division order by size, for
                ' example chiffre2h = 2 and chiffre1b = 3 shows 3 - 2.
                If operation = 1 Then
                    pose3.chiffre1.Text = chiffre2h
                    pose3.chiffre2.Text = chiffre1b
                    pose3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        pose3.chiffre1.Text = chiffre2h
                        pose3.chiffre2.Text = chiffre1b
                    Else
                        pose3.chiffre1.Text = chiffre1b
                        pose3.chiffre2.Text = chiffre2h
                    End If
                    pose3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        pose3.chiffre1.Text = chiffre2h
                        pose3.chiffre2.Text = chiffre1b
                    Else
                        pose3.chiffre1.Text = chiffre1b
                        pose3.chiffre2.Text = chiffre2h
                    End If
                    pose3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        pose3.chiffre1.Text = chiffre2h
                        pose3.chiffre2.Text = chiffre1b
                    Else
                        pose3.chiffre1.Text = chiffre1b
                        pose3.chiffre2.Text = chiffre2h
                    End If
                    pose3.signe1.Text = ":"
                End If

                ' The second row pairs chiffre3d with chiffre1g when trd3 was set by either side
                ' check.
                If trd3 = 1 Then
                    If operation = 1 Then
                        pose3.chiffre3.Text = chiffre3d
                        pose3.chiffre4.Text = chiffre1g
                        pose3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            pose3.chiffre3.Text = chiffre3d
                            pose3.chiffre4.Text = chiffre1g
                        Else
                            pose3.chiffre3.Text = chiffre1g
                            pose3.chiffre4.Text = chiffre3d
                        End If
                        pose3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            pose3.chiffre3.Text = chiffre3d
                            pose3.chiffre4.Text = chiffre1g
                        Else
                            pose3.chiffre3.Text = chiffre1g
                            pose3.chiffre4.Text = chiffre3d
                        End If
                        pose3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            pose3.chiffre3.Text = chiffre3d
                            pose3.chiffre4.Text = chiffre1g
                        Else
                            pose3.chiffre3.Text = chiffre1g
                            pose3.chiffre4.Text = chiffre3d
                        End If
                        pose3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then

                    If operation = 1 Then
                        pose3.chiffre5.Text = chiffre4h
                        pose3.chiffre6.Text = chiffre1b
                        pose3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            pose3.chiffre5.Text = chiffre4h
                            pose3.chiffre6.Text = chiffre1b
                        Else
                            pose3.chiffre5.Text = chiffre1b
                            pose3.chiffre6.Text = chiffre4h
                        End If
                        pose3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            pose3.chiffre5.Text = chiffre4h
                            pose3.chiffre6.Text = chiffre1b
                        Else
                            pose3.chiffre5.Text = chiffre1b
                            pose3.chiffre6.Text = chiffre4h
                        End If
                        pose3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            pose3.chiffre5.Text = chiffre4h
                            pose3.chiffre6.Text = chiffre1b
                        Else
                            pose3.chiffre5.Text = chiffre1b
                            pose3.chiffre6.Text = chiffre4h
                        End If
                        pose3.signe3.Text = ":"
                    End If
                End If

                ' Rows without a matched neighbour are blanked and disabled, as in the other two
                ' windows.
                If trd3 = 0 Then
                    pose3.chiffre3.Text = "/"
                    pose3.chiffre4.Text = "/"
                    pose3.resultat2.Text = "/"
                    pose3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    pose3.chiffre5.Text = "/"
                    pose3.chiffre6.Text = "/"
                    pose3.resultat3.Text = "/"
                    pose3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    pose3.total.Text = "/"
                    pose3.total.Enabled = False
                End If
                ' The nombrechiffre prefixes are added only to the rows that carry numbers.
                If chiffremultiple = 1 Then
                    pose3.m1.Text = nombrechiffre & " x"
                    pose3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        pose3.m3.Text = nombrechiffre & " x"
                        pose3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        pose3.m5.Text = nombrechiffre & " x"
                        pose3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The counter rises once per release that fitted in any placement, whatever the number of
        ' extra neighbours. It is reached only when no rejection has exited earlier.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No placement fitted at all, so the piece returns to triangle43_2's position and the drop
        ' has no other effect.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle43_5.Top = triangle43_2.Top
            triangle43_5.Left = triangle43_2.Left
        End If
    End Sub

End Class
