' Handles the release of the triangle57_5 piece on Panel1. A right click swaps it for
' triangle57_6, while any other release tries to snap it next to a piece already placed, meaning a
' disabled one. Three attachment modes are tried in order: to the right of a neighbour, to its
' left, then above it, and each later mode runs only when the earlier ones attached nothing. After
' a snap, the piece's other sides are matched exactly against adjacent placed pieces, and a placed
' odd-numbered piece at the same spot undoes the move. On success a calculseul form is filled,
' pairing each neighbour's value with this piece's own values under the current operation. The
' shared trg*, trd* and trh* flags carry results between stages, the couleur1/couleur and
' chiffre/chiffre* fields drive couleur_triangle and chiffrage, and every rejection sends the
' piece back to triangle57_2's position.
Partial Public Class jeua4
    Inherits Form

#Region "Triangle 57_5"


    ''' <summary>
    ''' The handler ends in one of two ways. Either the piece is snapped and disabled, a calculseul
    ''' form is shown and the counter rises, or the piece is moved to triangle57_2's position. Each
    ''' Exit Sub below skips the counter update at the end, so a rejected drop is never counted.
    ''' </summary>
    Private Sub triangle57_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle57_5.MouseUpEvent
        ' At most one of these three forms is created per call. Mode 2 needs trg1 = 0 and mode 3
        ' needs both trg1 and trg2 = 0, so only one mode's form block can run.
        Dim calcul1, calcul2, calcul3 As calculseul
        ' The method returns after the right-button swap, so the placement checks below do not run
        ' for triangle57_5.
        If e.button = 2 Then
            ' Only visibility is swapped; no coordinates are copied, so triangle57_6 appears
            ' wherever it already sits on the panel.
            triangle57_5.Visible = False
            triangle57_6.Visible = True
            ' BringToFront raises the newly shown piece above overlapping controls in Panel1 so it
            ' is drawn on top.
            triangle57_6.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Clearing _mouseDown ends the drag state for a left release; a button value other
            ' than 1 or 2 skips this and still goes on to the placement checks.
            _mouseDown = False
        End If
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own values and act as the fixed operand in each form row.
        ' chiffre1g faces a neighbour's d value, chiffre1d faces a g value, and chiffre1b faces an
        ' h value.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1b = 1
        '-----------------------------------------variable-----------------------------------------
        For a = 1 To 61
            ' Mode 1 builds every name triangleA_B with A from 1 to 61 and B in 2, 4 and 6, then
            ' walks all of Panel1.Controls for each name. That is 183 full passes over the panel,
            ' and only even-numbered pieces can serve as anchors.
            For b = 2 To 6 Step 2
                ' triangle is a shared field; Mid reads it below to build the couleur1 and chiffre
                ' keys for the matching control.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    ' The comparison is exact, so a name with no matching control simply finds
                    ' nothing and the loop moves on.
                    If ctrl.Name = triangle Then
                        ' Only placed pieces (Enabled False) whose Top lies more than one piece
                        ' height above socle1 can anchor. For example, if socle1.Top were 500 and
                        ' triangle1_1.Height 53, an anchor would need a Top below 447.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the leading "triangle", so triangle12_4
                            ' yields couleur1 "coul12_4d"; the length 12 only caps the tail. The
                            ' final letter picks which side of the anchor is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called after couleur1 is set, and couleur is
                            ' read right after, so these two steps must stay in this order.
                            couleur_triangle()
                            ' The snap window treats the drop as touching the anchor's right side
                            ' when Top is within 10 pixels of the anchor's Top and Left is within
                            ' 10 of anchor.Left + 30. Example: anchor at Left 100, Top 200 and
                            ' piece dropped at 135, 195 give differences 5 and -5, so the piece
                            ' snaps to 130, 200.
                            If triangle57_5.Top - ctrl.Top <= 10 And triangle57_5.Top - ctrl.Top >= -10 And triangle57_5.Left - (ctrl.Left + 30) <= 10 And triangle57_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side only couleur 3 or 4 accepts a neighbour. Any other
                                ' value, for an anchor inside the snap window, rejects the drop
                                ' outright.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage runs with chiffre naming the anchor's d side and
                                    ' its result is read from chiffred. It is copied into
                                    ' chiffre2d at once because later chiffrage calls reuse the
                                    ' same fields.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the side, lower
                                    ' and overlap checks below compare with strict equality rather
                                    ' than a tolerance.
                                    triangle57_5.Top = ctrl.Top
                                    triangle57_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same state the
                                    ' scans use to find anchors. That is also why the overlap
                                    ' check has to exclude this piece by name.
                                    triangle57_5.Enabled = False
                                    ' trg1 gates the mode 1 neighbour checks and form, and keeps
                                    ' modes 2 and 3 from running.
                                    trg1 = 1


                                Else
                                    ' The piece returns to triangle57_2's position and the handler
                                    ' leaves at the first incompatible anchor in range, even if a
                                    ' compatible one would come later in the search order.
                                    triangle57_5.Top = triangle57_2.Top
                                    triangle57_5.Left = triangle57_2.Left
                                    Exit Sub
                                End If
                            Else

                            End If
                        Else

                        End If
                    End If
                Next
            Next
        Next

        ' Side check for mode 1: with the piece snapped, any placed piece exactly 30 pixels to its
        ' right is looked up on its g side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor scan, this check puts no height limit relative to
                            ' socle1 on the neighbour.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The match is exact. For a piece snapped at Left 130, Top 200, a
                                ' neighbour qualifies only at Left 160, Top 200.
                                If triangle57_5.Left + 30 = ctrl2.Left And triangle57_5.Top = ctrl2.Top Then
                                    ' couleur 2 or 4 accepts. A neighbour in that position with
                                    ' any other couleur undoes the whole drop, even though the
                                    ' anchor itself matched.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        ' chiffre names the neighbour's g side; after chiffrage,
                                        ' chiffreg is kept in chiffre3g, the left operand of row
                                        ' 2.
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 tells the form code to fill row 2; while it stays 0
                                        ' that row is shown as "/".
                                        trd1 = 1

                                    Else
                                        triangle57_5.Top = triangle57_2.Top
                                        triangle57_5.Left = triangle57_2.Left
                                        ' Re-enabling is needed because the piece was disabled
                                        ' when it snapped. The scans treat every disabled piece as
                                        ' placed, so it must become active again at its start
                                        ' position.
                                        triangle57_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If
        '------------------------------------------droite-------------------------------------------------
        If trg1 = 1 Then
            ' Lower check for mode 1: a placed piece at the same Left whose Top is 53 pixels
            ' greater, so lower on screen, is looked up on its h side.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: a piece snapped at Left 130, Top 200 needs the lower
                                ' piece at exactly Left 130, Top 253.
                                If triangle57_5.Top + 53 = ctrl3.Top And triangle57_5.Left = ctrl3.Left Then
                                    ' Any couleur from 1 to 4 accepts here; only a value outside
                                    ' that range rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h holds the lower neighbour's value and is the
                                        ' row 3 operand in the forms of all three modes.
                                        chiffre4h = chiffreh
                                        ' trh1 enables row 3 of the first form.
                                        trh1 = 1
                                    Else
                                        triangle57_5.Top = triangle57_2.Top
                                        triangle57_5.Left = triangle57_2.Left
                                        triangle57_5.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '--------------------------------------------bas-------------------------------------------------
        For h = 1 To 61
            ' Overlap check: a placed piece with an odd-numbered name (ending _1, _3 or _5) at
            ' exactly the piece's coordinates makes the drop invalid. This check runs whether or
            ' not mode 1 snapped.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name guard is needed because triangle57_5 is itself an
                            ' odd-numbered name and is disabled after snapping; without the guard
                            ' the piece would always collide with itself.
                            If triangle57_5.Top = ctrl4.Top And triangle57_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle57_5" Then
                                ' Enabled is set True twice here, and only the final state
                                ' matters: the piece returns to triangle57_2's position as an
                                ' active, unplaced piece.
                                triangle57_5.Enabled = True
                                triangle57_5.Top = triangle57_2.Top
                                triangle57_5.Left = triangle57_2.Left
                                triangle57_5.Enabled = True
                                Exit Sub
                            Else
                            End If
                        Else

                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul instance is created on every successful mode 1 drop, and its fields are
        ' set after Show, on the already visible form.
        If trg1 = 1 Then
            calcul1 = New calculseul()
            calcul1.Show()
            ' operation picks the arithmetic: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division, each marked in signe1. Any other value leaves row 1's operands and sign
            ' untouched.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so the shown difference is never
                ' negative. With chiffre2d 2 and chiffre1g 6 the row reads 6 - 2; equal values
                ' take the Else branch and show the same numbers.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Since Rnd returns a value from 0 up to
                ' but not including 1, Int(2 * Rnd() + 1) gives 1 or 2, so the factors appear in
                ' random order.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first; for example chiffre2d 3 against
                ' chiffre1g 6 shows 6 : 3. Whether it divides evenly is not checked here.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
            '--------------------------------------------
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre3g 5 and chiffre1d 3 show 5 - 3, while chiffre3g 2 shows 3 -
                    ' 2.
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d

                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each multiplication row draws its own random order, independent of the other
                    ' rows.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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
            '--------------------------------------------
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre4h 4 against chiffre1b 1 shows 4 - 1; chiffre4h 1 takes the
                    ' Else branch and shows 1 - 1.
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
                    mul = Int((2 * Rnd()) + 1)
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
            '--------------------------------------------
            If trd1 = 0 Then

                ' A row with no matching neighbour is blanked with "/" and its result box
                ' disabled, so only filled rows can take an answer.
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            ' The same blanking applies to row 3 when no lower neighbour matched.
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False

            End If

            ' The total box stays usable only when row 2 or row 3 is filled; with row 1 alone it
            ' shows "/" and is disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            '---------------------------------------------------------
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each operand of row 1 gets nombrechiffre followed by
                ' " x" as a prefix label. Rows 2 and 3 get it only when their flags are set, so
                ' blanked rows keep their "/" layout.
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

        '-----------------------------------------variable-----------------------------------------
        If trg1 = 0 Then
            ' Mode 2 runs only when mode 1 attached nothing. It mirrors mode 1, with the piece
            ' placed 30 pixels left of the anchor and the anchor looked up on its g side.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: anchor at Left 100, Top 200 and piece dropped at 73,
                                ' 208 give differences 3 and 8 from the target 70, 200, so the
                                ' piece snaps to 70, 200.
                                If triangle57_5.Top - ctrl.Top <= 10 And triangle57_5.Top - ctrl.Top >= -10 And triangle57_5.Left - (ctrl.Left - 30) <= 10 And triangle57_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' On this side couleur 2 or 4 accepts the anchor; any other
                                    ' value inside the window sends the piece back and exits.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g takes the anchor's value and later faces
                                        ' chiffre1d in row 1 of the second form.
                                        chiffre2g = chiffreg
                                        triangle57_5.Top = ctrl.Top
                                        triangle57_5.Left = ctrl.Left - 30
                                        triangle57_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is a shared field that only this mode sets to 1,
                                        ' after a left-side attachment.
                                        gauche = 1


                                    Else
                                        triangle57_5.Top = triangle57_2.Top
                                        triangle57_5.Left = triangle57_2.Left
                                        ' As in mode 1, the scan stops at the first incompatible
                                        ' anchor in range and the piece keeps its Enabled state.
                                        Exit Sub
                                    End If
                                Else

                                End If
                            Else

                            End If
                        End If
                    Next
                Next
            Next

            ' Side check for mode 2: a placed piece exactly 30 pixels left of the snapped piece is
            ' looked up on its d side and accepted for couleur 3 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For a piece at Left 70, Top 200, this neighbour must be at
                                    ' exactly Left 40, Top 200.
                                    If triangle57_5.Left - 30 = ctrl2.Left And triangle57_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d becomes row 2's operand against chiffre1g,
                                            ' and trd2 enables that row.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle57_5.Top = triangle57_2.Top
                                            triangle57_5.Left = triangle57_2.Left
                                            ' The piece was disabled by the snap, so it is
                                            ' re-enabled before leaving to keep it from counting
                                            ' as placed.
                                            triangle57_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            '------------------------------------------droite-------------------------------------------------
            If trg2 = 1 Then
                ' The lower check for mode 2 uses the same 53-pixel offset and h side as mode 1
                ' and writes the same chiffre4h.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' Example: a piece at Left 70, Top 200 needs the lower piece
                                    ' at Left 70, Top 253.
                                    If triangle57_5.Top + 53 = ctrl3.Top And triangle57_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle57_5.Top = triangle57_2.Top
                                            triangle57_5.Left = triangle57_2.Left
                                            triangle57_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '--------------------------------------------bas-------------------------------------------------
            For h = 1 To 61
                ' Same overlap rule as in mode 1, checked against the position mode 2 may have
                ' just set.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The self-exclusion by name matters here too, since a snapped
                                ' piece is disabled and sits at its own coordinates.
                                If triangle57_5.Top = ctrl4.Top And triangle57_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle57_5" Then
                                    triangle57_5.Enabled = True
                                    triangle57_5.Top = triangle57_2.Top
                                    triangle57_5.Left = triangle57_2.Left
                                    triangle57_5.Enabled = True
                                    Exit Sub
                                Else
                                End If
                            Else

                            End If
                        End If
                    Next
                Next
            Next
            ' Builds the second form, whose rows pair chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4h with chiffre1b.
            If trg2 = 1 Then
                calcul2 = New calculseul()
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g 4 and chiffre1d 3 show 4 - 3; chiffre2g 2 shows 3 - 2.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random operand order again, drawn fresh for this row.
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
                    ' Division keeps the larger value first, matching the subtraction branch
                    ' above.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If
                '--------------------------------------------
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        ' Example: chiffre3d 2 against chiffre1g 6 takes the Else branch and shows
                        ' 6 - 2.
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
                '--------------------------------------------
                If trh2 = 1 Then
                    ' Row 3 of the second form is filled only when trh2 was set by the lower check
                    ' of mode 2.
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
                '--------------------------------------------
                If trd2 = 0 Then
                    ' Rows whose neighbour did not match are blanked and their result boxes
                    ' disabled, exactly as in the first form.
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

                ' Total is disabled only when both optional rows are blank.
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                '---------------------------------------------------------
                If chiffremultiple = 1 Then
                    ' Prefix labels follow the same rule as in the first form: row 1 always, rows
                    ' 2 and 3 only when filled.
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
        '-----------------------------------------variable-----------------------------------------
        If trg1 = 0 And trg2 = 0 Then
            ' Mode 3 runs only when neither earlier mode attached. The piece goes directly above
            ' an anchor, 53 pixels higher, and the anchor is looked up on its h side.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: anchor at Left 100, Top 300 and piece dropped at 106,
                                ' 250 give 250 - 300 + 53 = 3 and a Left difference of 6, both
                                ' within 10, so the piece snaps to 100, 247.
                                If triangle57_5.Top - ctrl.Top + 53 <= 10 And triangle57_5.Top - ctrl.Top + 53 >= -10 And triangle57_5.Left - ctrl.Left <= 10 And triangle57_5.Left - ctrl.Left >= -10 Then
                                    ' Any couleur from 1 to 4 accepts an anchor below; other
                                    ' values reject the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h faces chiffre1b in row 1 of the third form.
                                        chiffre2h = chiffreh
                                        ' Subtracting 53 puts the piece exactly one row above the
                                        ' anchor, the same offset the lower checks expect.
                                        triangle57_5.Top = ctrl.Top - 53
                                        triangle57_5.Left = ctrl.Left
                                        triangle57_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle57_5.Top = triangle57_2.Top
                                        triangle57_5.Left = triangle57_2.Left
                                        Exit Sub
                                    End If
                                Else

                                End If
                            Else

                            End If
                        End If
                    Next
                Next
            Next

            ' With the piece above its anchor, a placed piece exactly 30 pixels to its left is
            ' looked up on its d side and, for couleur 3 or 4, stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For a piece at Left 100, Top 247, this neighbour must be at
                                    ' exactly Left 70, Top 247.
                                    If triangle57_5.Left - 30 = ctrl2.Left And triangle57_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle57_5.Top = triangle57_2.Top
                                            triangle57_5.Left = triangle57_2.Left
                                            triangle57_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            '------------------------------------------droite-------------------------------------------------
            If trg3 = 1 Then
                ' A placed piece exactly 30 pixels to the right is then looked up on its g side.
                ' It is accepted for couleur 2 or 4, stores chiffre3g and sets trd3.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle57_5.Left + 30 = ctrl3.Left And triangle57_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle57_5.Top = triangle57_2.Top
                                            triangle57_5.Left = triangle57_2.Left
                                            triangle57_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '--------------------------------------------bas-------------------------------------------------
            For h = 1 To 61
                ' Same overlap rule once more, run against mode 3's snapped position or the
                ' unmoved drop position.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_5.Top = ctrl4.Top And triangle57_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle57_5" Then
                                    triangle57_5.Enabled = True
                                    triangle57_5.Top = triangle57_2.Top
                                    triangle57_5.Left = triangle57_2.Left
                                    triangle57_5.Enabled = True
                                    Exit Sub
                                Else
                                End If
                            Else

                            End If
                        End If
                    Next
                Next
            Next
            ' Builds the third form: row 1 pairs chiffre2h with chiffre1b and row 2 pairs
            ' chiffre3d with chiffre1g.
            If trg3 = 1 Then
                calcul3 = New calculseul()
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2h 4 against chiffre1b 1 shows 4 - 1.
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
                    mul = Int((2 * Rnd()) + 1)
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
                '--------------------------------------------
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        ' Example: chiffre3d 5 against chiffre1g 6 takes the Else branch and shows
                        ' 6 - 5.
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
                        mul = Int((2 * Rnd()) + 1)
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
                '--------------------------------------------
                If trh3 = 1 Then
                    ' Row 3 of the third form is filled only when trh3 is 1.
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
                        mul = Int((2 * Rnd()) + 1)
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
                '--------------------------------------------
                If trd3 = 0 Then
                    ' Unmatched rows in the third form are blanked the same way as in the other
                    ' two forms.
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
                '---------------------------------------------------------
                If chiffremultiple = 1 Then
                    ' Prefix labels follow the same rule as in the first two forms.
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
        ' The counter rises once per successful drop, whichever mode attached, and compteur shows
        ' the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No anchor was in range in any mode, so the piece returns to triangle57_2's position.
            ' Its Enabled state is unchanged because no snap disabled it on this path.
            triangle57_5.Top = triangle57_2.Top
            triangle57_5.Left = triangle57_2.Left
        End If
    End Sub


#End Region


End Class
