' Handles the release of the draggable triangle piece triangle52_5 on Panel1 for the jeua4 form.
' On a left release it tries up to three placements in turn: just right of an already placed
' triangle, just left of one, or directly above one. Each attempt snaps the piece, then checks the
' placed neighbours on its free sides through couleur_triangle and chiffrage. It also rejects a
' drop onto an occupied spot. A successful placement opens a new calculseul form filled with one
' to three operations chosen by operation and bumps the piece counter. Shared fields carry the
' flags and numbers between steps, and any rejection or missed anchor sends the piece back to
' triangle52_2's position.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Every rejection path moves the piece to triangle52_2's coordinates before Exit Sub, and a
    ''' release that finds no anchor gets the same reset at the bottom. So after a left release the
    ''' piece is either snapped into an exact grid position or sent back, never left at the raw drop
    ''' point.
    ''' </summary>
    Private Sub triangle52_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle52_5.MouseUpEvent
        ' The right button swaps to triangle52_6 and brings it to the top of the z-order. The
        ' placement checks below do not run after a right release.
        If (e.button = 2) Then
            triangle52_5.Visible = False
            triangle52_6.Visible = True
            triangle52_6.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown, but any release other than button 2 still runs all the
        ' placement logic below.
        If (e.button = 1) Then
            _mouseDown = False
        End If

        ' The nine shared flags record, for placements 1, 2 and 3, whether an anchor was found
        ' (trg), whether a side neighbour matched (trd) and whether a neighbour below matched
        ' (trh). They must be zeroed on every release or values from the previous drop would steer
        ' the branch tests and the calculation rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own edge numbers. chiffre1g is always paired with a neighbour's d
        ' value, chiffre1d with a neighbour's g value and chiffre1b with a neighbour's h value
        ' when the calculation rows are built.
        chiffre1g = 4
        chiffre1d = 6
        chiffre1b = 2

        ' Placement 1 looks for an anchor among the even-suffixed triangles (_2, _4, _6 of rows 1
        ' to 61) so the dropped piece can sit immediately to its right. Each of the 183 built
        ' names rescans every control in Panel1. A name that matches no control is simply never
        ' found.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count, because a snapped piece is disabled, so
                        ' disabled means placed. An anchor must also have its Top above socle1.Top
                        ' minus one triangle height. This limit applies in the three anchor scans
                        ' only, not in the neighbour scans.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                            ' Mid from character 9 strips the eight letters of "triangle" and
                            ' keeps the suffix. For example, "triangle17_4" gives "17_4", so
                            ' couleur1 becomes "coul17_4d". The final letter selects which side
                            ' value of that triangle is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 has to be set before this call, and the tests below read
                            ' couleur right after it, so the two steps must stay in this order.
                            couleur_triangle()

                            ' The test uses a tolerance of plus or minus 10 pixels around the spot
                            ' 30 pixels right of the anchor. Example: anchor at Top 100, Left 230
                            ' gives a target of (100, 260). A piece dropped at Top 105, Left 262
                            ' differs by 5 and 2, so it is accepted and snapped to (100, 260).
                            If (triangle52_5.Top - ctrl.Top <= 10 And triangle52_5.Top - ctrl.Top >= -10 And triangle52_5.Left - (ctrl.Left + 30) <= 10 And triangle52_5.Left - (ctrl.Left + 30) >= -10) Then

                                ' A d side accepts couleur 3 or 4, while the g sides checked
                                ' elsewhere accept 1 or 4 and h sides accept 1 to 4. Here a wrong
                                ' value sends the piece back to triangle52_2 and leaves the
                                ' handler at once, so placements 2 and 3 are not tried.
                                If couleur = 3 Or couleur = 4 Then
                                    ' The same key is now passed to chiffrage, and its number is
                                    ' read back from chiffred and kept in chiffre2d for row 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset lets the neighbour tests below
                                    ' use strict equality instead of a tolerance. The piece is
                                    ' then disabled, the same state the scans treat as placed. The
                                    ' loop keeps running after a snap, so later controls are
                                    ' compared against the snapped position.
                                    triangle52_5.Top = ctrl.Top
                                    triangle52_5.Left = ctrl.Left + 30
                                    triangle52_5.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle52_5.Top = triangle52_2.Top
                                    triangle52_5.Left = triangle52_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' After an anchor is found, this step looks for a right-hand neighbour: a placed
        ' even-suffixed triangle whose Left is exactly the piece's Left + 30 and whose Top is
        ' equal. Its g value feeds row 2 through chiffre3g. Example: piece snapped at Left 260
        ' needs a neighbour at Left 290 with the same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle52_5.Left + 30 = ctrl2.Left And triangle52_5.Top = ctrl2.Top) Then
                                    ' A neighbour whose colour does not fit cancels the whole
                                    ' placement. The piece returns to triangle52_2's spot and is
                                    ' enabled again so it can be dragged, and no calculation form
                                    ' is opened because the handler exits here.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1


                                    Else
                                        triangle52_5.Top = triangle52_2.Top
                                        triangle52_5.Left = triangle52_2.Left
                                        triangle52_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        ' This step looks for a neighbour below: a placed even-suffixed triangle whose Top is
        ' exactly 53 more than the piece's, with an equal Left. Its h value goes to chiffre4h for
        ' row 3. Example: piece snapped at Top 100, Left 260 needs a neighbour at Top 153, Left
        ' 260.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle52_5.Top + 53 = ctrl3.Top And triangle52_5.Left = ctrl3.Left) Then
                                    ' Any couleur from 1 to 4 fits here. Other values cancel the
                                    ' placement in the same way as the side check.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle52_5.Top = triangle52_2.Top
                                        triangle52_5.Left = triangle52_2.Left
                                        triangle52_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        ' The overlap check covers the odd-suffixed triangles (_1, _3, _5). If a placed one sits
        ' at exactly the piece's Top and Left, the drop is undone and the handler exits before any
        ' form is shown. The name test stops triangle52_5, which is one of the built names, from
        ' matching itself. This check runs whether or not an anchor was found.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle52_5.Top = ctrl4.Top And triangle52_5.Left = ctrl4.Left And ctrl4.Name <> "triangle52_5" Then
                                triangle52_5.Enabled = True
                                triangle52_5.Top = triangle52_2.Top
                                triangle52_5.Left = triangle52_2.Left
                                triangle52_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h


        ' Builds the placement 1 form. Row 1 always pairs the anchor's d number with chiffre1g.
        ' Rows 2 and 3 are filled only when trd1 or trh1 is set, and otherwise get the
        ' placeholders further down.
        If trg1 = 1 Then
            Dim calcul As New calculseul()
            ' Each successful placement creates and shows its own calculseul instance. The labels
            ' are written through that instance after Show.
            calcul.Show()
            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other value
            ' leaves row 1's operands and sign as calculseul created them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the operand that compares greater is written first, so the row
                ' reads greater minus smaller. Example: chiffre2d = 3 and chiffre1g = 4 gives 4 -
                ' 3. Equal values take the Else branch, where the order makes no difference.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication order is random. Rnd returns a value in [0, 1), so 2 * Rnd() + 1
                ' lies in [1, 3) and Int yields 1 or 2 with roughly even odds. Example: Rnd() =
                ' 0.7 gives Int(2.4) = 2, so chiffre1g is shown first. Randomize reseeds from the
                ' system timer on each call.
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
                ' Division uses the same ordering rule as subtraction: the operand that compares
                ' greater goes first, followed by the ":" sign.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's g number with chiffre1d, using the same
            ' per-operation ordering and random choice as row 1.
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

            ' Row 3 pairs the number below, chiffre4h, with chiffre1b under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h

                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h

                    End If
                    calcul.signe3.Text = ":"
                End If
            End If

            ' A row with no matched neighbour shows "/" in both operands and in its result box,
            ' and that box is disabled.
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
            ' The total is blanked and disabled only when both optional rows are missing, leaving
            ' a lone row 1 with no total.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels get nombrechiffre followed by " x"; for
            ' example, nombrechiffre 3 gives "3 x". m1 and m2 are always set, m3 and m4 only when
            ' trd1 is 1, and m5 and m6 only when trh1 is 1.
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

        ' Placement 2 runs only when placement 1 found no anchor. The piece may sit 30 pixels left
        ' of a placed even-suffixed triangle within the same 10-pixel tolerance and the same Top
        ' limit. Here the anchor's g value is read, so couleur must be 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Top 100, Left 230 gives a target of (100,
                                ' 200). A piece dropped at Top 96, Left 193 differs by -4 and -7,
                                ' so it is accepted and snapped to (100, 200).
                                If (triangle52_5.Top - ctrl.Top <= 10 And triangle52_5.Top - ctrl.Top >= -10 And triangle52_5.Left - (ctrl.Left - 30) <= 10 And triangle52_5.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle52_5.Top = ctrl.Top
                                        triangle52_5.Left = ctrl.Left - 30
                                        triangle52_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path. This handler
                                        ' neither resets it nor reads it.
                                        gauche = 1
                                    Else
                                        triangle52_5.Top = triangle52_2.Top
                                        triangle52_5.Left = triangle52_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next ctrl
                Next b
            Next a


            ' This step looks for a left-hand neighbour of the snapped piece: a placed triangle
            ' exactly 30 pixels further left at the same Top. Its d value needs couleur 3 or 4 and
            ' goes to chiffre3d for row 2. A mismatch cancels the placement and re-enables the
            ' piece.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle52_5.Left - 30 = ctrl2.Left And triangle52_5.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1


                                        Else
                                            triangle52_5.Top = triangle52_2.Top
                                            triangle52_5.Left = triangle52_2.Left
                                            triangle52_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c

            End If

            ' The check below is identical to placement 1's. It reuses chiffre4h but records the
            ' match in trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' Example: a piece snapped at Top 100, Left 200 needs a placed
                                    ' triangle at exactly Top 153, Left 200.
                                    If (triangle52_5.Top + 53 = ctrl3.Top And triangle52_5.Left = ctrl3.Left) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle52_5.Top = triangle52_2.Top
                                            triangle52_5.Left = triangle52_2.Left
                                            triangle52_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' The same overlap check as after placement 1 is repeated here because this whole
            ' block runs only when trg1 was 0.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_5.Top = ctrl4.Top And triangle52_5.Left = ctrl4.Left And ctrl4.Name <> "triangle52_5" Then
                                    triangle52_5.Enabled = True
                                    triangle52_5.Top = triangle52_2.Top
                                    triangle52_5.Left = triangle52_2.Left
                                    triangle52_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Builds the placement 2 form. Row 1 pairs the anchor's g number with chiffre1d, row 2
            ' pairs the left neighbour's d number with chiffre1g, and row 3 pairs chiffre4h with
            ' chiffre1b. The ordering rules for "-" and ":" and the coin flip for "x" match
            ' placement 1.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul()
                calcul2.Show()
                ' Example with operation 2: chiffre2g = 7 and chiffre1d = 6 gives 7 - 6, while
                ' chiffre2g = 5 would give 6 - 5.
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
                    mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' Placeholders and disabled result boxes follow trd2 and trh2 exactly as they
                ' follow trd1 and trh1 in placement 1.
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

                ' The m labels are set only for rows that exist, with m1 and m2 always written.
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

        ' Placement 3 runs only when neither side anchor matched. The piece may sit directly above
        ' a placed even-suffixed triangle. The test rearranges to piece.Top close to anchor.Top -
        ' 53, with Left within 10 pixels. Example: anchor at Top 200, Left 230 and a drop at Top
        ' 150, Left 236 gives 150 - 200 + 53 = 3 and a Left difference of 6, so the piece snaps to
        ' (147, 230).
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle52_5.Top - ctrl.Top + 53 <= 10 And triangle52_5.Top - ctrl.Top + 53 >= -10 And triangle52_5.Left - ctrl.Left <= 10 And triangle52_5.Left - ctrl.Left >= -10) Then
                                    ' The anchor's h value is read, and any couleur from 1 to 4
                                    ' accepts it. chiffre2h then feeds row 1 against chiffre1b.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        triangle52_5.Top = ctrl.Top - 53
                                        triangle52_5.Left = ctrl.Left
                                        triangle52_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle52_5.Top = triangle52_2.Top
                                        triangle52_5.Left = triangle52_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next ctrl
                Next b
            Next a


            ' After snapping above the anchor, both sides are checked. A triangle 30 pixels left
            ' must have a d colour of 3 or 4 and goes into chiffre3d, and the next block checks
            ' one 30 pixels right. Either side sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: a piece snapped at Top 147, Left 230 needs a left
                                    ' neighbour at exactly Top 147, Left 200.
                                    If (triangle52_5.Left - 30 = ctrl2.Left And triangle52_5.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle52_5.Top = triangle52_2.Top
                                            triangle52_5.Left = triangle52_2.Left
                                            triangle52_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c

            End If

            ' This is the right-hand side for placement 3: exactly 30 pixels right at the same
            ' Top. Its g value needs couleur 1 or 4 and goes into chiffre3g. A mismatch cancels
            ' the drop even when the left side already matched.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle52_5.Left + 30 = ctrl3.Left And triangle52_5.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle52_5.Top = triangle52_2.Top
                                            triangle52_5.Left = triangle52_2.Left
                                            triangle52_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' The overlap check is repeated for placement 3, the last point where the drop can
            ' still be undone.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_5.Top = ctrl4.Top And triangle52_5.Left = ctrl4.Left And ctrl4.Name <> "triangle52_5" Then
                                    triangle52_5.Enabled = True
                                    triangle52_5.Top = triangle52_2.Top
                                    triangle52_5.Left = triangle52_2.Left
                                    triangle52_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Builds the placement 3 form. Row 1 pairs the anchor's h number (chiffre2h) with
            ' chiffre1b. Row 2 is written from chiffre3d and chiffre1g whenever trd3 is 1.
            If trg3 = 1 Then
                Dim calcul2 As New calculseul()
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2h
                    calcul2.chiffre2.Text = chiffre1b
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h

                    End If

                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h

                    End If
                    calcul2.signe1.Text = ":"
                End If


                If trd3 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)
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

                If trh3 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' Row 2 of placement 3 shows "/" and its result box is disabled when trd3 is still
                ' 0.
                If trd3 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                ' The m labels follow the same rule as in the other placements: m1 and m2 are
                ' always set, and the later pairs are set only for rows whose flag is 1.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If
        ' A successful placement adds one to the shared counter compteurtriangle and shows it in
        ' compteur. At most one of the three flags can be 1 here, because each later placement
        ' runs only when the earlier ones found no anchor.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text() = compteurtriangle
        End If
        ' When no placement found an anchor, the piece goes back to triangle52_2's position. This
        ' call never disabled it, since disabling happens only together with setting one of these
        ' flags.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle52_5.Top = triangle52_2.Top
            triangle52_5.Left = triangle52_2.Left
        End If
    End Sub
End Class
