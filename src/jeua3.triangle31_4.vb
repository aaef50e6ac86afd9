' Implements the drop behaviour of the draggable piece triangle31_4 inside Panel1. A right-button
' release swaps it for triangle31_5. Any other release tries three ways to attach it to an already
' placed odd-suffixed triangle, in a fixed order: to the right of it, to the left of it, then
' below it. The first attempt that snaps also checks the two other neighbouring sides, and a
' second rule rejects a drop onto an occupied slot. A successful drop opens a calculseul form
' filled with number pairs for the current operation and increments the on-screen counter. A
' rejected or unmatched drop sends the piece back to the position of triangle31_1.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' The handler keeps its state in class-level fields, not locals: the tr flags, the chiffre
    ''' values, couleur1, couleur, chiffre and the loop name strings. Because of this, each helper
    ''' it calls (couleur_triangle, chiffrage) communicates only through those fields, and the order
    ''' of assignment before each call matters.
    ''' </summary>
    Private Sub triangle31_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle31_4.MouseUpEvent
        ' Button 2 is the right button. It swaps visibility to triangle31_5, and the handler leaves
        ' afterwards.
        If e.button = 2 Then
            triangle31_4.Visible = False
            triangle31_5.Visible = True
            ' BringToFront moves triangle31_5 to the top of the panel's z-order, so it is drawn
            ' over any control that overlaps the same spot.
            triangle31_5.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. Any other non-right button still runs the full
        ' placement logic below but leaves that flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Each attempt has its own flag triple. trgN records that the piece snapped onto a target,
        ' and trdN and trhN record that the two extra sides also matched. All nine start at zero
        ' so that a previous drop's results cannot leak into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The piece's own three side values are fixed here as g = 2, d = 2, h = 8. In every number
        ' pair built later, one of these is combined with the value read from the touching
        ' neighbour.
        chiffre1g = 2
        chiffre1d = 2
        chiffre1h = 8
        ' First attempt: attach to the right of a target. a runs from 1 to 61 and b takes 1, 3 and
        ' 5, giving 183 candidate names. Each name costs a full pass over Panel1.Controls, and
        ' names with no matching control simply produce no hit.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls are considered, because this handler disables a
                        ' piece when it snaps it into place. The Top test accepts targets only
                        ' while the piece sits higher than socle1.Top minus the height of
                        ' triangle1_1. This test reads the piece's current Top, which may already
                        ' have been changed by a snap earlier in the same loop.
                        If ctrl.Enabled = False And triangle31_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 strips the eight letters of "triangle", so
                            ' "triangle12_3" becomes "coul12_3d". The length of 12 only needs to
                            ' cover the longest suffix, such as "61_5". couleur_triangle is called
                            ' for every disabled candidate, even one that is not near the piece.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The test is a tolerance box of plus or minus 10 px around the slot
                            ' 30 px right of the target. For example, target Top 200 and Left 100
                            ' with the piece at Top 207 and Left 128 gives 207 − 200 = 7 and 128 −
                            ' 130 = −2, so the piece matches.
                            If triangle31_4.Top - ctrl.Top <= 10 And triangle31_4.Top - ctrl.Top >= -10 And triangle31_4.Left - (ctrl.Left + 30) <= 10 And triangle31_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side only couleur 3 or 4 is accepted. Value 4 is
                                ' accepted on every side in this handler, while 1, 2 and 3 each
                                ' belong to one side.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffre must hold the same coul name before chiffrage runs,
                                    ' and the result is then read from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping sets exact coordinates. In the example above the
                                    ' piece moves to Top 200 and Left 130, and the later neighbour
                                    ' and overlap checks rely on exact equality with these values.
                                    triangle31_4.Top = ctrl.Top
                                    triangle31_4.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, so later drops of
                                    ' other pieces can find it in their own disabled-control
                                    ' scans.
                                    triangle31_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A touching target on the wrong side rejects the drop. The
                                    ' piece returns to triangle31_1's position, and Exit Sub skips
                                    ' the form and the counter. Enabled is not reset here.
                                    triangle31_4.Top = triangle31_1.Top
                                    triangle31_4.Left = triangle31_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The neighbour checks run only after a snap, because they compare against the snapped
        ' coordinates.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' The right-hand neighbour must sit exactly 30 px further right at
                                ' the same Top. After the snap to Left 130 and Top 200, that means
                                ' a control at Left 160 and Top 200.
                                If triangle31_4.Left + 30 = ctrl2.Left And triangle31_4.Top = ctrl2.Top Then
                                    ' The neighbour's g side must show couleur 2 or 4. Its value
                                    ' becomes chiffre3g, which pairs with the piece's own d value.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Here the piece was already disabled by the snap, so a
                                        ' rejection must re-enable it as well as move it back.
                                        ' Otherwise it would remain counted as placed at its home
                                        ' position.
                                        triangle31_4.Top = triangle31_1.Top
                                        triangle31_4.Left = triangle31_1.Left
                                        triangle31_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third check of the first attempt: a control exactly 53 px above the piece at the same
        ' Left. After a snap to Top 200 and Left 130, that means Top 147 and Left 130.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle31_4.Top - 53 = ctrl3.Top And triangle31_4.Left = ctrl3.Left Then
                                    ' The upper neighbour's b side must show couleur 1 or 4. Its
                                    ' value becomes chiffre4b, paired later with the piece's h
                                    ' value.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle31_4.Top = triangle31_1.Top
                                        triangle31_4.Left = triangle31_1.Left
                                        triangle31_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap rule: the suffixes 2, 4 and 6 form the group this piece belongs to. If any other
        ' disabled member of that group already occupies exactly the same Top and Left, the drop
        ' is refused. This scan runs whether or not the first attempt snapped.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from matching itself once it has been
                            ' disabled by its own snap.
                            If triangle31_4.Top = ctrl4.Top And triangle31_4.Left = ctrl4.Left And ctrl4.Name <> "triangle31_4" Then
                                triangle31_4.Enabled = True
                                triangle31_4.Top = triangle31_1.Top
                                triangle31_4.Left = triangle31_1.Left
                                ' The piece's home position is triangle31_1's Top and Left, the
                                ' same spot used by every rejection path in this handler.
                                triangle31_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' From here the first attempt's results are turned into an exercise. This happens only
        ' when the main side matched, even if both extra sides failed.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            ' Show is non-modal, so the handler continues and fills the fields of the already
            ' visible form.
            calculseul1.Show()
            ' operation selects the sign: 1 is +, 2 is −, 3 is x and 4 is :. Any other value
            ' leaves the first row's numbers and sign unset.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For − and : the value that compares greater is placed first. For example, with
                ' chiffre2d = 5 and chiffre1g = 2 the row reads 5 − 2.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. For instance,
                ' 0.3 gives Int(1.6) = 1 and 0.7 gives Int(2.4) = 2. This picks a random operand
                ' order for multiplication.
                Randomize()
                mul = Int(2 * Rnd() + 1)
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
            ' The second row pairs the right neighbour's g value with the piece's d value, and it
            ' is filled only when that neighbour matched.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' The third row pairs the upper neighbour's b value with the piece's h value (8).
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If
            ' A row whose neighbour did not match shows "/" in all its boxes, and its result box
            ' is disabled.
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
            ' The total box is disabled only when both extra rows are empty, leaving a single-pair
            ' exercise.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used operand gets a multiplier label built from
            ' nombrechiffre. Labels for the empty rows are left untouched.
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

        ' Second attempt, tried only when the first did not snap: attach the piece to the left of
        ' a target. This time the target's g side is read instead of its d side.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle31_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The tolerance box is centred 30 px left of the target. For
                                ' example, target Left 100 and Top 200 with the piece at Left 75
                                ' and Top 195 gives 75 − 70 = 5 and −5, so the piece matches and
                                ' snaps to Left 70.
                                If triangle31_4.Top - ctrl.Top <= 10 And triangle31_4.Top - ctrl.Top >= -10 And triangle31_4.Left - (ctrl.Left - 30) <= 10 And triangle31_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle31_4.Top = ctrl.Top
                                        triangle31_4.Left = ctrl.Left - 30
                                        triangle31_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and is never
                                        ' cleared in this handler.
                                        gauche = 1
                                    Else
                                        triangle31_4.Top = triangle31_1.Top
                                        triangle31_4.Left = triangle31_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a left snap, the extra side is a control exactly 30 px further left whose d
            ' side must show couleur 3 or 4. That value pairs with the piece's g value.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle31_4.Left - 30 = ctrl2.Left And triangle31_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle31_4.Top = triangle31_1.Top
                                            triangle31_4.Left = triangle31_1.Left
                                            triangle31_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The upper check is the same as in the first attempt: exactly 53 px above at the same
            ' Left, with the b side showing couleur 1 or 4. It writes the same chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle31_4.Top - 53 = ctrl3.Top And triangle31_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle31_4.Top = triangle31_1.Top
                                            triangle31_4.Left = triangle31_1.Left
                                            triangle31_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap rule is repeated against the position reached by this attempt.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle31_4.Top = ctrl4.Top And triangle31_4.Left = ctrl4.Left And ctrl4.Name <> "triangle31_4" Then
                                    triangle31_4.Enabled = True
                                    triangle31_4.Top = triangle31_1.Top
                                    triangle31_4.Left = triangle31_1.Left
                                    triangle31_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for the second attempt pairs chiffre2g with the piece's d value, chiffre3d
            ' with its g value, and chiffre4b with its h value. The operation rules are the same
            ' as for the first form.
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
                    mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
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
        ' Third attempt, tried only when neither side attachment snapped: place the piece directly
        ' below a target, reading the target's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle31_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The piece is expected 53 px lower at the same Left, within plus
                                ' or minus 10 px. For example, target Top 200 and Left 100 with
                                ' the piece at Top 250 and Left 104 gives 250 − 200 − 53 = −3 and
                                ' 4, so it snaps to Top 253 and Left 100.
                                If triangle31_4.Top - ctrl.Top - 53 <= 10 And triangle31_4.Top - ctrl.Top - 53 >= -10 And triangle31_4.Left - ctrl.Left <= 10 And triangle31_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Top is snapped to exactly 53 px below the target, so the
                                        ' side checks that follow can use exact equality at that
                                        ' height.
                                        triangle31_4.Top = ctrl.Top + 53
                                        triangle31_4.Left = ctrl.Left
                                        triangle31_4.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle31_4.Top = triangle31_1.Top
                                        triangle31_4.Left = triangle31_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The left extra side needs a control exactly 30 px further left whose d side shows
            ' couleur 3 or 4. The value goes to chiffre3d and pairs with the piece's g value.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle31_4.Left - 30 = ctrl2.Left And triangle31_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle31_4.Top = triangle31_1.Top
                                            triangle31_4.Left = triangle31_1.Left
                                            triangle31_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right extra side needs a control exactly 30 px further right whose g side shows
            ' couleur 2 or 4. The value goes to chiffre4g and pairs with the piece's d value.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle31_4.Left + 30 = ctrl3.Left And triangle31_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle31_4.Top = triangle31_1.Top
                                            triangle31_4.Left = triangle31_1.Left
                                            triangle31_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap rule is applied a third time, at the position below the target.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle31_4.Top = ctrl4.Top And triangle31_4.Left = ctrl4.Left And ctrl4.Name <> "triangle31_4" Then
                                    triangle31_4.Enabled = True
                                    triangle31_4.Top = triangle31_1.Top
                                    triangle31_4.Left = triangle31_1.Left
                                    triangle31_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for the third attempt pairs chiffre2b with the piece's h value, chiffre3d
            ' with its g value, and chiffre4g with its d value.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If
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
                        mul = Int(2 * Rnd() + 1)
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
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If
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
        ' If no attempt snapped, the piece returns home. It was never disabled, so Enabled needs
        ' no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle31_4.Top = triangle31_1.Top
            triangle31_4.Left = triangle31_1.Left
        End If
        ' The counter rises by one per successful drop, even when both extra sides failed.
        ' Rejections never reach this line because they leave through Exit Sub.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
