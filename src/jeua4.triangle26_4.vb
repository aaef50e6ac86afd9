' Handles the mouse release of the puzzle piece triangle26_4 on Panel1. A right-click swaps it for
' triangle26_5. Any other button tries to snap it beside or below a triangle that is already
' placed. Up to three snap attempts run in a fixed order: to the right of a placed triangle, then
' to its left, then under it. Each attempt is gated by the couleur value that couleur_triangle
' produces and reads an edge number through chiffrage into chiffred, chiffreg or chiffreb. After a
' snap the handler looks for two more touching neighbours at exact offsets of 30 pixels across and
' 53 down, cancels the drop if another placed even-suffix control already occupies the spot, and
' opens a calculseul form with one exercise row per touching edge. A refused drop sends the piece
' back to triangle26_1's position, and an accepted one increments compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every refusal below moves the piece back to triangle26_1's Top and Left and leaves through
    ''' Exit Sub. Code further down therefore only runs while the drop is still acceptable. The
    ''' counter at the end is reached only after no check refused and at least one attempt snapped.
    ''' </summary>
    Private Sub triangle26_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle26_4.MouseUpEvent
        ' Button codes follow the VB convention: 1 is left and 2 is right. Right-click shows
        ' triangle26_5 in place of this piece, and the rest of the handler does not run for
        ' triangle26_4.
        If e.button = 2 Then
            triangle26_4.Visible = False
            triangle26_5.Visible = True
            ' BringToFront raises triangle26_5 to the top of the panel's z-order, so it is drawn
            ' over any control it overlaps at the shared position.
            triangle26_5.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' _mouseDown is cleared only for button 1. Any other code besides 2 falls through to
            ' the snap logic with _mouseDown left as it was.
            _mouseDown = False
        End If

        ' The nine tr flags record, per attempt (1 to the right of a placed triangle, 2 to its
        ' left, 3 under it), whether the piece snapped (trg), found a second neighbour (trd) and
        ' found a third one (trh). They must be reset on every release because later blocks test
        ' them to pick the next attempt and the calculseul rows to fill.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are the edge numbers of this piece. The calculseul blocks pair chiffre1g with a
        ' neighbour on its left, chiffre1d with one on its right, and chiffre1h with one above it.
        ' For example, a left neighbour edge of 3 with operation 1 gives the row 3 + 5.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1h = 4


        ' First attempt: names triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5 only. For
        ' each disabled one, check whether the drop lies within 10 pixels of the slot 30 pixels to
        ' its right. Disabled is the placed state, as this handler itself disables the piece when
        ' it snaps.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each name is found by walking every control in Panel1, so one scan makes 183
                ' full passes (61 × 3) over the panel. A name with no matching control is simply
                ' skipped.
                For Each ctrl In Panel1.Controls
                    If ctrl.name = triangle Then
                        ' Snapping is only considered while the piece's top is above socle1's top
                        ' by more than one triangle1_1 height. A drop lower than that matches
                        ' nothing in this attempt, and the second and third attempts apply the
                        ' same test.
                        If ctrl.enabled = False And triangle26_4.Top < (socle1.top - triangle1_1.height) Then
                            ' Mid from position 9 drops the 8-character prefix "triangle", so
                            ' triangle12_3 yields the key "coul12_3d". The key goes to
                            ' couleur_triangle through couleur1, and couleur is tested right after
                            ' the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' Tolerance example: a placed triangle at Top 100, Left 210 has its
                            ' right-hand slot at Left 240. A drop at Top 107, Left 238 gives
                            ' differences 7 and -2, both inside ±10, so it matches. A drop at Left
                            ' 251 (difference 11) does not.
                            If (triangle26_4.Top - ctrl.Top) <= 10 And (triangle26_4.Top - ctrl.Top) >= -10 And (triangle26_4.Left - (ctrl.Left + 30)) <= 10 And (triangle26_4.Left - (ctrl.Left + 30)) >= -10 Then
                                ' Only couleur 3 or 4 accepts a right-side snap. Any other value
                                ' sends the piece home and ends the handler, so a wrong colour
                                ' refuses the whole drop rather than letting the left or lower
                                ' attempts run.
                                If (couleur = 3 Or couleur = 4) Then

                                    'bloc rubans

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre carries the same key into chiffrage, and chiffred is
                                    ' copied to chiffre2d right away because every later chiffrage
                                    ' call reuses the same output variables.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is set exactly on the slot, not left where it was
                                    ' dropped, so the neighbour scans that follow can rely on
                                    ' exact equality with offsets of 30 and 53.
                                    triangle26_4.Top = ctrl.Top
                                    triangle26_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same state the
                                    ' scans look for on other triangles. It also makes this piece
                                    ' visible to the even-suffix overlap scan, which is why that
                                    ' scan excludes its own name.
                                    triangle26_4.Enabled = False

                                    ' The loops keep running after a match. trg1 then gates the
                                    ' neighbour scans, the overlap guard's outcome and the
                                    ' calculseul form below.
                                    trg1 = 1
                                Else
                                    ' The piece has not been disabled on this path, so unlike the
                                    ' neighbour refusals there is no Enabled = True to undo.
                                    triangle26_4.Top = triangle26_1.Top
                                    triangle26_4.Left = triangle26_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then


            ' Second neighbour for the first attempt: a placed triangle exactly 30 pixels to the
            ' right on the same row, keyed with suffix g. Exact equality works because placed
            ' pieces sit on exact slots.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.name = triangle2 Then
                            If ctrl2.enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If (triangle26_4.Left + 30) = ctrl2.Left And triangle26_4.Top = ctrl2.Top Then
                                    ' couleur 2 or 4 accepts this neighbour. Its number goes to
                                    ' chiffre3g, paired later with chiffre1d.
                                    If (couleur = 2 Or couleur = 4) Then
                                        'bloc rubans
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        ' Having no neighbour here is not a failure. trd1 stays 0
                                        ' and the form shows "/" for that row.
                                        trd1 = 1

                                    Else
                                        ' A colour clash with a touching neighbour undoes the
                                        ' snap. The piece goes home and Enabled is restored so
                                        ' that no scan counts it as placed any more.
                                        triangle26_4.Top = triangle26_1.Top
                                        triangle26_4.Left = triangle26_1.Left
                                        triangle26_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next

                Next

            Next

        End If


        ' Third neighbour for the first attempt: a placed triangle exactly 53 pixels above at the
        ' same Left, keyed with suffix b.
        If trg1 = 1 Then


            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.name = triangle3 Then
                            If ctrl3.enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If (triangle26_4.Top - 53) = ctrl3.Top And triangle26_4.Left = ctrl3.Left Then
                                    ' couleur 1 or 4 accepts it, and its number goes to chiffre4b
                                    ' to be paired with chiffre1h.
                                    If (couleur = 1 Or couleur = 4) Then
                                        'bloc rubans
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        ' Same undo as for the right-hand neighbour: home
                                        ' position, enabled again, then exit.
                                        triangle26_4.Top = triangle26_1.Top
                                        triangle26_4.Left = triangle26_1.Left
                                        triangle26_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next

                Next

            Next

        End If


        ' Overlap guard: if any disabled control named with an even suffix (2, 4 or 6) has exactly
        ' this piece's Top and Left, the drop is cancelled. It runs whatever trg1 is, before any
        ' calculseul form is created.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.name = triangle4 Then
                        If ctrl4.enabled = False Then
                            ' triangle26_4 has an even suffix and is disabled after a snap, so
                            ' without the name test every snap would match itself and be
                            ' cancelled.
                            If triangle26_4.Top = ctrl4.Top And triangle26_4.Left = ctrl4.Left And ctrl4.name <> "triangle26_4" Then
                                triangle26_4.Enabled = True
                                triangle26_4.Top = triangle26_1.Top
                                triangle26_4.Left = triangle26_1.Left
                                triangle26_4.Enabled = True
                                Exit Sub
                            End If


                        End If
                    End If
                Next
            Next
        Next

        ' Only a successful first attempt builds an exercise. calcul1 is a local variable, so each
        ' accepted drop opens its own new calculseul window.
        If trg1 = 1 Then


            Dim calcul1 As New calculseul
            calcul1.Show()


            ' operation selects the exercise and the sign written to signe1: 1 gives "+", 2 gives
            ' "-", 3 gives "x" and 4 gives ":". Any other value leaves the first row's numbers and
            ' sign untouched.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For "-" the larger edge goes first, so the difference is never negative. With
                ' chiffre2d = 3 and chiffre1g = 5 the row reads 5 - 3. Equal values take the Else
                ' branch, which looks the same.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"


            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) is 1 or 2 because
                ' Rnd() lies in [0, 1). For example, Rnd() = 0.7 gives 2.4, truncated to 2, which
                ' puts chiffre1g first.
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

                ' For ":" the same larger-first order is used, so the dividend is never smaller
                ' than the divisor. For example, 5 and 8 give 8 : 5.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = ":"


            End If

            ' The second row pairs the right-hand neighbour's chiffre3g with this piece's
            ' chiffre1d, using the same per-operation ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre3g = 9 against chiffre1d = 8 keeps the neighbour first, 9 -
                    ' 8. A neighbour edge of 2 would give 8 - 2.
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
                    ' mul is drawn again for this row, so each row's order is chosen
                    ' independently.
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

            ' The third row pairs the upper neighbour's chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre4b = 1 against chiffre1h = 4 takes the Else branch and shows
                    ' 4 - 1.
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If

                    calcul1.signe3.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If

                    calcul1.signe3.Text = ":"


                End If
            End If

            ' Rows without a neighbour get "/" in both operands and in the answer box, and the box
            ' is disabled so nothing can be typed there.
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

            ' total is blanked only when both extra rows are missing. With at least one neighbour
            ' it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x". For example, nombrechiffre 10 turns m1 into "10 x". Rows shown as
            ' "/" keep their m labels unchanged.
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

        ''---> AJOUT DU BEBE TRIANGLE "G"

        If trg1 = 0 Then

            ' Second attempt, tried only when the first did not snap: the same odd-suffix scan and
            ' height test, but the slot is 30 pixels to the left of a placed triangle.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.enabled = False And triangle26_4.Top < (socle1.top - triangle1_1.height) Then
                                ' The placed triangle's key uses suffix g here, because its edge
                                ' touches this piece's chiffre1d side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Example: a placed triangle at Left 210 has its left-hand slot at
                                ' Left 180. A drop at Left 172 (difference -8) and Top within 10
                                ' of the triangle's Top matches.
                                If (triangle26_4.Top - ctrl.Top) <= 10 And (triangle26_4.Top - ctrl.Top) >= -10 And (triangle26_4.Left - (ctrl.Left - 30)) <= 10 And (triangle26_4.Left - (ctrl.Left - 30)) >= -10 Then
                                    ' couleur 2 or 4 accepts the snap. The number goes to
                                    ' chiffre2g, and any other value refuses the drop and exits.
                                    If (couleur = 2 Or couleur = 4) Then

                                        'bloc rubans

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle26_4.Top = ctrl.Top
                                        triangle26_4.Left = ctrl.Left - 30
                                        triangle26_4.Enabled = False

                                        trg2 = 1
                                        gauche = 1
                                    Else

                                        triangle26_4.Top = triangle26_1.Top
                                        triangle26_4.Left = triangle26_1.Left
                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then

                ' Second neighbour for the left snap: a placed triangle exactly 30 pixels further
                ' left on the same row, keyed with suffix d. couleur 3 or 4 accepts it, and its
                ' number goes to chiffre3d to pair with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If (triangle26_4.Left - 30) = ctrl2.Left And triangle26_4.Top = ctrl2.Top Then
                                        If (couleur = 3 Or couleur = 4) Then
                                            'bloc rubans
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' A clash undoes the snap as in the first attempt.
                                            triangle26_4.Top = triangle26_1.Top
                                            triangle26_4.Left = triangle26_1.Left
                                            triangle26_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next

                Next

            End If


            If trg2 = 1 Then


                ' Upper neighbour check, identical to the first attempt's. It writes chiffre4b and
                ' trh2 and is paired with chiffre1h.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If (triangle26_4.Top - 53) = ctrl3.Top And triangle26_4.Left = ctrl3.Left Then
                                        If (couleur = 1 Or couleur = 4) Then
                                            'bloc rubans
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle26_4.Top = triangle26_1.Top
                                            triangle26_4.Left = triangle26_1.Left
                                            triangle26_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' Same overlap guard as after the first attempt, excluding this piece's own name.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle26_4.Top = ctrl4.Top And triangle26_4.Left = ctrl4.Left And ctrl4.name <> "triangle26_4" Then ' triangle erc et different triangle26
                                    triangle26_4.Enabled = True
                                    triangle26_4.Top = triangle26_1.Top
                                    triangle26_4.Left = triangle26_1.Left
                                    triangle26_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' The form for a left snap pairs chiffre2g with chiffre1d in its first row.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()


                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 6 against chiffre1d = 8 puts 8 first, 8 - 6.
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

                ' The second row pairs the far-left neighbour's chiffre3d with chiffre1g.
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

                ' The third row repeats the first attempt's pairing of chiffre4b with chiffre1h.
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

                ' The "/" blanking for missing rows follows the same rules as for calcul1.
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

                ' The m-label prefixes are applied only to rows that have a neighbour, as before.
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

        ' Third attempt, only when neither side snap worked: the slot is 53 pixels directly under
        ' a placed triangle at the same Left, within ±10 on both axes. That triangle's key uses
        ' suffix b and must give couleur 1 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.enabled = False And triangle26_4.Top < (socle1.top - triangle1_1.height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Example: a placed triangle at Top 100, Left 210 has its lower
                                ' slot at Top 153. A drop at Top 160, Left 205 gives differences 7
                                ' and -5, so the piece snaps to Top 153, Left 210.
                                If (triangle26_4.Top - ctrl.Top - 53) <= 10 And (triangle26_4.Top - ctrl.Top - 53) >= -10 And (triangle26_4.Left - ctrl.Left) <= 10 And (triangle26_4.Left - ctrl.Left) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then

                                        'bloc rubans

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        ' The upper triangle's edge goes to chiffre2b and is
                                        ' paired with chiffre1h in the form's first row.
                                        chiffre2b = chiffreb

                                        triangle26_4.Top = ctrl.Top + 53
                                        triangle26_4.Left = ctrl.Left
                                        triangle26_4.Enabled = False

                                        trg3 = 1
                                    Else
                                        triangle26_4.Top = triangle26_1.Top
                                        triangle26_4.Left = triangle26_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then

                ' Left neighbour of the lower slot: a placed triangle exactly 30 pixels to the
                ' left on the same row, key suffix d, couleur 3 or 4. Its number goes to
                ' chiffre3d, paired with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If (triangle26_4.Left - 30) = ctrl2.Left And triangle26_4.Top = ctrl2.Top Then
                                        If (couleur = 3 Or couleur = 4) Then
                                            'bloc rubans
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle26_4.Top = triangle26_1.Top
                                            triangle26_4.Left = triangle26_1.Left
                                            triangle26_4.Enabled = True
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


                ' Right neighbour of the lower slot, exactly 30 pixels to the right, key suffix g,
                ' couleur 2 or 4. Unlike the other attempts, the third row here is a side
                ' neighbour, stored in chiffre4g and paired with chiffre1d.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If (triangle26_4.Left + 30) = ctrl3.Left And triangle26_4.Top = ctrl3.Top Then
                                        If (couleur = 2 Or couleur = 4) Then
                                            'bloc rubans
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            ' A clash with the right neighbour undoes the snap in
                                            ' the same way as the other neighbour refusals.
                                            triangle26_4.Top = triangle26_1.Top
                                            triangle26_4.Left = triangle26_1.Left
                                            triangle26_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next

                Next

            End If


            ' The overlap guard runs for the third attempt too, and it still runs when no snap
            ' happened.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle26_4.Top = ctrl4.Top And triangle26_4.Left = ctrl4.Left And ctrl4.name <> "triangle26_4" Then ' triangle erc et different triangle26
                                    triangle26_4.Enabled = True
                                    triangle26_4.Top = triangle26_1.Top
                                    triangle26_4.Left = triangle26_1.Left
                                    triangle26_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' The form for a lower snap pairs chiffre2b with chiffre1h in its first row.
            If trg3 = 1 Then

                Dim calcul3 As New calculseul
                calcul3.Show()

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre2b = 7 against chiffre1h = 4 keeps 7 first, 7 - 4.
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

                ' The second row pairs the left neighbour's chiffre3d with chiffre1g.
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

                ' The third row pairs the right neighbour's chiffre4g with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        ' Example: chiffre4g = 3 against chiffre1d = 8 takes the Else branch and
                        ' shows 8 - 3.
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

                ' Missing rows are blanked with "/" and their answer boxes disabled, as in the
                ' other two forms.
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

        ' Reached when nothing snapped, for example a drop below the socle1 line or away from
        ' every slot. Refusals have already exited, so this is the quiet fall-back that returns
        ' the piece home.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle26_4.Top = triangle26_1.Top
            triangle26_4.Left = triangle26_1.Left
        End If

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' compteurtriangle counts accepted placements and is shown as text in compteur. It
            ' rises once per accepted release, whether or not any neighbour matched.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub

End Class
