' Handles the mouse release of the draggable piece triangle33_4. A right click swaps it for
' triangle33_5. Any other release tries to place it against pieces already placed in Panel1, in up
' to three ways: to the right of, to the left of, or below a neighbour. Each attempt snaps the
' piece to a 30-pixel horizontal or 53-pixel vertical offset from a disabled neighbour whose
' facing edge passes a colour test, then looks for two more touching neighbours at exact offsets.
' Colour and number lookups pass through the shared fields couleur1/couleur and
' chiffre/chiffreg/chiffred/chiffreb, so each input field is set right before its call and the
' result is read right after. A successful placement opens a calculseul form with one arithmetic
' row per touching edge and raises the placement counter, while a colour clash or an overlap sends
' the piece back to triangle33_1's position.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Shared flags drive the whole handler. trg1, trg2 and trg3 record which attempt snapped the
    ''' piece. The trd and trh flags of that attempt record its second and third touching
    ''' neighbours, and the chiffre2x, chiffre3x and chiffre4x fields carry the neighbour edge
    ''' values into the calculation form.
    ''' </summary>
    Private Sub triangle33_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle33_4.MouseUpEvent
        ' The right-button branch returns, so the placement checks below do not run for triangle33_4
        ' after the swap. 1 is the left button and 2 the right in the ActiveX mouse convention.
        If (e.button = 2) Then
            ' triangle33_5 keeps whatever position it already has. This branch only toggles
            ' visibility and does not copy coordinates across.
            triangle33_4.Visible = False
            triangle33_5.Visible = True
            ' Bringing the shown piece to the front of the z-order keeps it from being drawn under
            ' overlapping panel controls.
            triangle33_5.BringToFront()
            Return
        End If
        ' Only a left release clears _mouseDown. A release of any button other than 1 or 2 skips
        ' this but still falls through to the placement checks below.
        If (e.button = 1) Then
            _mouseDown = False
        End If
        ' All nine flags are reset on every release, so nothing from a previous drop leaks into
        ' this one. Each group of three belongs to one placement attempt: the first flag of the
        ' group marks the snap, and the other two decide which optional rows of the calculation
        ' form are filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own edge values, fixed for triangle33_4. chiffre1g is paired with
        ' the d value of a neighbour on its left, chiffre1d with the g value of a neighbour on its
        ' right, and chiffre1h with the b value of a neighbour directly above.
        chiffre1g = 6
        chiffre1d = 9
        chiffre1h = 9

        ' First attempt: the piece goes to the right of a placed neighbour. The name loop builds
        ' triangle1_1 through triangle61_5 using only odd second indices. For each name it scans
        ' Panel1.Controls for a control of that name, and names with no matching control are
        ' skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Only direct children of Panel1 are examined, so a piece held in any other
                ' container is never seen as a neighbour.
                For Each ctrl In Panel1.Controls
                    If (ctrl.Name = triangle) Then
                        ' Only disabled controls count as placed pieces. The drop must also be
                        ' above socle1.Top minus one triangle height, and a drop lower than that
                        ' skips every first-pass snap.
                        If ctrl.Enabled = False And triangle33_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the eight letters of "triangle" and keeps
                            ' the index suffix, so triangle12_3 gives "coul12_3d". The code sets
                            ' couleur1, calls couleur_triangle, then tests couleur, and the order
                            ' of these three steps must be kept.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is ±10 pixels on each axis around the spot one
                            ' 30-pixel step right of the neighbour. Example: with the neighbour at
                            ' Top 100, Left 200, a drop at Top 106, Left 224 gives differences 6
                            ' and -6, so the piece snaps to Top 100, Left 230.
                            If triangle33_4.Top - ctrl.Top <= 10 And triangle33_4.Top - ctrl.Top >= -10 And triangle33_4.Left - (ctrl.Left + 30) <= 10 And triangle33_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' This edge accepts colour codes 3 or 4, and code 4 is accepted by
                                ' every edge test in this handler. A mismatch inside the window
                                ' sends the piece back to triangle33_1's position and ends the
                                ' handler.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre is built the same way as couleur1 and feeds
                                    ' chiffrage. The d value it leaves in chiffred is kept in
                                    ' chiffre2d for the first row of the calculation form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Disabling the snapped piece puts it in the same state the
                                    ' scans use to recognise placed neighbours. The loop keeps
                                    ' running after the snap, so later candidates are compared
                                    ' against this new position.
                                    triangle33_4.Top = ctrl.Top
                                    triangle33_4.Left = ctrl.Left + 30
                                    triangle33_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Moving the piece to triangle33_1's coordinates is the
                                    ' rejection used throughout. No form opens and the counter
                                    ' does not change.
                                    triangle33_4.Top = triangle33_1.Top
                                    triangle33_4.Left = triangle33_1.Left
                                    Return
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second neighbour check: after the snap the piece sits exactly on the grid, so an exact
        ' match on Top and on a Left 30 pixels further right finds a placed piece touching its
        ' other side. That piece is tested on its g edge with colours 1 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If (ctrl2.Name = triangle2) Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works only because both the piece and its
                                ' neighbours sit on the same 30-pixel and 53-pixel offsets. A
                                ' neighbour one pixel off the grid is ignored.
                                If ((triangle33_4.Left + 30) = ctrl2.Left) And (triangle33_4.Top = ctrl2.Top) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with chiffre1d in the second
                                        ' row, and trd1 turns that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle33_4.Top = triangle33_1.Top
                                        triangle33_4.Left = triangle33_1.Left
                                        ' After a snap the piece has to be re-enabled as well as
                                        ' moved, because the snap above disabled it. Otherwise it
                                        ' would keep counting as a placed piece.
                                        triangle33_4.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third neighbour check: a placed piece exactly 53 pixels above at the same Left, tested
        ' on its b edge with colours 2 or 4. Its value reaches the third row through chiffre4b and
        ' trh1.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If (ctrl3.Name = triangle3) Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: with the piece at Top 153, a neighbour at Top 100
                                ' matches because 153 - 53 = 100.
                                If triangle33_4.Top - 53 = ctrl3.Top And triangle33_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle33_4.Top = triangle33_1.Top
                                        triangle33_4.Left = triangle33_1.Left
                                        triangle33_4.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard for the piece's current position: any disabled control with an even second
        ' index at exactly the same Top and Left sends the piece back re-enabled. triangle33_4
        ' itself has an even index and is disabled after a snap, hence the name exclusion. The
        ' guard runs even when nothing snapped.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If (ctrl4.Name = triangle4) Then
                        If ctrl4.Enabled = False Then
                            If triangle33_4.Top = ctrl4.Top And triangle33_4.Left = ctrl4.Left And ctrl4.Name <> "triangle33_4" Then
                                triangle33_4.Enabled = True
                                triangle33_4.Top = triangle33_1.Top
                                triangle33_4.Left = triangle33_1.Left
                                triangle33_4.Enabled = True
                                Return
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Attempt one snapped and passed every check, so a new calculseul form is shown. Each row
        ' places a neighbour value and this piece's matching edge value around the sign chosen by
        ' operation, which takes the values 1 to 4.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            If operation = 1 Then
                ' Addition keeps a fixed order, with the neighbour's value first.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first so the row never calls for a negative
                ' result. Example: chiffre2d = 4 and chiffre1g = 6 give "6 - 4".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. Either operand order is therefore picked with equal odds, and Randomize
                ' reseeds from the system timer before each draw.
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
                ' Division puts the larger value first, like subtraction. The form receives only
                ' the operands and the sign, never a computed result.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' The second row is filled only when a right-hand neighbour was found. Its operands
            ' are chiffre3g and chiffre1d under the same four ordering rules.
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
            ' The third row pairs the neighbour above (chiffre4b) with this piece's chiffre1h.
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
            ' A row with no neighbour is blanked with "/" and its result box is disabled so
            ' nothing can be typed there.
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
            ' The total box is disabled only when both optional rows are missing. With just one of
            ' them present, the total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the operand labels of each filled row are prefixed with
            ' nombrechiffre and " x". Labels of blanked rows are left as they are.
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
        ' Second attempt, run only when attempt one did not snap: the piece goes to the left of a
        ' placed neighbour, which is tested on its g edge with colours 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) Then
                            If ctrl.Enabled = False And triangle33_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same ±10 window, centred 30 pixels left of the neighbour.
                                ' Example: with the neighbour at Top 100, Left 200, a drop at Top
                                ' 95, Left 178 gives -5 and 8, so the piece snaps to Top 100, Left
                                ' 170.
                                If triangle33_4.Top - ctrl.Top <= 10 And triangle33_4.Top - ctrl.Top >= -10 And triangle33_4.Left - (ctrl.Left - 30) <= 10 And triangle33_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle33_4.Top = ctrl.Top
                                        triangle33_4.Left = ctrl.Left - 30
                                        triangle33_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt, and this handler
                                        ' never reads it.
                                        gauche = 1
                                    Else
                                        triangle33_4.Top = triangle33_1.Top
                                        triangle33_4.Left = triangle33_1.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' The second neighbour for this attempt sits on the piece's other side, exactly 30
            ' pixels to the left. It is tested on its d edge, and its value goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The piece has already been snapped, so this exact comparison
                                    ' is against grid coordinates, as in attempt one.
                                    If (triangle33_4.Left - 30) = ctrl2.Left And triangle33_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle33_4.Top = triangle33_1.Top
                                            triangle33_4.Left = triangle33_1.Left
                                            triangle33_4.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The neighbour above is found with the same 53-pixel test as in attempt one and fills
            ' chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle33_4.Top - 53 = ctrl3.Top And triangle33_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            ' The piece is re-enabled here because the snap above
                                            ' disabled it.
                                            triangle33_4.Top = triangle33_1.Top
                                            triangle33_4.Left = triangle33_1.Left
                                            triangle33_4.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap guard is repeated for this attempt's position. It sits inside the trg1 =
            ' 0 branch, so it runs only when attempt one did not snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If ctrl4.Enabled = False Then
                                If triangle33_4.Top = ctrl4.Top And triangle33_4.Left = ctrl4.Left And ctrl4.Name <> "triangle33_4" Then
                                    triangle33_4.Enabled = True
                                    triangle33_4.Top = triangle33_1.Top
                                    triangle33_4.Left = triangle33_1.Left
                                    triangle33_4.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' calcul2 uses the same row layout as the first form but with mirrored pairs:
            ' chiffre2g with chiffre1d, chiffre3d with chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction and division put the larger operand first, and addition and
                    ' multiplication follow the same rules as the first form.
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

                ' The second row appears only when a left-hand neighbour was found through trd2.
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
                ' The third row appears only when a neighbour above was found through trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked and their result boxes disabled exactly as in the first
                ' form. The total box is disabled only when both rows are missing.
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
                ' The " x" prefixes again follow which rows are filled.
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
        ' Third attempt, run only when neither side snapped: the piece goes below a placed
        ' neighbour, whose b edge must carry colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) Then
                            If ctrl.Enabled = False And triangle33_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred 53 pixels below the neighbour. Example:
                                ' with the neighbour at Top 100, Left 200, a drop at Top 150, Left
                                ' 205 gives 150 - 100 - 53 = -3 and 5, so the piece snaps to Top
                                ' 153, Left 200.
                                If triangle33_4.Top - ctrl.Top - 53 <= 10 And triangle33_4.Top - ctrl.Top - 53 >= -10 And triangle33_4.Left - ctrl.Left <= 10 And triangle33_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snapped piece lands exactly one 53-pixel row below
                                        ' the neighbour, which the exact side checks that follow
                                        ' rely on.
                                        triangle33_4.Top = ctrl.Top + 53
                                        triangle33_4.Left = ctrl.Left
                                        triangle33_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle33_4.Top = triangle33_1.Top
                                        triangle33_4.Left = triangle33_1.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' From the lower position, a neighbour exactly 30 pixels to the left is tested on its
            ' d edge, and its value goes into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle33_4.Left - 30) = ctrl2.Left And triangle33_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle33_4.Top = triangle33_1.Top
                                            triangle33_4.Left = triangle33_1.Left
                                            triangle33_4.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            'triangle gauche

            If trg3 = 1 Then
                ' A neighbour exactly 30 pixels to the right is tested on its g edge, stored in
                ' chiffre4g and flagged through trh3. In this attempt the third row therefore
                ' holds a side neighbour rather than one above.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle33_4.Left + 30) = ctrl3.Left And triangle33_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle33_4.Top = triangle33_1.Top
                                            triangle33_4.Left = triangle33_1.Left
                                            triangle33_4.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap guard for the lower position. It runs only when neither of the first two
            ' attempts snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If ctrl4.Enabled = False Then
                                If triangle33_4.Top = ctrl4.Top And triangle33_4.Left = ctrl4.Left And ctrl4.Name <> "triangle33_4" Then
                                    triangle33_4.Enabled = True
                                    triangle33_4.Top = triangle33_1.Top
                                    triangle33_4.Left = triangle33_1.Left
                                    triangle33_4.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' calcul3 pairs chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g with
            ' chiffre1d, each ordered by the same operation rules.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"
                End If

                ' The second row appears only when trd3 marks a left-hand neighbour.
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
                ' The third row uses the right-hand neighbour's chiffre4g against this piece's
                ' chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and their result boxes disabled as in the other two
                ' forms, and the total is disabled only when both rows are missing.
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
                ' The " x" prefixes follow which rows of this form are filled.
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


        ' No attempt snapped, so the piece only moves back to triangle33_1's position. Enabled is
        ' left untouched because no snap disabled it on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle33_4.Top = triangle33_1.Top
            triangle33_4.Left = triangle33_1.Left
        End If
        ' The counter rises once per successful placement, whichever attempt made it. Every early
        ' Return above skips this, so rejected drops are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
