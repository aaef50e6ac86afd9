' Lets the player drop the triangle59_3 piece against a piece already on the board and, when the
' touching sides are allowed to meet, opens a Calculseul exercise built from the numbers on those
' sides. A right click swaps the piece for triangle59_4 instead. On a left-button release the
' handler tries three placements in a fixed order: to the right of a placed piece, to its left,
' then on top of it. The first one that succeeds snaps the piece into place, disables it and
' checks its other neighbours. Shared form fields carry the matched side values from the chiffrage
' calls into the exercise form, and the trg/trd/trh flags carry which placement and neighbours
' were found. Any rejected side sends the piece back onto triangle59_2's position and ends the
' handler.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over triangle59_3, whichever button was used, so the
    ''' right-click branch must come first and leave before any placement logic runs.
    ''' </summary>
    Private Sub triangle59_3_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) _
        Handles triangle59_3.MouseUpEvent
        ' Button 2 is the right button: the piece is swapped for its companion control
        ' triangle59_4, brought to the front so it is not hidden behind other panel controls, and
        ' nothing is placed.
        If e.button = 2 Then
            triangle59_3.Visible = False
            triangle59_4.Visible = True
            triangle59_4.BringToFront()
            Exit Sub
        End If
        ' Button 1 is the left button; clearing _mouseDown ends the drag state used while moving,
        ' and the placement checks below still run.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags are reset on each release because they are form-level and would otherwise
        ' keep the previous drop's results; trgN marks that placement N (1 right of, 2 left of, 3
        ' above a placed piece) succeeded, trdN and trhN mark that a side or lower neighbour was
        ' also matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The three numbers printed on this piece's own sides: 9 on the left (g), 1 on the right
        ' (d) and 3 on the bottom (b); each exercise row pairs one of them with the neighbour's
        ' touching side.
        chiffre1g = 9
        chiffre1d = 1
        chiffre1b = 3
        ' First placement attempt: look for a placed piece that triangle59_3 was dropped just to
        ' the right of; only controls whose suffix is 2, 4 or 6 are scanned as anchors, across
        ' indices 1 to 61.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each candidate name is matched by a linear pass over Panel1.Controls, so a name
                ' with no matching control is simply never found and costs only the scan.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled controls are treated as pieces already placed; the height test
                        ' accepts only anchors at least one triangle1_1 height above socle1's top.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so for
                            ' "triangle12_4" the key becomes "coul12_4d", naming that piece's
                            ' right side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called after couleur1 is set, and couleur is
                            ' read right after, so the key must be assigned first on every call.
                            couleur_triangle()
                            ' Snap tolerance of 10 pixels each way around the slot 30 pixels right
                            ' of the anchor: with the anchor at Left 200 and Top 100, a drop at
                            ' Left 236, Top 95 gives differences 6 and -5, so it snaps to Left
                            ' 230, Top 100.
                            If triangle59_3.Top - ctrl.Top <= 10 And triangle59_3.Top - ctrl.Top >= -10 And triangle59_3.Left - (ctrl.Left + 30) <= 10 And triangle59_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 2 and 4 allow a piece to sit against an
                                ' anchor's right side; any other colour rejects the drop outright.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called after chiffre holds the side key and its
                                    ' result is read from chiffred straight away, so the value
                                    ' must be copied before the next call overwrites it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle59_3.Top = ctrl.Top
                                    triangle59_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which the neighbour
                                    ' scans below and any later drop rely on; the outer loop keeps
                                    ' running after a snap, so later anchors are tested against
                                    ' the new position.
                                    triangle59_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected side: the piece goes back onto triangle59_2's
                                    ' position and the handler ends, so no exercise is shown and
                                    ' the counter is not incremented.
                                    triangle59_3.Top = triangle59_2.Top
                                    triangle59_3.Left = triangle59_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right neighbour check, done only after a snap: a placed piece whose left side touches
        ' this one must sit exactly 30 pixels to the right at the same Top, since the snapped
        ' position is exact.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The "g" key names the neighbour's left side, which is the side
                                ' that touches this piece's right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle59_3.Left + 30) = ctrl2.Left And triangle59_3.Top = ctrl2.Top Then
                                    ' A left side accepts any of the colour codes 1 to 4; other
                                    ' values reject the whole drop even though the piece already
                                    ' snapped.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle59_3.Top = triangle59_2.Top
                                        triangle59_3.Left = triangle59_2.Left
                                        ' The snap disabled the piece, so it must be enabled again
                                        ' here or it would stay marked as placed at triangle59_2's
                                        ' position.
                                        triangle59_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Lower neighbour check: a placed piece exactly 53 pixels below at the same Left; its top
        ' side ("h") must carry colour 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle59_3.Top + 53) = ctrl3.Top And triangle59_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' The neighbour's top value goes into chiffre4h, which all
                                        ' three placements use for the third exercise row.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle59_3.Top = triangle59_2.Top
                                        triangle59_3.Left = triangle59_2.Left
                                        triangle59_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over the pieces whose suffix is 1, 3 or 5: if a placed one sits at exactly
        ' this position the drop is undone; triangle59_3 has suffix 3, so its own name is excluded
        ' to keep it from matching itself after it was disabled.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle59_3.Top = ctrl4.Top And triangle59_3.Left = ctrl4.Left And ctrl4.Name <> "triangle59_3" Then
                                triangle59_3.Enabled = True
                                triangle59_3.Top = triangle59_2.Top
                                triangle59_3.Left = triangle59_2.Left
                                triangle59_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The first placement succeeded and every side checked passed, so an exercise form is
        ' built; each placement creates its own new Calculseul instance.
        If trg1 = 1 Then
            Dim calculseul1 = New Calculseul
            calculseul1.Show()
            ' The timer is started and valide is set to "1" in the same step that shows the
            ' exercise, once per successful placement.
            Timer2.Enabled = True
            valide.Text = "1"
            ' Operation 1 is addition: the anchor's right-side value comes first and this piece's
            ' left value (9) second, with no reordering.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first so the operand order follows the
                ' comparison; with a neighbour value of 4 against 9, the else branch writes 9
                ' first and 4 second.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication shuffles operand order at random; Randomize reseeds the generator
                ' from the system timer before each draw.
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int gives 1 or 2 with roughly equal odds.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' Second row, filled only when a right neighbour was matched: the neighbour's left
            ' value against this piece's right value (1).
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' Third row, filled only when a lower neighbour was matched: the neighbour's top value
            ' against this piece's bottom value (3).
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' Rows with no matching neighbour show "/" in both operands and the answer box, and
            ' the answer box is disabled so it cannot be filled in.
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
            ' With only the first row in use, the total box is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of every filled row is prefixed with
            ' nombrechiffre followed by " x"; rows left as "/" keep their labels untouched.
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
        ' Second placement attempt, reached only when the first found no anchor: look for a placed
        ' piece that triangle59_3 was dropped just to the left of.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's left side ("g") is what touches this piece's right
                                ' side in this placement.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10-pixel tolerance, now around the slot 30 pixels left of
                                ' the anchor: with the anchor at Left 200, a drop at Left 164
                                ' gives a difference of -6 and snaps to Left 170.
                                If triangle59_3.Top - ctrl.Top <= 10 And triangle59_3.Top - ctrl.Top >= -10 And triangle59_3.Left - (ctrl.Left - 30) <= 10 And triangle59_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle59_3.Top = ctrl.Top
                                        triangle59_3.Left = ctrl.Left - 30
                                        triangle59_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this placement, recording that the
                                        ' piece was attached on an anchor's left.
                                        gauche = 1
                                    Else
                                        triangle59_3.Top = triangle59_2.Top
                                        triangle59_3.Left = triangle59_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour check: a placed piece exactly 30 pixels further left at the same Top,
            ' whose right side ("d") must carry colour 2 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle59_3.Left - 30 = ctrl2.Left And triangle59_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' The left neighbour's right value goes into
                                            ' chiffre3d, later paired with this piece's left
                                            ' value.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle59_3.Top = triangle59_2.Top
                                            triangle59_3.Left = triangle59_2.Left
                                            ' Re-enabled because the snap above disabled it, as in
                                            ' the first placement.
                                            triangle59_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Lower neighbour check, identical to the first placement's: exactly 53 pixels below,
            ' colour 3 or 4 on its top side.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle59_3.Top + 53 = ctrl3.Top And triangle59_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle59_3.Top = triangle59_2.Top
                                            triangle59_3.Left = triangle59_2.Left
                                            triangle59_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap check is repeated after this placement, since the piece now sits at
            ' a new snapped position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle59_3.Top = ctrl4.Top And triangle59_3.Left = ctrl4.Left And ctrl4.Name <> "triangle59_3" Then
                                    triangle59_3.Enabled = True
                                    triangle59_3.Top = triangle59_2.Top
                                    triangle59_3.Left = triangle59_2.Left
                                    triangle59_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Exercise form for the second placement, with the same timer and valide updates as
            ' the first.
            If trg2 = 1 Then
                Dim calculseul2 = New Calculseul
                calculseul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' Here the anchor's left value pairs with this piece's right value (1), because
                ' those are the sides that touch.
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
                    mul = Int((2 * Rnd()) + 1)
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
                ' Second row pairs the left neighbour's right value with this piece's left value
                ' (9).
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Third row is built from the lower neighbour exactly as in the first placement.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Unmatched rows and the total get the same "/" placeholders and disabled answer
                ' boxes as before.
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
                ' Multiplier labels follow the same rule, keyed on trd2 and trh2.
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
        ' Third placement attempt, reached only when neither side placement found an anchor: look
        ' for a placed piece that triangle59_3 was dropped on top of.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's top side ("h") touches this piece's bottom side in
                                ' this placement.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The target slot is 53 pixels above the anchor: with the anchor
                                ' at Top 300, a drop at Top 250 gives 250 - 300 + 53 = 3, within
                                ' the 10-pixel tolerance, so the piece snaps to Top 247 at the
                                ' anchor's Left.
                                If triangle59_3.Top - ctrl.Top + 53 <= 10 And triangle59_3.Top - ctrl.Top + 53 >= -10 And triangle59_3.Left - ctrl.Left <= 10 And triangle59_3.Left - ctrl.Left >= -10 Then
                                    ' As with lower neighbours in the other placements, only
                                    ' colour codes 3 and 4 allow contact on a top side.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle59_3.Top = ctrl.Top - 53
                                        triangle59_3.Left = ctrl.Left
                                        triangle59_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle59_3.Top = triangle59_2.Top
                                        triangle59_3.Left = triangle59_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour check at the snapped position: exactly 30 pixels left, same Top, with
            ' colour 2 or 4 on its right side.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle59_3.Left - 30 = ctrl2.Left And triangle59_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle59_3.Top = triangle59_2.Top
                                            triangle59_3.Left = triangle59_2.Left
                                            triangle59_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right neighbour check: exactly 30 pixels right, same Top, with any colour from 1 to
            ' 4 on its left side; a match here also sets trd3 and stores its value in chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle59_3.Left + 30 = ctrl3.Left And triangle59_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle59_3.Top = triangle59_2.Top
                                            triangle59_3.Left = triangle59_2.Left
                                            triangle59_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap check repeated for the third placement's snapped position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle59_3.Top = ctrl4.Top And triangle59_3.Left = ctrl4.Left And ctrl4.Name <> "triangle59_3" Then
                                    triangle59_3.Enabled = True
                                    triangle59_3.Top = triangle59_2.Top
                                    triangle59_3.Left = triangle59_2.Left
                                    triangle59_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Exercise form for the third placement; its first row pairs the anchor's top value
            ' with this piece's bottom value (3).
            If trg3 = 1 Then
                Dim calculseul3 = New Calculseul
                calculseul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Same larger-first ordering for subtraction, here between the anchor's top
                    ' value and 3.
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
                    mul = Int((2 * Rnd()) + 1)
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
                ' When trd3 is set, the second row pairs chiffre3d with this piece's left value
                ' (9).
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
                        mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' The same "/" placeholders and disabled boxes mark rows without a matched
                ' neighbour.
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
                ' Multiplier labels are set as in the other placements, keyed on trd3 and trh3.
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
        ' Reached only when no check rejected the drop; the placement counter goes up once per
        ' successful drop and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor was found in any of the three placements, so the piece is moved back onto
        ' triangle59_2's position; it was never disabled, so Enabled needs no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle59_3.Top = triangle59_2.Top
            triangle59_3.Left = triangle59_2.Left
        End If
    End Sub
End Class
