' Handles the release of the draggable triangle37_6 piece and decides whether it lands on the
' board next to an already placed piece, which are the disabled controls in Panel1. A drop is
' tried in three placements in a fixed order: beside a neighbour on its left, beside one on its
' right, or below one. Each test first sets couleur1 or chiffre and then calls couleur_triangle or
' chiffrage, reading back couleur or chiffred/chiffreg/chiffreb. On success the handler opens a
' calculseul form with up to three operand rows built from the shared operation mode and adds one
' to compteurtriangle. On any colour mismatch or overlap it sends the piece back to triangle37_1's
' position.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs all three placements inside one handler, and the trg1, trg2 and trg3 flags enforce
    ''' their order. Once a placement snaps, the later placements are skipped. An early Exit Sub
    ''' abandons the whole drop: no form opens and the counter is left unchanged.
    ''' </summary>
    Private Sub triangle37_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle37_6.MouseUpEvent
        ' The right button does not drop the piece. It swaps it for triangle37_1, which is shown and
        ' brought to the front, and then the drop checks do not run.
        If e.button = 2 Then
            triangle37_6.Visible = False
            triangle37_1.Visible = True
            triangle37_1.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. Any other non-right button still falls through to the
        ' drop checks below.
        If e.button = 1 Then _mouseDown = False
        ' All nine flags are reset on every drop. trg1/trg2/trg3 record which placement snapped,
        ' and trdN/trhN record whether that placement also found its second and third neighbour.
        ' The form-building code reads these flags to choose which rows to fill.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own fixed side values. Each one is paired in the form with the
        ' value read from the facing side of a neighbour, so in placement 1, row 1 shows the
        ' neighbour's d value against 7.
        chiffre1g = 7
        chiffre1d = 1
        chiffre1h = 4

        ' Builds the names triangle1_1 to triangle61_5 with odd second index, which gives 183
        ' names. Each name triggers a full walk of Panel1.Controls, so only the control with
        ' exactly that name is examined.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as an already placed piece. The height test
                        ' allows snapping only while the piece's Top is above socle1.Top minus
                        ' triangle1_1's height.
                        If ctrl.Enabled = False And triangle37_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8-letter "triangle" prefix, so
                            ' "triangle12_3" gives "coul12_3d". couleur1 has to be set before
                            ' couleur_triangle runs, because couleur is read straight after.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The piece must lie within 10 px, both ways, of the spot 30 px right
                            ' of ctrl. Example: ctrl at Left 200, Top 100 and piece at Left 235,
                            ' Top 95 give 235−230=5 and 95−100=−5, both inside the window, so the
                            ' piece snaps to 230,100.
                            If triangle37_6.Top - ctrl.Top <= 10 And triangle37_6.Top - ctrl.Top >= -10 And triangle37_6.Left - (ctrl.Left + 30) <= 10 And triangle37_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 1 and 4 accept a neighbour on this side; any
                                ' other code rejects the drop.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre names the neighbour's side for chiffrage, and the
                                    ' result is taken from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the following
                                    ' neighbour and overlap tests use exact equality instead of a
                                    ' tolerance.
                                    triangle37_6.Top = ctrl.Top
                                    triangle37_6.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, the same marker the
                                    ' scans use to recognise pieces on the board.
                                    triangle37_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the piece back to triangle37_1's
                                    ' spot and leaves before any later check, form or counter
                                    ' update.
                                    triangle37_6.Top = triangle37_1.Top
                                    triangle37_6.Left = triangle37_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Looks for a second neighbour exactly 30 px to the right at the same Top, reading its g
        ' side, which accepts codes 2 and 4. If there is none, trd1 stays 0 and row 2 is blanked
        ' later.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle37_6.Left + 30 = ctrl2.Left And triangle37_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here undoes the snap that already succeeded:
                                        ' the piece returns to triangle37_1's spot and is
                                        ' re-enabled, so the whole drop counts for nothing.
                                        triangle37_6.Top = triangle37_1.Top
                                        triangle37_6.Left = triangle37_1.Left
                                        triangle37_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Looks for a third neighbour exactly 53 px above at the same Left, reading its b side,
        ' which accepts codes 3 and 4, and stores its value in chiffre4b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle37_6.Top - 53 = ctrl3.Top And triangle37_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' As with the right-hand neighbour, a bad colour above
                                        ' cancels the entire drop and re-enables the piece.
                                        triangle37_6.Top = triangle37_1.Top
                                        triangle37_6.Left = triangle37_1.Left
                                        triangle37_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over the even-indexed names _2, _4 and _6: a disabled one at exactly the
        ' piece's coordinates means the spot is taken. The name test excludes triangle37_6 itself,
        ' which belongs to this even set. It runs even when placement 1 did not snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle37_6.Top = ctrl4.Top And triangle37_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle37_6" Then
                                ' On overlap the piece is re-enabled and sent back to
                                ' triangle37_1's spot, and nothing is counted.
                                triangle37_6.Enabled = True
                                triangle37_6.Top = triangle37_1.Top
                                triangle37_6.Left = triangle37_1.Left
                                triangle37_6.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' A new calculseul is created and shown before its fields are filled.
            ' chiffre1/chiffre2/signe1 form row 1, chiffre3/chiffre4/signe2 row 2, and
            ' chiffre5/chiffre6/signe3 row 3.
            Dim calcul As New calculseul
            calcul.Show()
            ' Addition puts the neighbour's value first and the piece's own value second.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, whichever value compares greater under > goes first. For
                ' example, a neighbour value 3 against 7 shows 7 − 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds before each draw. Rnd lies in [0,1), so 2*Rnd()+1 lies in
                ' [1,3) and Int yields 1 or 2. For example, Rnd 0.7 gives 2.4, then 2, which puts
                ' the piece's value first.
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
                ' Division uses the same greater-first ordering as subtraction, with ":" as the
                ' sign.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour matched, and it pairs that
            ' neighbour's chiffre3g with the piece's chiffre1d.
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
            ' Row 3 is filled only when the neighbour above matched, and it pairs chiffre4b with
            ' the piece's chiffre1h.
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
            ' A row whose neighbour is missing shows "/" in its operands and result, and its
            ' result box is disabled. Row 1 never needs this here, because trg1 = 1 guarantees its
            ' operands.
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
            ' If neither extra row exists, the total is meaningless, so it is blanked and disabled
            ' as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used operand label gets nombrechiffre followed by "
            ' x". m1/m2 belong to row 1, m3/m4 to row 2 and m5/m6 to row 3, so labels of unused
            ' rows are left untouched.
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
        ' Placement 2 is tried only when placement 1 did not snap. The piece must sit about 30 px
        ' left of a placed control, whose g side is read and must carry code 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle37_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: ctrl at Left 200, Top 100 and piece at Left 172, Top
                                ' 104 give 172−170=2 and 104−100=4, so the piece snaps to 170,100.
                                If triangle37_6.Top - ctrl.Top <= 10 And triangle37_6.Top - ctrl.Top >= -10 And triangle37_6.Left - (ctrl.Left - 30) <= 10 And triangle37_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle37_6.Top = ctrl.Top
                                        triangle37_6.Left = ctrl.Left - 30
                                        triangle37_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this placement and is not
                                        ' read anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle37_6.Top = triangle37_1.Top
                                        triangle37_6.Left = triangle37_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a second neighbour exactly 30 px to the left, reading its d side (codes 1
            ' or 4), and stores it in chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle37_6.Left - 30 = ctrl2.Left And triangle37_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' As in placement 1, a mismatch on the second
                                            ' neighbour cancels the snapped drop and re-enables
                                            ' the piece.
                                            triangle37_6.Top = triangle37_1.Top
                                            triangle37_6.Left = triangle37_1.Left
                                            triangle37_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The check for a neighbour above is the same as in placement 1 and writes the same
            ' chiffre4b field, this time setting trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle37_6.Top - 53 = ctrl3.Top And triangle37_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle37_6.Top = triangle37_1.Top
                                            ' A bad colour above cancels the drop in the same way.
                                            triangle37_6.Left = triangle37_1.Left
                                            triangle37_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap check, repeated after placement 2 so that a snap onto an occupied
            ' spot is undone.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_6.Top = ctrl4.Top And triangle37_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle37_6" Then
                                    triangle37_6.Enabled = True
                                    triangle37_6.Top = triangle37_1.Top
                                    triangle37_6.Left = triangle37_1.Left
                                    triangle37_6.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' The placement 2 form pairs the right-hand neighbour's g value with chiffre1d in row
            ' 1, the left neighbour's d value with chiffre1g in row 2, and the value above with
            ' chiffre1h in row 3.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction uses the greater-first ordering so that the top row reads as a
                    ' larger minus a smaller value.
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
                    ' This is the same 1-or-2 draw as in placement 1 and picks the operand order
                    ' for the product at random.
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
                    ' Division in row 1 also puts the greater value first.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' Row 2 of placement 2 pairs chiffre3d with the piece's chiffre1g.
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
                ' Row 3 reuses the neighbour-above pairing of chiffre4b with chiffre1h.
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
                ' Rows with no neighbour are blanked with "/" and their result boxes disabled, the
                ' same as in placement 1.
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
                ' The nombrechiffre prefix is applied only to row 1 and to whichever of rows 2 and
                ' 3 were filled.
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


        ' Placement 3 runs only when neither side placement snapped. The piece must sit about 53
        ' px below a placed control, whose b side is read and must carry code 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle37_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: ctrl at Top 100, Left 200 and piece at Top 158, Left
                                ' 203 give 158−100−53=5 and 203−200=3, so the piece snaps to Top
                                ' 153, Left 200.
                                If triangle37_6.Top - ctrl.Top - 53 <= 10 And triangle37_6.Top - ctrl.Top - 53 >= -10 And triangle37_6.Left - ctrl.Left <= 10 And triangle37_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle37_6.Top = ctrl.Top + 53
                                        triangle37_6.Left = ctrl.Left
                                        triangle37_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle37_6.Top = triangle37_1.Top
                                        triangle37_6.Left = triangle37_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a second neighbour exactly 30 px to the left at the snapped Top, reading
            ' its d side (codes 1 or 4), and stores it in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle37_6.Left - 30 = ctrl2.Left And triangle37_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle37_6.Top = triangle37_1.Top
                                            triangle37_6.Left = triangle37_1.Left
                                            triangle37_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Unlike placements 1 and 2, the third neighbour here is exactly 30 px to the right,
            ' reading its g side (codes 2 or 4) into chiffre4g, and no neighbour above is checked.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle37_6.Left + 30 = ctrl3.Left And triangle37_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle37_6.Top = triangle37_1.Top
                                            ' A mismatch on the right-hand neighbour sends the
                                            ' piece back, re-enables it and abandons the drop.
                                            triangle37_6.Left = triangle37_1.Left
                                            triangle37_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated once more after placement 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_6.Top = ctrl4.Top And triangle37_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle37_6" Then
                                    triangle37_6.Enabled = True
                                    triangle37_6.Top = triangle37_1.Top
                                    triangle37_6.Left = triangle37_1.Left
                                    triangle37_6.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' The placement 3 form pairs the value above with chiffre1h in row 1, the left
            ' neighbour with chiffre1g in row 2, and the right neighbour's chiffre4g with
            ' chiffre1d in row 3.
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
                    ' This is the same 1-or-2 draw used to order the product's operands.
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
                ' Row 2 is filled only when the left neighbour matched, and it uses chiffre3d
                ' against chiffre1g.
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
                ' Row 3 is filled only when the right neighbour matched, and it uses chiffre4g
                ' against chiffre1d.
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
                ' Missing rows get "/" and a disabled result box, and the total is disabled too if
                ' both extra rows are missing.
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
                ' Prefix labels follow the same rule as the other placements: row 1 always gets
                ' one, rows 2 and 3 only when filled.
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
        ' If no placement snapped, the piece simply returns to triangle37_1's spot, and its
        ' Enabled state is left unchanged here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle37_6.Top = triangle37_1.Top
            triangle37_6.Left = triangle37_1.Left
        End If
        ' A successful drop adds exactly one to the counter, whichever placement produced it, and
        ' compteur shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
