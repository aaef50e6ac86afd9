' Handles the mouse release of the draggable piece triangle5_3: it either swaps the piece for
' triangle5_4 on a right-click, or tries to drop it next to an already placed piece and then opens
' a calculseul form. Placement is tried in a fixed order: right of an anchor, then left of an
' anchor, then above an anchor. Only the first mode that finds an anchor builds its form. Each
' mode reads the touching edges of the neighbouring pieces and pairs their numbers with this
' piece's own three edge numbers. Each pair becomes one arithmetic line whose operator comes from
' the shared operation value. Edge colours and numbers are read through couleur_triangle and
' chiffrage, which take a name in couleur1 or chiffre and leave their answer in shared form
' fields. Disabled pieces count as placed, and a rejected drop puts the piece back at
' triangle5_2's position.
Partial Public Class jeua2
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The method returns early in three ways: after a right-click, when a touching edge has an
    ''' incompatible colour, or when the target cell already holds another placed odd-numbered
    ''' piece. Only a full pass reaches the form-building code and the counter update at the end.
    ''' </summary>
    Private Sub triangle5_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle5_3.MouseUpEvent
        ' Each variable is used by one placement mode only, so at most one of these forms is
        ' created per release.
        Dim calcul1 As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul

        ' A right-click swaps in triangle5_4, showing it and bringing it to the front. The placement
        ' code below does not run for triangle5_3.
        If e.button = 2 Then
            triangle5_3.Visible = False
            triangle5_4.Visible = True
            triangle5_4.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears the drag flag; any other button value leaves
        ' _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are reset on every release because they record what this release found. trgN
        ' marks that mode N found an anchor, trdN a side neighbour and trhN a vertical neighbour.
        ' N is 1 for right-of, 2 for left-of and 3 for above.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own edge numbers: g for its left edge, d for its right edge and b for its
        ' bottom. Each one is paired with the number on the edge of a neighbour that touches it.
        chiffre1g = 7
        chiffre1d = 8
        chiffre1b = 6

        ' The first mode treats every disabled even-numbered piece as a possible left-hand anchor
        ' and tries to snap triangle5_3 to its right. The names triangle1_2 to triangle61_6 give
        ' 183 candidates, each matched by name against every control in Panel1.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only pieces that are already placed (disabled) and whose top lies above
                        ' socle1's top minus one piece height can serve as an anchor.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 removes the eight letters of "triangle". For
                            ' example, "triangle12_4" gives "12_4", so couleur1 becomes
                            ' "coul12_4d", which names the anchor's right edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snapping uses a tolerance of ten pixels on each axis. For example,
                            ' with an anchor at Left 100 and Top 200, the target is Left 130, Top
                            ' 200. A drop at Left 137, Top 195 gives offsets of 7 and -5 and
                            ' snaps, while a drop at Left 141 gives 11 and does not.
                            If (triangle5_3.Top - ctrl.Top) <= 10 And (triangle5_3.Top - ctrl.Top) >= -10 And (triangle5_3.Left - (ctrl.Left + 30)) <= 10 And (triangle5_3.Left - (ctrl.Left + 30)) >= -10 Then
                                ' The anchor's right edge must have colour 1 or colour 4. Colour 4
                                ' is accepted by every one of the edge checks in this method.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage reads the name in chiffre and leaves the
                                    ' right-edge number in chiffred. It is copied at once because
                                    ' later calls overwrite that shared field.
                                    chiffre2d = chiffred
                                    ' The scan keeps going after a snap, so any later anchor is
                                    ' tested against the new, exact position.
                                    triangle5_3.Top = ctrl.Top
                                    triangle5_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. Every scan in this
                                    ' method, including the scans run by other pieces' handlers
                                    ' that read the same Enabled state, treats disabled pieces as
                                    ' placed.
                                    triangle5_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A nearby anchor with the wrong colour rejects the whole drop
                                    ' at once, even if another anchor further along would have
                                    ' matched.
                                    triangle5_3.Top = triangle5_2.Top
                                    triangle5_3.Left = triangle5_2.Left
                                    : Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next
        Next

        If trg1 = 1 Then
            ' After snapping, this looks for a placed piece directly to the right, one piece width
            ' of 30 pixels away. That piece's left edge must then match this piece's right edge.
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is enough here because the snap above set both
                                ' coordinates from the anchor's own values.
                                If (triangle5_3.Left + 30) = ctrl2.Left And triangle5_3.Top = ctrl2.Top Then
                                    ' The left edge of the right-hand neighbour must have colour 2
                                    ' or colour 4 to touch this piece.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Here the piece was already snapped and disabled, so it
                                        ' has to be re-enabled as well as moved back. Otherwise it
                                        ' would stay marked as placed.
                                        triangle5_3.Top = triangle5_2.Top
                                        triangle5_3.Left = triangle5_2.Left
                                        triangle5_3.Enabled = True
                                        : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2

                Next d
            Next c
        End If

        If trg1 = 1 Then
            ' This looks for a placed piece 53 pixels lower in the same column. That piece's "h"
            ' edge faces this piece's bottom edge, and its number is paired with chiffre1b.
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' 53 is the vertical step between rows that this handler uses. The
                                ' above-anchor mode further down uses the same step.
                                If (triangle5_3.Top + 53) = ctrl3.Top And triangle5_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle5_3.Top = triangle5_2.Top
                                        triangle5_3.Left = triangle5_2.Left
                                        triangle5_3.Enabled = True
                                        : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        ' Cell occupancy check. If another placed odd-numbered piece (names ending in _1, _3 or
        ' _5) sits at exactly this position, the drop is undone. The check is done by name so that
        ' triangle5_3 does not block itself. It runs whether or not the first mode snapped.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle5_3.Top = ctrl4.Top And triangle5_3.Left = ctrl4.Left And ctrl4.Name <> "triangle5_3" Then
                                triangle5_3.Enabled = True
                                triangle5_3.Top = triangle5_2.Top
                                triangle5_3.Left = triangle5_2.Left
                                triangle5_3.Enabled = True
                                : Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4

            Next i
        Next h

        If trg1 = 1 Then

            ' The form is shown first and then filled, so its fields are written while it is
            ' already open.
            calcul1 = New calculseul
            calcul1.Show()

            ' Row 1 pairs the anchor's right-edge number with this piece's left-edge number (7).
            ' For addition they are shown in that fixed order.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number is shown first. For example, chiffre2d = 3
                ' against chiffre1g = 7 displays 7 - 3.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1. So 2 * Rnd() + 1 lies in
                ' [1, 3), and Int gives 1 or 2, which picks the operand order for multiplication
                ' at random.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, like subtraction.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right-hand neighbour was found. Its left-edge number is
            ' paired with this piece's right-edge number (8).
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
                    mul = Int(2 * Rnd() + 1)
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

            ' Row 3 is filled only when a neighbour was found below. Its "h" number is paired with
            ' this piece's bottom number (6).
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
                    mul = Int(2 * Rnd() + 1)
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

            ' A missing right-hand neighbour blanks row 2 with "/" and disables its result box, so
            ' only the rows that were found can be answered.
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

            ' The total is disabled only when both extra rows are missing, which leaves row 1 on
            ' its own.
            If trd1 = 0 And trh1 = 0 Then

                calcul1.total.Text = "/"
                calcul1.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each filled operand gets a "nombrechiffre x" prefix. Rows
            ' 2 and 3 get it only if they were filled.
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


        ' The second mode runs only when no right-of anchor was found. It snaps triangle5_3 to the
        ' left of a placed even-numbered piece, at the anchor's Left minus 30.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This uses the same ten-pixel window as the first mode, centred
                                ' on ctrl.Left - 30. For example, an anchor at Left 100 accepts a
                                ' drop at Left 62 to 80.
                                If (triangle5_3.Top - ctrl.Top) <= 10 And (triangle5_3.Top - ctrl.Top) >= -10 And (triangle5_3.Left - (ctrl.Left - 30)) <= 10 And (triangle5_3.Left - (ctrl.Left - 30)) >= -10 Then
                                    ' In this mode the anchor's left edge, tested with colours 2
                                    ' or 4, touches this piece's right edge.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' This anchor number is later paired with chiffre1d (8),
                                        ' not chiffre1g, because the anchor lies to the right.
                                        chiffre2g = chiffreg
                                        triangle5_3.Top = ctrl.Top
                                        triangle5_3.Left = ctrl.Left - 30
                                        triangle5_3.Enabled = False
                                        trg2 = 1

                                        ' gauche is set to 1 in this mode and is not set anywhere
                                        ' else in this method.
                                        gauche = 1
                                    Else
                                        triangle5_3.Top = triangle5_2.Top
                                        triangle5_3.Left = triangle5_2.Left
                                        : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next
            Next

            ' This looks for a placed piece one width to the left. Its right edge (colours 1 or 4)
            ' must meet this piece's left edge.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle5_3.Left - 30) = ctrl2.Left And triangle5_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle5_3.Top = triangle5_2.Top
                                            triangle5_3.Left = triangle5_2.Left
                                            triangle5_3.Enabled = True
                                            : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2

                    Next d
                Next c

            End If

            ' The test for a neighbour below is the same as in the first mode, and it writes to
            ' the same chiffre4h field.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle5_3.Top + 53) = ctrl3.Top And triangle5_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle5_3.Top = triangle5_2.Top
                                            triangle5_3.Left = triangle5_2.Left
                                            triangle5_3.Enabled = True
                                            : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f

            End If

            ' The cell occupancy check repeats for this mode and runs even when no left-of anchor
            ' was found.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle5_3.Top = ctrl4.Top And triangle5_3.Left = ctrl4.Left And ctrl4.Name <> "triangle5_3" Then
                                    triangle5_3.Enabled = True
                                    triangle5_3.Top = triangle5_2.Top
                                    triangle5_3.Left = triangle5_2.Left
                                    triangle5_3.Enabled = True
                                    : Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4

                Next i
            Next h

            ' The form is built the same way as calcul1. Row 1 is anchor against right edge, row 2
            ' is left neighbour against left edge, row 3 is below against bottom.
            If trg2 = 1 Then

                calcul2 = New calculseul
                calcul2.Show()

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first: chiffre2g = 9 against chiffre1d = 8 shows 9 - 8, while
                    ' chiffre2g = 2 shows 8 - 2.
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
                    mul = Int(2 * Rnd() + 1)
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

                ' Row 2 pairs the left neighbour's right-edge number with this piece's left-edge
                ' number (7).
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Row 3 pairs the number from the piece below with this piece's bottom number (6),
                ' as in the first mode.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' A missing left neighbour leaves row 2 blanked and disabled.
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

                ' The prefixes follow the same rule as for calcul1, and they track trd2 and trh2.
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


        ' The third mode runs only when neither side mode found an anchor. It snaps triangle5_3 53
        ' pixels above a placed even-numbered piece.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 centres the window on the cell above the anchor. For
                                ' example, an anchor at Top 200 and Left 100 accepts a drop at Top
                                ' 140 to 157 and Left 90 to 110, then snaps to Top 147.
                                If (triangle5_3.Top - ctrl.Top + 53) <= 10 And (triangle5_3.Top - ctrl.Top + 53) >= -10 And (triangle5_3.Left - ctrl.Left) <= 10 And (triangle5_3.Left - ctrl.Left) >= -10 Then
                                    ' The anchor's "h" edge, tested with colours 3 or 4, faces
                                    ' this piece's bottom edge, so its number is paired with
                                    ' chiffre1b.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The Top is set to the anchor minus the row step, which
                                        ' keeps the neighbour tests below exact.
                                        triangle5_3.Top = ctrl.Top - 53
                                        triangle5_3.Left = ctrl.Left
                                        triangle5_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle5_3.Top = triangle5_2.Top
                                        triangle5_3.Left = triangle5_2.Left
                                        : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next
            Next

            If trg3 = 1 Then

                ' After an above-snap, this looks for a placed piece one width to the left. Its
                ' right edge must have colour 1 or 4, and its number goes to chiffre3d.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle5_3.Left - 30) = ctrl2.Left And triangle5_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle5_3.Top = triangle5_2.Top
                                            triangle5_3.Left = triangle5_2.Left
                                            triangle5_3.Enabled = True
                                            : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c

            End If

            ' The right-hand side is checked too, with colours 2 or 4 on that piece's left edge. A
            ' match stores chiffre3g and sets the same trd3 flag as the left-hand check.
            If trg3 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle5_3.Left + 30) = ctrl3.Left And triangle5_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle5_3.Top = triangle5_2.Top
                                            triangle5_3.Left = triangle5_2.Left
                                            triangle5_3.Enabled = True
                                            : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f

            End If

            ' This is the last cell occupancy check. It runs before any calcul3 form is created.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle5_3.Top = ctrl4.Top And triangle5_3.Left = ctrl4.Left And ctrl4.Name <> "triangle5_3" Then
                                    triangle5_3.Enabled = True
                                    triangle5_3.Top = triangle5_2.Top
                                    triangle5_3.Left = triangle5_2.Left
                                    triangle5_3.Enabled = True
                                    : Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4

                Next i
            Next h

            ' The form is created only when the above-anchor snap succeeded.
            If trg3 = 1 Then

                calcul3 = New calculseul
                calcul3.Show()

                ' Row 1 pairs the number from the anchor below with this piece's bottom number
                ' (6), so the "b" value is used here rather than g or d.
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
                    mul = Int(2 * Rnd() + 1)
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

                ' Row 2 of calcul3 is written from chiffre3d and chiffre1g whenever trd3 is set,
                ' whichever side set it.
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
                        mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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

                ' With no side neighbour, row 2 is blanked and its result box is disabled.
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

                ' The total is disabled only when both rows 2 and 3 are marked as missing.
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

        ' No mode found an anchor, so the piece goes back to triangle5_2's position and stays
        ' enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle5_3.Top = triangle5_2.Top
            triangle5_3.Left = triangle5_2.Left

        End If


        ' The placed-piece counter rises once for each successful release, whichever mode placed
        ' the piece, and the new count is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
