' Handles the mouse release of the draggable triangle1_6 piece on the jeua4 form. It decides
' whether the piece snaps next to a piece already on the board and, if it does, opens a calculseul
' form built from the numbers on the touching sides. Three anchor positions are tried in turn: a
' placed neighbour 30 px to the left, then 30 px to the right, then 53 px above. Each search scans
' Panel1 for controls named triangle<n>_<odd> and checks colour codes through couleur_triangle and
' side numbers through chiffrage. Once anchored, the handler looks for more exact neighbours on
' the other sides, rejects the drop if an even-named placed piece already fills the spot, and
' fills up to three number pairs in the form. The shared fields operation, chiffremultiple and
' nombrechiffre shape that form, and compteurtriangle counts accepted placements.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs on every button release over triangle1_6, in this order: reset the flags, find an
    ''' anchor, look for extra neighbours, check for overlap, then show the form and count the
    ''' placement. Every rejection moves the piece back to triangle1_1's Top and Left and leaves
    ''' through Exit Sub, so no form is shown and compteurtriangle stays unchanged.
    ''' </summary>
    Private Sub triangle1_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle1_6.MouseUpEvent
        ' The placement checks below do not run after a right release.
        If e.button = 2 Then
            triangle1_6.Visible = False
            triangle1_1.Visible = True
            triangle1_1.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. Any other button except 2 leaves the flag as it is and
        ' still goes through the placement checks.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on each release. The three anchor branches below are chosen
        ' by which trg flag is still 0, so values left over from an earlier drop would pick the
        ' wrong branch or fill the wrong pairs.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers carried on this piece's g, d and h sides. Each one is paired in the form
        ' with the number read from the touching side of a neighbour, for example chiffre1g with
        ' chiffre2d when the neighbour sits 30 px to the left.
        chiffre1g = 5
        chiffre1d = 3
        chiffre1h = 6
        ' Anchor scan one: for each name from triangle1_1 to triangle61_5 with an odd suffix, the
        ' whole Panel1 control list is walked to find that name, which makes 183 passes over the
        ' panel. The scan does not stop at a match, so a later neighbour that is in range of the
        ' new position can snap the piece again and overwrite chiffre2d.
        For a = 1 To 61

            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece, because a successful
                        ' placement disables the piece. The Top test also requires the drop to be
                        ' at least one triangle1_1 height above socle1; otherwise no anchor is
                        ' found and the piece is sent back at the end.
                        If ctrl.Enabled = False And triangle1_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 skips the eight letters of "triangle" and keeps
                            ' the suffix. For example, triangle12_3 gives 12_3, so couleur1
                            ' becomes coul12_3d. A length of 12 just runs to the end of the short
                            ' suffix.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is tested right after this call, and couleur1 names which
                            ' side of the neighbour is meant.
                            couleur_triangle()

                            ' Accepts a drop up to 10 px away, in both directions, from the slot
                            ' at the neighbour's Left plus 30 and the neighbour's Top. Example:
                            ' with the neighbour at Left 100, Top 200, a drop at Left 137, Top 195
                            ' gives differences of 7 and -5, both in range, so the piece snaps to
                            ' Left 130, Top 200.
                            If (triangle1_6.Top - ctrl.Top <= 10) And (triangle1_6.Top - ctrl.Top >= -10) And (triangle1_6.Left - (ctrl.Left + 30) <= 10) And (triangle1_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' Colour codes 3 and 4 accept this side. Any other code on an
                                ' in-range neighbour rejects the whole drop at once, even if
                                ' another neighbour would have matched.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffre names the same side for chiffrage. The result is
                                    ' read back from chiffred and kept as the neighbour's number
                                    ' for the first pair.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle1_6.Top = ctrl.Top
                                    triangle1_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the same
                                    ' meaning Enabled = False has for the other pieces these scans
                                    ' look at.
                                    triangle1_6.Enabled = False
                                    trg1 = 1
                                Else

                                    ' Wrong colour on an in-range neighbour: the piece goes back
                                    ' to triangle1_1's spot and the handler stops before any form
                                    ' is built.
                                    triangle1_6.Top = triangle1_1.Top
                                    triangle1_6.Left = triangle1_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' Once anchored, look for a second placed piece exactly 30 px to the right. Exact equality
        ' is enough here because the piece now sits on snapped coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If (triangle1_6.Left + 30 = ctrl2.Left) And (triangle1_6.Top = ctrl2.Top) Then
                                    ' That neighbour's g side must have colour 1 or 4. Its number
                                    ' becomes chiffre3g for the second pair, and trd1 marks that
                                    ' pair as present.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A colour clash on this side undoes the placement. The
                                        ' piece is moved back and re-enabled, because the anchor
                                        ' step had already disabled it.
                                        triangle1_6.Top = triangle1_1.Top
                                        triangle1_6.Left = triangle1_1.Left
                                        triangle1_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third side: a placed piece 53 px above at the same Left. Its b side needs colour 2 or 4,
        ' its number goes to chiffre4b, and trh1 marks the third pair.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()
                                If (triangle1_6.Top - 53 = ctrl3.Top) And (triangle1_6.Left = ctrl3.Left) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle1_6.Top = triangle1_1.Top
                                        triangle1_6.Left = triangle1_1.Left
                                        triangle1_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard: a placed piece with an even suffix at exactly the snapped Top and Left
        ' means the slot is taken, so the drop is undone. This runs after the side checks, so
        ' their flags may already be set, but the form is never reached.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps triangle1_6 itself, now disabled and sitting on
                            ' its own coordinates, from counting as the occupant.
                            If (triangle1_6.Top = ctrl4.Top) And (triangle1_6.Left = ctrl4.Left) And ctrl4.Name <> "triangle1_6" Then
                                triangle1_6.Enabled = True
                                triangle1_6.Top = triangle1_1.Top
                                triangle1_6.Left = triangle1_1.Left
                                triangle1_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Builds the exercise only when scan one found the anchor. Each pair joins one neighbour
        ' number with one of this piece's fixed numbers.
        If trg1 = 1 Then
            Dim form As New calculseul
            form.Show()
            ' Operation 1 shows an addition in a fixed order, with the neighbour's number first.
            If operation = 1 Then
                form.chiffre1.Text = chiffre2d
                form.chiffre2.Text = chiffre1g
                form.signe1.Text = "+"
            ElseIf operation = 2 Then


                ' Subtraction puts the larger value first so the answer is not negative. With
                ' chiffre2d = 2 and chiffre1g = 5, the test 2 > 5 fails and the form shows 5 - 2.
                ' Equal values take the Else branch, which displays the same numbers.
                If chiffre2d > chiffre1g Then
                    form.chiffre1.Text = chiffre2d
                    form.chiffre2.Text = chiffre1g
                Else
                    form.chiffre1.Text = chiffre1g
                    form.chiffre2.Text = chiffre2d
                End If
                form.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal odds. For example, Rnd 0.7 gives 2.4, hence 2, and the piece's
                ' own number is shown first. Randomize reseeds from the system timer before each
                ' draw.
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    form.chiffre1.Text = chiffre2d
                    form.chiffre2.Text = chiffre1g
                Else
                    form.chiffre1.Text = chiffre1g
                    form.chiffre2.Text = chiffre2d
                End If
                form.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' Division also shows the larger value first. With chiffre2d = 8 and chiffre1g =
                ' 5, the form reads 8 : 5.
                If chiffre2d > chiffre1g Then
                    form.chiffre1.Text = chiffre2d
                    form.chiffre2.Text = chiffre1g
                Else
                    form.chiffre1.Text = chiffre1g
                    form.chiffre2.Text = chiffre2d
                End If
                form.signe1.Text = ":"
            End If

            ' Second pair, filled only when a right-hand neighbour was found. It follows the same
            ' four operation rules and pairs chiffre3g with the piece's chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    form.chiffre3.Text = chiffre3g
                    form.chiffre4.Text = chiffre1d
                    form.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        form.chiffre3.Text = chiffre3g
                        form.chiffre4.Text = chiffre1d
                    Else
                        form.chiffre3.Text = chiffre1d
                        form.chiffre4.Text = chiffre3g
                    End If
                    form.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        form.chiffre3.Text = chiffre3g
                        form.chiffre4.Text = chiffre1d
                    Else
                        form.chiffre3.Text = chiffre1d
                        form.chiffre4.Text = chiffre3g
                    End If
                    form.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        form.chiffre3.Text = chiffre3g
                        form.chiffre4.Text = chiffre1d
                    Else
                        form.chiffre3.Text = chiffre1d
                        form.chiffre4.Text = chiffre3g
                    End If
                    form.signe2.Text = ":"
                End If
            End If
            ' Third pair: the upper neighbour's chiffre4b with chiffre1h, under the same order
            ' rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    form.chiffre5.Text = chiffre4b
                    form.chiffre6.Text = chiffre1h
                    form.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        form.chiffre5.Text = chiffre4b
                        form.chiffre6.Text = chiffre1h
                    Else
                        form.chiffre5.Text = chiffre1h
                        form.chiffre6.Text = chiffre4b
                    End If
                    form.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        form.chiffre5.Text = chiffre4b
                        form.chiffre6.Text = chiffre1h
                    Else
                        form.chiffre5.Text = chiffre1h
                        form.chiffre6.Text = chiffre4b
                    End If
                    form.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        form.chiffre5.Text = chiffre4b
                        form.chiffre6.Text = chiffre1h
                    Else
                        form.chiffre5.Text = chiffre1h
                        form.chiffre6.Text = chiffre4b
                    End If
                    form.signe3.Text = ":"
                End If
            End If
            ' Missing pairs are blanked with / and their result boxes disabled, so the form only
            ' asks for the results that exist.
            If trd1 = 0 Then
                form.chiffre3.Text = "/"
                form.chiffre4.Text = "/"
                form.resultat2.Text = "/"
                form.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                form.chiffre5.Text = "/"
                form.chiffre6.Text = "/"
                form.resultat3.Text = "/"
                form.resultat3.Enabled = False
            End If
            ' When only the first pair exists, the total box is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                form.total.Text = "/"
                form.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m label of each shown number is set to nombrechiffre
            ' followed by " x"; for example, nombrechiffre 3 gives "3 x". The first pair's labels
            ' are always set, and the others only when their pair exists.
            If chiffremultiple = 1 Then
                form.m1.Text = nombrechiffre & " x"
                form.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    form.m3.Text = nombrechiffre & " x"
                    form.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    form.m5.Text = nombrechiffre & " x"
                    form.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Anchor scan two, tried only when scan one found nothing. The piece may sit 30 px to the
        ' left of a placed piece whose g side has colour 1 or 4.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle1_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' Same 10 px tolerance, now around the neighbour's Left minus 30.
                                ' Example: with the neighbour at Left 100, a drop at Left 65 gives
                                ' 65 - 70 = -5, so the piece snaps to Left 70.
                                If (triangle1_6.Top - ctrl.Top <= 10) And (triangle1_6.Top - ctrl.Top >= -10) And (triangle1_6.Left - (ctrl.Left - 30) <= 10) And (triangle1_6.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle1_6.Top = ctrl.Top
                                        triangle1_6.Left = ctrl.Left - 30
                                        triangle1_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this branch and is never
                                        ' cleared in this handler.
                                        gauche = 1
                                    Else

                                        triangle1_6.Top = triangle1_1.Top
                                        triangle1_6.Left = triangle1_1.Left
                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' Extra neighbour exactly 30 px to the left. Its d side needs colour 3 or 4, its
            ' number becomes chiffre3d, and trd2 marks the pair.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Exact coordinates again, since the piece has already snapped
                                    ' to the anchor.
                                    If (triangle1_6.Left - 30 = ctrl2.Left) And (triangle1_6.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle1_6.Top = triangle1_1.Top
                                            triangle1_6.Left = triangle1_1.Left
                                            triangle1_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Upper neighbour, same rule as in scan one. The number is stored in chiffre4b and the
            ' pair is flagged with trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If (triangle1_6.Top - 53 = ctrl3.Top) And (triangle1_6.Left = ctrl3.Left) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle1_6.Top = triangle1_1.Top
                                            triangle1_6.Left = triangle1_1.Left
                                            triangle1_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard as after scan one, applied to the scan-two position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle1_6.Top = ctrl4.Top) And (triangle1_6.Left = ctrl4.Left) And ctrl4.Name <> "triangle1_6" Then
                                    triangle1_6.Enabled = True
                                    triangle1_6.Top = triangle1_1.Top
                                    triangle1_6.Left = triangle1_1.Left
                                    triangle1_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for scan two: the anchor's chiffre2g pairs with chiffre1d, the left neighbour's
            ' chiffre3d with chiffre1g, and the upper neighbour's chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim fom As New calculseul
                fom.Show()
                ' The order rules match the first form: addition in fixed order, subtraction and
                ' division with the larger value first, multiplication in random order.
                If operation = 1 Then
                    fom.chiffre1.Text = chiffre2g
                    fom.chiffre2.Text = chiffre1d
                    fom.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        fom.chiffre1.Text = chiffre2g
                        fom.chiffre2.Text = chiffre1d
                    Else
                        fom.chiffre1.Text = chiffre1d
                        fom.chiffre2.Text = chiffre2g
                    End If
                    fom.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        fom.chiffre1.Text = chiffre2g
                        fom.chiffre2.Text = chiffre1d
                    Else
                        fom.chiffre1.Text = chiffre1d
                        fom.chiffre2.Text = chiffre2g
                    End If
                    fom.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fom.chiffre1.Text = chiffre2g
                        fom.chiffre2.Text = chiffre1d
                    Else
                        fom.chiffre1.Text = chiffre1d
                        fom.chiffre2.Text = chiffre2g
                    End If
                    fom.signe1.Text = ":"
                End If

                ' Second pair, present only when trd2 was set by the left-neighbour check.
                If trd2 = 1 Then
                    If operation = 1 Then
                        fom.chiffre3.Text = chiffre3d
                        fom.chiffre4.Text = chiffre1g
                        fom.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fom.chiffre3.Text = chiffre3d
                            fom.chiffre4.Text = chiffre1g
                        Else
                            fom.chiffre3.Text = chiffre1g
                            fom.chiffre4.Text = chiffre3d
                        End If
                        fom.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fom.chiffre3.Text = chiffre3d
                            fom.chiffre4.Text = chiffre1g
                        Else
                            fom.chiffre3.Text = chiffre1g
                            fom.chiffre4.Text = chiffre3d
                        End If
                        fom.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fom.chiffre3.Text = chiffre3d
                            fom.chiffre4.Text = chiffre1g
                        Else
                            fom.chiffre3.Text = chiffre1g
                            fom.chiffre4.Text = chiffre3d
                        End If
                        fom.signe2.Text = ":"
                    End If

                End If
                ' Third pair, present only when trh2 was set by the upper-neighbour check.
                If trh2 = 1 Then
                    If operation = 1 Then
                        fom.chiffre5.Text = chiffre4b
                        fom.chiffre6.Text = chiffre1h
                        fom.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            fom.chiffre5.Text = chiffre4b
                            fom.chiffre6.Text = chiffre1h
                        Else
                            fom.chiffre5.Text = chiffre1h
                            fom.chiffre6.Text = chiffre4b
                        End If
                        fom.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fom.chiffre5.Text = chiffre4b
                            fom.chiffre6.Text = chiffre1h
                        Else
                            fom.chiffre5.Text = chiffre1h
                            fom.chiffre6.Text = chiffre4b
                        End If
                        fom.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            fom.chiffre5.Text = chiffre4b
                            fom.chiffre6.Text = chiffre1h
                        Else
                            fom.chiffre5.Text = chiffre1h
                            fom.chiffre6.Text = chiffre4b
                        End If
                        fom.signe3.Text = ":"
                    End If
                End If
                ' Blanked pairs and disabled boxes follow trd2 and trh2 exactly as in the first
                ' form.
                If trd2 = 0 Then
                    fom.chiffre3.Text = "/"
                    fom.chiffre4.Text = "/"
                    fom.resultat2.Text = "/"
                    fom.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fom.chiffre5.Text = "/"
                    fom.chiffre6.Text = "/"
                    fom.resultat3.Text = "/"
                    fom.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fom.total.Text = "/"
                    fom.total.Enabled = False
                End If
                ' The m labels are filled just as in the first form, using the scan-two pair
                ' flags.
                If chiffremultiple = 1 Then
                    fom.m1.Text = nombrechiffre & " x"
                    fom.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fom.m3.Text = nombrechiffre & " x"
                        fom.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fom.m5.Text = nombrechiffre & " x"
                        fom.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Anchor scan three, tried only when neither side anchor matched. The piece may sit 53 px
        ' below a placed piece whose b side has colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle1_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Tolerance check with the 53 px step folded in. Example:
                                ' neighbour Top 200 and a drop at Top 259 gives 259 - 200 - 53 =
                                ' 6, within 10, so Top snaps to 253 and Left to the neighbour's
                                ' Left.
                                If (triangle1_6.Top - ctrl.Top - 53 <= 10) And (triangle1_6.Top - ctrl.Top - 53 >= -10) And (triangle1_6.Left - ctrl.Left <= 10) And (triangle1_6.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle1_6.Top = ctrl.Top + 53
                                        triangle1_6.Left = ctrl.Left
                                        ' Disabled as placed, as in the other anchor scans. trg3
                                        ' then selects the side-neighbour checks and the
                                        ' scan-three form.
                                        triangle1_6.Enabled = False
                                        trg3 = 1
                                    Else

                                        triangle1_6.Top = triangle1_1.Top
                                        triangle1_6.Left = triangle1_1.Left
                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' After a vertical anchor, the two side neighbours are sought. First comes a piece
            ' exactly 30 px to the left, through its d side with colour 3 or 4, filling chiffre3d
            ' and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle1_6.Left - 30 = ctrl2.Left) And (triangle1_6.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle1_6.Top = triangle1_1.Top
                                            triangle1_6.Left = triangle1_1.Left
                                            triangle1_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Next comes a piece exactly 30 px to the right, through its g side.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' The right-hand neighbour needs colour 1 or 4. It fills
                                    ' chiffre4g, which only this scan writes.
                                    If (triangle1_6.Left + 30 = ctrl3.Left) And (triangle1_6.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle1_6.Top = triangle1_1.Top
                                            triangle1_6.Left = triangle1_1.Left
                                            triangle1_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard, applied to the position below the anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle1_6.Top = ctrl4.Top) And (triangle1_6.Left = ctrl4.Left) And ctrl4.Name <> "triangle1_6" Then
                                    triangle1_6.Enabled = True
                                    triangle1_6.Top = triangle1_1.Top
                                    triangle1_6.Left = triangle1_1.Left
                                    triangle1_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for scan three: chiffre2b pairs with chiffre1h, chiffre3d with chiffre1g, and
            ' chiffre4g with chiffre1d. Here trh3 flags the right-hand pair rather than an upper
            ' one.
            If trg3 = 1 Then
                Dim fam As New calculseul
                fam.Show()
                If operation = 1 Then
                    fam.chiffre1.Text = chiffre2b
                    fam.chiffre2.Text = chiffre1h
                    fam.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        fam.chiffre1.Text = chiffre2b
                        fam.chiffre2.Text = chiffre1h
                    Else
                        fam.chiffre1.Text = chiffre1h
                        fam.chiffre2.Text = chiffre2b
                    End If
                    fam.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        fam.chiffre1.Text = chiffre2b
                        fam.chiffre2.Text = chiffre1h
                    Else
                        fam.chiffre1.Text = chiffre1h
                        fam.chiffre2.Text = chiffre2b
                    End If
                    fam.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        fam.chiffre1.Text = chiffre2b
                        fam.chiffre2.Text = chiffre1h
                    Else
                        fam.chiffre1.Text = chiffre1h
                        fam.chiffre2.Text = chiffre2b
                    End If
                    fam.signe1.Text = ":"
                End If

                ' Second pair from the left neighbour, with the same order rules per operation.
                If trd3 = 1 Then
                    If operation = 1 Then
                        fam.chiffre3.Text = chiffre3d
                        fam.chiffre4.Text = chiffre1g
                        fam.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fam.chiffre3.Text = chiffre3d
                            fam.chiffre4.Text = chiffre1g
                        Else
                            fam.chiffre3.Text = chiffre1g
                            fam.chiffre4.Text = chiffre3d
                        End If
                        fam.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fam.chiffre3.Text = chiffre3d
                            fam.chiffre4.Text = chiffre1g
                        Else
                            fam.chiffre3.Text = chiffre1g
                            fam.chiffre4.Text = chiffre3d
                        End If
                        fam.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fam.chiffre3.Text = chiffre3d
                            fam.chiffre4.Text = chiffre1g
                        Else
                            fam.chiffre3.Text = chiffre1g
                            fam.chiffre4.Text = chiffre3d
                        End If
                        fam.signe2.Text = ":"
                    End If
                End If
                ' Third pair from the right neighbour, again with the larger value first for
                ' subtraction and division.
                If trh3 = 1 Then
                    If operation = 1 Then
                        fam.chiffre5.Text = chiffre4g
                        fam.chiffre6.Text = chiffre1d
                        fam.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            fam.chiffre5.Text = chiffre4g
                            fam.chiffre6.Text = chiffre1d
                        Else
                            fam.chiffre5.Text = chiffre1d
                            fam.chiffre6.Text = chiffre4g
                        End If
                        fam.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fam.chiffre5.Text = chiffre4g
                            fam.chiffre6.Text = chiffre1d
                        Else
                            fam.chiffre5.Text = chiffre1d
                            fam.chiffre6.Text = chiffre4g
                        End If
                        fam.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            fam.chiffre5.Text = chiffre4g
                            fam.chiffre6.Text = chiffre1d
                        Else
                            fam.chiffre5.Text = chiffre1d
                            fam.chiffre6.Text = chiffre4g
                        End If
                        fam.signe3.Text = ":"
                    End If
                End If
                ' Missing side pairs are blanked and disabled, as in the other two forms.
                If trd3 = 0 Then
                    fam.chiffre3.Text = "/"
                    fam.chiffre4.Text = "/"
                    fam.resultat2.Text = "/"
                    fam.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fam.chiffre5.Text = "/"
                    fam.chiffre6.Text = "/"
                    fam.resultat3.Text = "/"
                    fam.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fam.total.Text = "/"
                    fam.total.Enabled = False
                End If
                ' The m labels follow trd3 and trh3 in the same way.
                If chiffremultiple = 1 Then
                    fam.m1.Text = nombrechiffre & " x"
                    fam.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fam.m3.Text = nombrechiffre & " x"
                        fam.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fam.m5.Text = nombrechiffre & " x"
                        fam.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' No anchor in any scan, for example after a drop below the socle1 limit that every anchor
        ' scan requires. The piece goes back to triangle1_1's spot.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle1_6.Top = triangle1_1.Top
            triangle1_6.Left = triangle1_1.Left

        End If
        ' Only a kept placement reaches this point, because rejected drops already left through
        ' Exit Sub. At most one trg flag can be set, so compteurtriangle rises by exactly one per
        ' accepted drop and compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
