' Decides where triangle44_5 lands on Panel1 when the mouse is released over it, and builds the
' arithmetic exercise that the landing produces. The handler tries up to three anchor placements
' in order: to the right of a disabled triangle control, to its left, then above it. Each
' placement is accepted only when the touching side passes a colour test. An accepted placement
' then checks the side neighbour and the control below, rejects the drop if an odd-numbered
' control already sits on the same spot, and opens a calculseul form with one operand pair per
' matched contact. couleur_triangle and chiffrage take no arguments, so the handler sets couleur1
' or chiffre before each call and reads couleur, chiffred, chiffreg or chiffreh right after it;
' any rejected or unmatched drop returns the piece to triangle44_2's position.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The trg, trd and trh flags record, for each placement, whether the anchor, the side
    ''' neighbour and the control below matched, and every later block is driven only by them.
    ''' Suffix 1 is the right-of placement, 2 is left-of and 3 is above. At most one trg flag ends
    ''' up at 1, because each later placement runs only while the earlier ones are still 0.
    ''' </summary>
    Private Sub triangle44_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle44_5.MouseUpEvent

        ' Button 2 swaps triangle44_5 for triangle44_6. The rest of the handler does not check or
        ' position triangle44_5 after the swap.
        If e.button = 2 Then
            triangle44_5.Visible = False

            triangle44_6.Visible = True
            ' BringToFront puts triangle44_6 on top of any overlapping controls in the panel's
            ' z-order.
            triangle44_6.BringToFront()
            Exit Sub
        End If
        ' The left button only clears the drag flag and does not return, so the placement logic
        ' below runs for every button except 2.
        If e.button = 1 Then

            _mouseDown = False
        End If

        ' All nine flags are cleared on each release so that no match from a previous drop can
        ' reach the form-filling blocks.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' The dragged piece's own values for its left, right and bottom sides are fixed at 3, 6
        ' and 2. Each one is later paired with the value of the side it touches: left with a
        ' neighbour's 'd', right with a neighbour's 'g', and bottom with the 'h' of a control
        ' lying below.
        chiffre1g = 3
        chiffre1d = 6
        chiffre1b = 2


        ' Tries the names triangle1_2 through triangle61_6 with an even second index and compares
        ' each name against every control in Panel1, so a name that has no control is simply
        ' skipped.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then


                        ' Only disabled controls count, and only those whose Top lies more than
                        ' triangle1_1.Height above socle1.Top, so a control near the socle cannot
                        ' act as an anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives couleur1 = "coul12_4d". The trailing letter d, g
                            ' or h selects the side whose key is passed.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is read right after this call, so couleur1 must be assigned
                            ' first and the call must stay before the position test.
                            couleur_triangle()

                            ' Matches when the piece is within plus or minus 10 on each axis of
                            ' the point 30 to the right of ctrl. With ctrl at Top 200 and Left 100
                            ' the target is (200, 130): a drop at (205, 138) matches, while Left
                            ' 141 gives a difference of 11 and fails.
                            If triangle44_5.Top - ctrl.Top <= 10 And triangle44_5.Top - ctrl.Top >= -10 And triangle44_5.Left - (ctrl.Left + 30) <= 10 And triangle44_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only colour codes 2 and 4 accept a right-hand attachment. Any
                                ' other code sends the piece back to triangle44_2's position and
                                ' ends the handler at once, even if a later control would have
                                ' matched.
                                If couleur = 2 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffre carries the same key as couleur1, and chiffred is
                                    ' read right after chiffrage to become the anchor's operand in
                                    ' row 1.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to the exact offset lets the neighbour passes below
                                    ' use strict equality on Top and Left instead of a tolerance.
                                    triangle44_5.Top = ctrl.Top
                                    triangle44_5.Left = ctrl.Left + 30

                                    ' Disabling the piece puts it in the same state the scans use
                                    ' to recognise placed controls.
                                    triangle44_5.Enabled = False

                                    ' The scan is not stopped after a match. The remaining
                                    ' controls are still tested against the snapped position, and
                                    ' a close one with the wrong code can still send the piece
                                    ' back.
                                    trg1 = 1

                                Else

                                    triangle44_5.Top = triangle44_2.Top
                                    triangle44_5.Left = triangle44_2.Left

                                    Exit Sub
                                End If

                            End If
                        End If

                    End If


                Next


            Next
        Next

        ' Runs only after a right-of anchor. It looks for a disabled control exactly 30 to the
        ' right of triangle44_5 on the same Top and reads its 'g' side.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then


                            ' Unlike the anchor pass, the neighbour passes do not apply the socle1
                            ' height limit.
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' Exact equality works because the piece was just snapped to
                                ' ctrl.Left + 30. With the anchor at Left 100, the piece sits at
                                ' 130 and the neighbour must be at exactly 160.
                                If triangle44_5.Left + 30 = ctrl2.Left And triangle44_5.Top = ctrl2.Top Then

                                    ' Codes 1 and 4 accept a left side, mirroring the 2 and 4
                                    ' accepted for a right side, so 4 is the only code accepted on
                                    ' both.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        ' A mismatched neighbour undoes the whole drop: the piece
                                        ' returns to triangle44_2's position and is re-enabled,
                                        ' since the anchor pass had disabled it.
                                        triangle44_5.Top = triangle44_2.Top
                                        triangle44_5.Left = triangle44_2.Left

                                        triangle44_5.Enabled = True

                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If


                    Next


                Next
            Next
        End If

        ' Looks for a disabled control exactly 53 lower at the same Left and reads its 'h' side
        ' into chiffre4h.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                If triangle44_5.Top + 53 = ctrl3.Top And triangle44_5.Left = ctrl3.Left Then

                                    ' Any code from 1 to 4 accepts this contact; a code outside
                                    ' that range rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1

                                    Else

                                        triangle44_5.Top = triangle44_2.Top
                                        triangle44_5.Left = triangle44_2.Left

                                        triangle44_5.Enabled = True

                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If


                    Next


                Next
            Next
        End If

        ' Checks the odd-numbered names triangle1_1 through triangle61_5 for a disabled control at
        ' exactly the piece's position. The name test excludes triangle44_5 itself, which falls in
        ' this range and may have just been disabled.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle44_5.Top = ctrl4.Top And triangle44_5.Left = ctrl4.Left And ctrl4.Name <> "triangle44_5" Then


                                ' Reaching this line means the spot is already taken, so the drop
                                ' is undone before the form is ever built.
                                triangle44_5.Enabled = True

                                triangle44_5.Top = triangle44_2.Top
                                triangle44_5.Left = triangle44_2.Left

                                triangle44_5.Enabled = True


                                Exit Sub
                            End If

                        End If
                    End If
                Next


            Next
        Next

        ' One calculseul form is created per accepted right-of drop and shown before its labels
        ' are filled. Row 1 always pairs the anchor's chiffre2d with this piece's chiffre1g.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()


            ' operation selects the sign: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division. For subtraction and division the operand that compares greater goes first,
            ' so 5 against 3 gives "5 - 3", and 2 against 3 gives "3 - 2".
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(Rnd() * 2 + 1) is 1 or 2 because
                ' Rnd is in [0, 1): 0.3 gives 1.6 and then 1, while 0.7 gives 2.4 and then 2, so
                ' the two factors appear in a random order.
                Randomize()
                mul = Int((Rnd() * 2) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour matched, pairing its chiffre3g
            ' with this piece's chiffre1d under the same ordering rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If

                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((Rnd() * 2) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If

                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If

                    calculseul1.signe2.Text = ":"
                End If


            End If

            ' Row 3 pairs the control below, chiffre4h, with this piece's bottom value chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If

                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((Rnd() * 2) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If

                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If

                    calculseul1.signe3.Text = ":"
                End If

            End If
            ' A row with no matched contact gets "/" in both operands and in its disabled answer
            ' box, so the user cannot type into that row.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' When only row 1 exists, the total box is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand label gets nombrechiffre followed by
            ' " x" as a prefix; rows left as "/" get none.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then


                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If




        End If

        ' The left-of placement is tried only when no right-of anchor was found. It mirrors the
        ' first block, with the target 30 to the left of ctrl and the anchor's 'g' side accepting
        ' codes 1 or 4.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' Same 10-unit window, now around (ctrl.Top, ctrl.Left - 30): with
                                ' ctrl at Left 100 the piece's Left must lie between 60 and 80.
                                If triangle44_5.Top - ctrl.Top <= 10 And triangle44_5.Top - ctrl.Top >= -10 And triangle44_5.Left - (ctrl.Left - 30) <= 10 And triangle44_5.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle44_5.Top = ctrl.Top
                                        triangle44_5.Left = ctrl.Left - 30

                                        triangle44_5.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only by this left-of placement, and this
                                        ' handler never clears it.
                                        gauche = 1

                                    Else

                                        triangle44_5.Top = triangle44_2.Top
                                        triangle44_5.Left = triangle44_2.Left


                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If


                    Next


                Next
            Next


            ' The side neighbour must now be exactly 30 to the left. Its 'd' side needs code 2 or
            ' 4 and feeds chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle44_5.Left - 30 = ctrl2.Left And triangle44_5.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            triangle44_5.Top = triangle44_2.Top
                                            triangle44_5.Left = triangle44_2.Left

                                            triangle44_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If


                        Next


                    Next
                Next

            End If

            ' The check for a control below is the same as in the right-of case and writes the
            ' same chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    If triangle44_5.Top + 53 = ctrl3.Top And triangle44_5.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else

                                            triangle44_5.Top = triangle44_2.Top
                                            triangle44_5.Left = triangle44_2.Left

                                            triangle44_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If


                        Next


                    Next
                Next
            End If


            ' The occupancy check repeats unchanged and runs before the form is built, so a taken
            ' spot never produces an exercise.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle44_5.Top = ctrl4.Top And triangle44_5.Left = ctrl4.Left And ctrl4.Name <> "triangle44_5" Then


                                    triangle44_5.Enabled = True

                                    triangle44_5.Top = triangle44_2.Top
                                    triangle44_5.Left = triangle44_2.Left

                                    triangle44_5.Enabled = True


                                    Exit Sub
                                End If

                            End If
                        End If
                    Next


                Next
            Next

            ' Row 1 now pairs the anchor's chiffre2g with this piece's chiffre1d, and row 2 pairs
            ' the left neighbour's chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()


                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If

                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((Rnd() * 2) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If

                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If

                    calculseul2.signe1.Text = ":"
                End If

                If trd2 = 1 Then

                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If

                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((Rnd() * 2) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If

                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If

                        calculseul2.signe2.Text = ":"
                    End If

                End If

                If trh2 = 1 Then

                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If

                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((Rnd() * 2) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If

                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If

                        calculseul2.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then

                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If

        ' The above placement runs only when neither side placement matched. The piece must sit
        ' about 53 above ctrl at the same Left, and the anchor's 'h' side accepts any code from 1
        ' to 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                ' The test keeps triangle44_5.Top within 10 of ctrl.Top - 53. With
                                ' ctrl.Top 300, a drop at Top 245 gives -2 and snaps to 247, while
                                ' Top 235 gives -12 and fails.
                                If triangle44_5.Top - ctrl.Top + 53 <= 10 And triangle44_5.Top - ctrl.Top + 53 >= -10 And triangle44_5.Left - ctrl.Left <= 10 And triangle44_5.Left - ctrl.Left >= -10 Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' Subtracting 53 places the piece directly above ctrl, the
                                        ' reverse of the +53 used to find a control below.
                                        triangle44_5.Top = ctrl.Top - 53
                                        triangle44_5.Left = ctrl.Left

                                        triangle44_5.Enabled = False

                                        trg3 = 1

                                    Else

                                        triangle44_5.Top = triangle44_2.Top
                                        triangle44_5.Left = triangle44_2.Left


                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If


                    Next


                Next
            Next


            ' After an above placement, both sides are checked: the left neighbour's 'd' side here
            ' and the right neighbour's 'g' side in the next pass. Either match sets the same trd3
            ' flag.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle44_5.Left - 30 = ctrl2.Left And triangle44_5.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            triangle44_5.Top = triangle44_2.Top
                                            triangle44_5.Left = triangle44_2.Left

                                            triangle44_5.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If


                        Next


                    Next
                Next
            End If

            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle44_5.Left + 30 = ctrl3.Left And triangle44_5.Top = ctrl3.Top Then

                                        ' A right neighbour with code 1 or 4 stores chiffre3g and
                                        ' sets trd3; any other code undoes the drop.
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else

                                            triangle44_5.Top = triangle44_2.Top
                                            triangle44_5.Left = triangle44_2.Left

                                            triangle44_5.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If


                        Next


                    Next
                Next
            End If


            ' Same occupancy check as in the other two placements, run after both side passes.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle44_5.Top = ctrl4.Top And triangle44_5.Left = ctrl4.Left And ctrl4.Name <> "triangle44_5" Then


                                    triangle44_5.Enabled = True

                                    triangle44_5.Top = triangle44_2.Top
                                    triangle44_5.Left = triangle44_2.Left

                                    triangle44_5.Enabled = True


                                    Exit Sub
                                End If

                            End If
                        End If
                    Next


                Next
            Next

            ' Row 1 pairs the anchor's 'h' value chiffre2h with this piece's bottom value
            ' chiffre1b.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()


                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If

                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((Rnd() * 2) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If

                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If

                    calculseul3.signe1.Text = ":"
                End If

                ' Whenever trd3 is set, row 2 is built from chiffre3d and chiffre1g.
                If trd3 = 1 Then

                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If

                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((Rnd() * 2) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If

                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If

                        calculseul3.signe2.Text = ":"
                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If

                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((Rnd() * 2) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If

                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If

                        calculseul3.signe3.Text = ":"
                    End If
                End If
                ' The placeholder and prefix rules below follow the same pattern as for the other
                ' two forms.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then

                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If

        ' The counter goes up by one for each accepted drop that reaches this point; every Exit
        ' Sub above skips it.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        ' No anchor matched in any placement, so the piece goes back to triangle44_2's position.
        ' Enabled is left alone because this call never cleared it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle44_5.Top = triangle44_2.Top
            triangle44_5.Left = triangle44_2.Left

        End If


    End Sub

End Class
