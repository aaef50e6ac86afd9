' Handles the mouse-up of the triangle44_2 piece on the board in Panel1. It tries to snap the
' dropped piece against a piece already placed there, checks its other sides against further
' placed neighbours, and on success opens a calculseul form with arithmetic rows built from the
' matched edge numbers. Three placement stages run in order (to the right of a target, to the left
' of it, then 53 pixels below it), and a later stage runs only if no earlier one snapped. Values
' pass through shared fields: couleur1 and chiffre are set before calling couleur_triangle and
' chiffrage, and the results are read back from couleur and chiffred, chiffreg or chiffreb. Any
' rejected contact or overlap sends the piece back to the position of triangle44_1 and exits
' before the form or the counter is touched.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle44_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle44_2.MouseUpEvent
        ' Right button swaps the visible piece to triangle44_3. The placement checks below do not
        ' run for triangle44_2.
        If e.button = 2 Then
            triangle44_2.Visible = False
            triangle44_3.Visible = True
            ' BringToFront raises triangle44_3 in the panel's z-order, so the newly shown piece is
            ' not hidden behind other controls.
            triangle44_3.BringToFront()
            Exit Sub
        End If
        'chiffre1 en haut à gauche chiffre2 en haut à droite chiffre3 en haut
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine tr flags are not locals, so they still hold the previous drop's results;
        ' clearing them first keeps a stale 1 from skipping a stage or adding a row to the form.
        ' Suffix 1, 2 and 3 belong to the right-of, left-of and below stages; g marks the first
        ' contact, and d and h mark the two extra neighbours.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the three fixed numbers on this piece's edges, and each stage pairs one of
        ' them with the number read from a touching piece. For example, in the right-of stage the
        ' first row uses 6 with the left target's value, the second row uses 3 with the right
        ' neighbour's value, and the third uses 2 with the value of the piece above.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1h = 2
        'on teste le premier triangle
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A disabled control counts as already placed, because this handler
                        ' disables a piece when it snaps. The dragged piece must also sit above
                        ' the base: with socle1.Top at 500 and triangle1_1.Height at 53, its Top
                        ' has to be under 447, otherwise no target is tried and the drop ends as a
                        ' miss.
                        If ctrl.Enabled = False And triangle44_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the 8 letters of "triangle" and, since 12
                            ' characters is longer than any suffix here, keeps the whole index
                            ' part, so "triangle12_3" becomes "coul12_3d". couleur_triangle runs
                            ' for every placed candidate, before the distance test, and couleur is
                            ' read back after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' This is a snap test with a 10-pixel tolerance on both axes around a
                            ' point 30 pixels right of the target. Example: a target at Left 100,
                            ' Top 200 and a piece dropped at Left 137, Top 195 give differences 7
                            ' and -5, so the piece snaps to Left 130, Top 200; at Left 141 the
                            ' difference is 11 and the target is skipped.
                            If triangle44_2.Top - ctrl.Top <= 10 And triangle44_2.Top - ctrl.Top >= -10 And triangle44_2.Left - (ctrl.Left + 30) <= 10 And triangle44_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' On this contact the target's d value must be 1 or 4. Any other
                                ' value rejects the drop at once, and the remaining targets are
                                ' not tried.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffre takes the same key as couleur1, and chiffred is read
                                    ' right after chiffrage runs; it becomes the target's operand
                                    ' in the form's first row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved onto the exact spot because the neighbour
                                    ' and overlap checks that follow compare coordinates with
                                    ' plain equality and would miss a piece left a few pixels off.
                                    triangle44_2.Top = ctrl.Top
                                    triangle44_2.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, which is the marker
                                    ' the searches test. The loop keeps running afterwards, so any
                                    ' later target is measured against the snapped coordinates.
                                    triangle44_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejection returns the piece to triangle44_1's position and
                                    ' leaves before any form is opened or the counter changes;
                                    ' Enabled is not touched on this path.
                                    triangle44_2.Top = triangle44_1.Top
                                    triangle44_2.Left = triangle44_1.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next

        Next
        'triangle gauche à droite
        If trg1 = 1 Then
            ' This is the second side of the right-of stage. It looks for a placed piece exactly
            ' 30 pixels to the right at the same Top, now that this piece has been snapped.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' Here the neighbour's g key is used, and its value ends up paired
                                ' with this piece's d number 3 in the form's second row.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality works only because the piece's coordinates were
                                ' just copied from the target; a neighbour even one pixel off is
                                ' ignored.
                                If triangle44_2.Left + 30 = ctrl2.Left And triangle44_2.Top = ctrl2.Top Then

                                    ' The accepted values on a g side are 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' The piece was disabled when it snapped, so a rejection
                                        ' at this point re-enables it as well as sending it back.
                                        triangle44_2.Top = triangle44_1.Top
                                        triangle44_2.Left = triangle44_1.Left
                                        triangle44_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next

        End If
        'triangle horizontal d'en bas à 53 pixels
        If trg1 = 1 Then
            ' This is the third side of the right-of stage: a placed piece with the same Left
            ' whose Top is exactly 53 pixels higher.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' For example, a snapped piece at Top 253, Left 130 matches a
                                ' placed piece at Top 200, Left 130.
                                If triangle44_2.Top - 53 = ctrl3.Top And triangle44_2.Left = ctrl3.Left Then

                                    ' Any couleur from 1 to 4 is accepted on this side; any other
                                    ' value still rejects the drop and restores the piece.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle44_2.Top = triangle44_1.Top
                                        triangle44_2.Left = triangle44_1.Left
                                        triangle44_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next

        End If
        'on risque avec les triangles tout seul mais il n'est pas en mouvement des que les indices de ctrl4 sur l'indice du triangle principal
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle44_2 is itself even-indexed and, once snapped, sits disabled
                            ' at its own coordinates, so without the name test it would always
                            ' collide with itself.
                            If triangle44_2.Top = ctrl4.Top And triangle44_2.Left = ctrl4.Left And ctrl4.Name <> "triangle44_2" Then
                                ' On overlap the piece is re-enabled and sent back, and the sub
                                ' ends before the form, so any neighbours already matched are
                                ' discarded.
                                triangle44_2.Enabled = True
                                triangle44_2.Top = triangle44_1.Top
                                triangle44_2.Left = triangle44_1.Left
                                triangle44_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next

        Next
        ' The form is built only when the right-of stage snapped, and its rows follow the flags
        ' set above.
        If trg1 = 1 Then


            ' A new calculseul instance is created and shown for each successful drop, and its
            ' labels are filled after Show.
            Dim form_calculseul As New calculseul
            form_calculseul.Show()

            ' operation picks one of four layouts. Any value outside 1 to 4 leaves the row 1
            ' labels as the form created them. Row 1 pairs the target's d value with this piece's
            ' 6.
            If operation = 1 Then
                form_calculseul.chiffre1.Text = chiffre2d
                form_calculseul.chiffre2.Text = chiffre1g
                form_calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger operand first: with chiffre2d at 4 against 6 the
                ' test fails, and the row reads 6 then 4. Equal values take the Else branch, which
                ' gives the same display either way.
                If chiffre2d > chiffre1g Then
                    form_calculseul.chiffre1.Text = chiffre2d
                    form_calculseul.chiffre2.Text = chiffre1g
                Else
                    form_calculseul.chiffre1.Text = chiffre1g
                    form_calculseul.chiffre2.Text = chiffre2d
                End If

                form_calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2 with equal chance. For example, Rnd 0.73 gives 2.46, which becomes 2 and
                ' puts this piece's number first. Randomize without an argument reseeds from the
                ' system timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    form_calculseul.chiffre1.Text = chiffre2d
                    form_calculseul.chiffre2.Text = chiffre1g
                Else
                    form_calculseul.chiffre1.Text = chiffre1g
                    form_calculseul.chiffre2.Text = chiffre2d
                End If
                form_calculseul.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    form_calculseul.chiffre1.Text = chiffre2d
                    form_calculseul.chiffre2.Text = chiffre1g
                Else
                    form_calculseul.chiffre1.Text = chiffre1g
                    form_calculseul.chiffre2.Text = chiffre2d
                End If
                form_calculseul.signe1.Text = ":"
            End If
            ' Row 2 is filled only if the right neighbour matched; it pairs that neighbour's g
            ' value with this piece's 3.
            If trd1 = 1 Then
                If operation = 1 Then
                    form_calculseul.chiffre3.Text = chiffre3g
                    form_calculseul.chiffre4.Text = chiffre1d
                    form_calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        form_calculseul.chiffre3.Text = chiffre3g
                        form_calculseul.chiffre4.Text = chiffre1d
                    Else
                        form_calculseul.chiffre3.Text = chiffre1d
                        form_calculseul.chiffre4.Text = chiffre3g
                    End If
                    form_calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        form_calculseul.chiffre3.Text = chiffre3g
                        form_calculseul.chiffre4.Text = chiffre1d
                    Else
                        form_calculseul.chiffre3.Text = chiffre1d
                        form_calculseul.chiffre4.Text = chiffre3g
                    End If
                    form_calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        form_calculseul.chiffre3.Text = chiffre3g
                        form_calculseul.chiffre4.Text = chiffre1d
                    Else
                        form_calculseul.chiffre3.Text = chiffre1d
                        form_calculseul.chiffre4.Text = chiffre3g
                    End If
                    form_calculseul.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only if the piece above matched; it pairs that piece's b value with
            ' this piece's 2.
            If trh1 = 1 Then
                If operation = 1 Then
                    form_calculseul.chiffre5.Text = chiffre4b
                    form_calculseul.chiffre6.Text = chiffre1h
                    form_calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        form_calculseul.chiffre5.Text = chiffre4b
                        form_calculseul.chiffre6.Text = chiffre1h
                    Else
                        form_calculseul.chiffre5.Text = chiffre1h
                        form_calculseul.chiffre6.Text = chiffre4b
                    End If

                    form_calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        form_calculseul.chiffre5.Text = chiffre4b
                        form_calculseul.chiffre6.Text = chiffre1h
                    Else
                        form_calculseul.chiffre5.Text = chiffre1h
                        form_calculseul.chiffre6.Text = chiffre4b
                    End If
                    form_calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        form_calculseul.chiffre5.Text = chiffre4b
                        form_calculseul.chiffre6.Text = chiffre1h
                    Else
                        form_calculseul.chiffre5.Text = chiffre1h
                        form_calculseul.chiffre6.Text = chiffre4b
                    End If
                    form_calculseul.signe3.Text = ":"
                End If
            End If
            ' A row with no matching neighbour shows "/" in both operands and in its result box,
            ' and that result box is disabled.
            If trd1 = 0 Then
                form_calculseul.chiffre3.Text = "/"
                form_calculseul.chiffre4.Text = "/"
                form_calculseul.resultat2.Text = "/"
                form_calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                form_calculseul.chiffre5.Text = "/"
                form_calculseul.chiffre6.Text = "/"
                form_calculseul.resultat3.Text = "/"
                form_calculseul.resultat3.Enabled = False
            End If
            ' The total is disabled only when neither extra row exists, so an exercise with a
            ' single row has no total to enter.
            If trd1 = 0 And trh1 = 0 Then
                form_calculseul.total.Text = "/"
                form_calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's operand labels get nombrechiffre
            ' followed by " x". Row 1 always gets them, because row 1 always exists once the form
            ' is shown.
            If chiffremultiple = 1 Then
                form_calculseul.m1.Text = nombrechiffre & " x"
                form_calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    form_calculseul.m3.Text = nombrechiffre & " x"
                    form_calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    form_calculseul.m5.Text = nombrechiffre & " x"
                    form_calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        'on teste le deuxieme triangle
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle44_2.Top < socle1.Top - triangle1_1.Height Then

                                ' Here the target's g key is checked, because the piece lies to
                                ' its left.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The tolerance box is centred 30 pixels left of the target.
                                ' Example: a target at Left 100, Top 200 and a piece at Left 75,
                                ' Top 208 give differences 5 and 8, so the piece snaps to Left 70,
                                ' Top 200.
                                If triangle44_2.Top - ctrl.Top <= 10 And triangle44_2.Top - ctrl.Top >= -10 And triangle44_2.Left - (ctrl.Left - 30) <= 10 And triangle44_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle44_2.Top = ctrl.Top
                                        triangle44_2.Left = ctrl.Left - 30
                                        triangle44_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this stage, and nothing in this
                                        ' handler reads it.
                                        gauche = 1
                                    Else
                                        triangle44_2.Top = triangle44_1.Top
                                        triangle44_2.Left = triangle44_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
            ' The left neighbour is a placed piece exactly 30 pixels left of the snapped piece.
            ' Its d key is checked, and its value later pairs with this piece's 6.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    'verification préalable si triangle44_ sur le couleur_ a teste

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' For example, a piece snapped at Left 70 needs a neighbour at
                                    ' Left 40 with the same Top.
                                    If triangle44_2.Left - 30 = ctrl2.Left And triangle44_2.Top = ctrl2.Top Then
                                        ' The accepted values are 1 or 4, as on the d side in the
                                        ' right-of stage.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle44_2.Top = triangle44_1.Top
                                            triangle44_2.Left = triangle44_1.Left
                                            triangle44_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If
            ' This is the piece 53 pixels above, tested exactly as in the right-of stage. It
            ' writes the same chiffre4b field, but only one stage can snap per drop, so the two
            ' writes never occur in one call.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    'verification préalable si triangle44_ sur le couleur_ a teste

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle44_2.Top - 53 = ctrl3.Top And triangle44_2.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle44_2.Top = triangle44_1.Top
                                            triangle44_2.Left = triangle44_1.Left
                                            triangle44_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If
            'on risque avec les triangles tout seul mais il n'est pas en mouvement des que les indices de ctrl4 sur l'indice du triangle principal
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_2.Top = ctrl4.Top And triangle44_2.Left = ctrl4.Left And ctrl4.Name <> "triangle44_2" Then
                                    triangle44_2.Enabled = True
                                    triangle44_2.Top = triangle44_1.Top
                                    triangle44_2.Left = triangle44_1.Left
                                    triangle44_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows for the left-of stage: row 1 pairs the target's g value with this piece's 3,
            ' row 2 pairs the left neighbour's d value with 6, and row 3 pairs the piece above
            ' with 2.
            If trg2 = 1 Then

                Dim form_calculseul As New calculseul
                form_calculseul.Show()

                If operation = 1 Then
                    form_calculseul.chiffre1.Text = chiffre2g
                    form_calculseul.chiffre2.Text = chiffre1d
                    form_calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        form_calculseul.chiffre1.Text = chiffre2g
                        form_calculseul.chiffre2.Text = chiffre1d
                    Else
                        form_calculseul.chiffre1.Text = chiffre1d
                        form_calculseul.chiffre2.Text = chiffre2g
                    End If

                    form_calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' The same 1-or-2 draw as in the right-of stage picks the operand order for
                    ' multiplication.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        form_calculseul.chiffre1.Text = chiffre2g
                        form_calculseul.chiffre2.Text = chiffre1d
                    Else
                        form_calculseul.chiffre1.Text = chiffre1d
                        form_calculseul.chiffre2.Text = chiffre2g
                    End If
                    form_calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        form_calculseul.chiffre1.Text = chiffre2g
                        form_calculseul.chiffre2.Text = chiffre1d
                    Else
                        form_calculseul.chiffre1.Text = chiffre1d
                        form_calculseul.chiffre2.Text = chiffre2g
                    End If
                    form_calculseul.signe1.Text = ":"
                End If


                If trd2 = 1 Then
                    If operation = 1 Then
                        form_calculseul.chiffre3.Text = chiffre3d
                        form_calculseul.chiffre4.Text = chiffre1g
                        form_calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form_calculseul.chiffre3.Text = chiffre3d
                            form_calculseul.chiffre4.Text = chiffre1g
                        Else
                            form_calculseul.chiffre3.Text = chiffre1g
                            form_calculseul.chiffre4.Text = chiffre3d
                        End If
                        form_calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            form_calculseul.chiffre3.Text = chiffre3d
                            form_calculseul.chiffre4.Text = chiffre1g
                        Else
                            form_calculseul.chiffre3.Text = chiffre1g
                            form_calculseul.chiffre4.Text = chiffre3d
                        End If
                        form_calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form_calculseul.chiffre3.Text = chiffre3d
                            form_calculseul.chiffre4.Text = chiffre1g
                        Else
                            form_calculseul.chiffre3.Text = chiffre1g
                            form_calculseul.chiffre4.Text = chiffre3d
                        End If
                        form_calculseul.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        form_calculseul.chiffre5.Text = chiffre4b
                        form_calculseul.chiffre6.Text = chiffre1h
                        form_calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            form_calculseul.chiffre5.Text = chiffre4b
                            form_calculseul.chiffre6.Text = chiffre1h
                        Else
                            form_calculseul.chiffre5.Text = chiffre1h
                            form_calculseul.chiffre6.Text = chiffre4b
                        End If

                        form_calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            form_calculseul.chiffre5.Text = chiffre4b
                            form_calculseul.chiffre6.Text = chiffre1h
                        Else
                            form_calculseul.chiffre5.Text = chiffre1h
                            form_calculseul.chiffre6.Text = chiffre4b
                        End If
                        form_calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            form_calculseul.chiffre5.Text = chiffre4b
                            form_calculseul.chiffre6.Text = chiffre1h
                        Else
                            form_calculseul.chiffre5.Text = chiffre1h
                            form_calculseul.chiffre6.Text = chiffre4b
                        End If
                        form_calculseul.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are blanked with "/" exactly as in the right-of stage.
                If trd2 = 0 Then
                    form_calculseul.chiffre3.Text = "/"
                    form_calculseul.chiffre4.Text = "/"
                    form_calculseul.resultat2.Text = "/"
                    form_calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    form_calculseul.chiffre5.Text = "/"
                    form_calculseul.chiffre6.Text = "/"
                    form_calculseul.resultat3.Text = "/"
                    form_calculseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    form_calculseul.total.Text = "/"
                    form_calculseul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    form_calculseul.m1.Text = nombrechiffre & " x"
                    form_calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        form_calculseul.m3.Text = nombrechiffre & " x"
                        form_calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        form_calculseul.m5.Text = nombrechiffre & " x"
                        form_calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If
        'on teste le troisième triangle
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle44_2.Top < socle1.Top - triangle1_1.Height Then

                                ' The target's b key is checked here.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The tolerance is 10 pixels around a point 53 pixels below the
                                ' target. Example: a target at Top 100, Left 50 and a piece at Top
                                ' 160, Left 45 give 160 - 100 - 53 = 7 and -5, so the piece snaps
                                ' to Top 153, Left 50.
                                If triangle44_2.Top - ctrl.Top - 53 <= 10 And triangle44_2.Top - ctrl.Top - 53 >= -10 And triangle44_2.Left - ctrl.Left <= 10 And triangle44_2.Left - ctrl.Left >= -10 Then
                                    ' Any value from 1 to 4 is accepted on the b side.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Top becomes the target's Top plus 53, so the exact tests
                                        ' that follow measure from this spot.
                                        triangle44_2.Top = ctrl.Top + 53
                                        triangle44_2.Left = ctrl.Left
                                        triangle44_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle44_2.Top = triangle44_1.Top
                                        triangle44_2.Left = triangle44_1.Left

                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next

            Next
            ' The left neighbour at exactly 30 pixels is tested as in the left-of stage, and the
            ' result is stored in chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    'verification préalable si triangle44_ sur le couleur_ a teste

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle44_2.Left - 30 = ctrl2.Left And triangle44_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle44_2.Top = triangle44_1.Top
                                            triangle44_2.Left = triangle44_1.Left
                                            triangle44_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If
            ' The right neighbour at exactly 30 pixels is checked on its g key. In this stage the
            ' h flag and chiffre4g hold this right-hand pair, not a piece above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    'verification préalable si triangle44_ sur le couleur_ a teste

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' For example, a piece snapped at Left 50 needs a neighbour at
                                    ' Left 80 with the same Top.
                                    If triangle44_2.Left + 30 = ctrl3.Left And triangle44_2.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle44_2.Top = triangle44_1.Top
                                            triangle44_2.Left = triangle44_1.Left
                                            triangle44_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If
            'on risque avec les triangles tout seul mais il n'est pas en mouvement des que les indices de ctrl4 sur l'indice du triangle principal
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_2.Top = ctrl4.Top And triangle44_2.Left = ctrl4.Left And ctrl4.Name <> "triangle44_2" Then
                                    triangle44_2.Enabled = True
                                    triangle44_2.Top = triangle44_1.Top
                                    triangle44_2.Left = triangle44_1.Left
                                    triangle44_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next
            ' Row 1 pairs the target's b value with this piece's 2. Rows 2 and 3 pair the left
            ' neighbour with 6 and the right neighbour with 3.
            If trg3 = 1 Then

                Dim form_calculseul As New calculseul
                form_calculseul.Show()

                If operation = 1 Then
                    form_calculseul.chiffre1.Text = chiffre2b
                    form_calculseul.chiffre2.Text = chiffre1h
                    form_calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        form_calculseul.chiffre1.Text = chiffre2b
                        form_calculseul.chiffre2.Text = chiffre1h
                    Else
                        form_calculseul.chiffre1.Text = chiffre1h
                        form_calculseul.chiffre2.Text = chiffre2b
                    End If


                    form_calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Multiplication order is again drawn as 1 or 2 before the labels are set.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        form_calculseul.chiffre1.Text = chiffre2b
                        form_calculseul.chiffre2.Text = chiffre1h
                    Else
                        form_calculseul.chiffre1.Text = chiffre1h
                        form_calculseul.chiffre2.Text = chiffre2b
                    End If
                    form_calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        form_calculseul.chiffre1.Text = chiffre2b
                        form_calculseul.chiffre2.Text = chiffre1h
                    Else
                        form_calculseul.chiffre1.Text = chiffre1h
                        form_calculseul.chiffre2.Text = chiffre2b
                    End If
                    form_calculseul.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        form_calculseul.chiffre3.Text = chiffre3d
                        form_calculseul.chiffre4.Text = chiffre1g
                        form_calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form_calculseul.chiffre3.Text = chiffre3d
                            form_calculseul.chiffre4.Text = chiffre1g
                        Else
                            form_calculseul.chiffre3.Text = chiffre1g
                            form_calculseul.chiffre4.Text = chiffre3d
                        End If
                        form_calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            form_calculseul.chiffre3.Text = chiffre3d
                            form_calculseul.chiffre4.Text = chiffre1g
                        Else
                            form_calculseul.chiffre3.Text = chiffre1g
                            form_calculseul.chiffre4.Text = chiffre3d
                        End If
                        form_calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form_calculseul.chiffre3.Text = chiffre3d
                            form_calculseul.chiffre4.Text = chiffre1g
                        Else
                            form_calculseul.chiffre3.Text = chiffre1g
                            form_calculseul.chiffre4.Text = chiffre3d
                        End If
                        form_calculseul.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        form_calculseul.chiffre5.Text = chiffre4g
                        form_calculseul.chiffre6.Text = chiffre1d
                        form_calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            form_calculseul.chiffre5.Text = chiffre4g
                            form_calculseul.chiffre6.Text = chiffre1d
                        Else
                            form_calculseul.chiffre5.Text = chiffre1d
                            form_calculseul.chiffre6.Text = chiffre4g
                        End If

                        form_calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            form_calculseul.chiffre5.Text = chiffre4g
                            form_calculseul.chiffre6.Text = chiffre1d
                        Else
                            form_calculseul.chiffre5.Text = chiffre1d
                            form_calculseul.chiffre6.Text = chiffre4g
                        End If
                        form_calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            form_calculseul.chiffre5.Text = chiffre4g
                            form_calculseul.chiffre6.Text = chiffre1d
                        Else
                            form_calculseul.chiffre5.Text = chiffre1d
                            form_calculseul.chiffre6.Text = chiffre4g
                        End If
                        form_calculseul.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked as in the other stages.
                If trd3 = 0 Then
                    form_calculseul.chiffre3.Text = "/"
                    form_calculseul.chiffre4.Text = "/"
                    form_calculseul.resultat2.Text = "/"
                    form_calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    form_calculseul.chiffre5.Text = "/"
                    form_calculseul.chiffre6.Text = "/"
                    form_calculseul.resultat3.Text = "/"
                    form_calculseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    form_calculseul.total.Text = "/"
                    form_calculseul.total.Enabled = False
                End If
                ' The multiplier prefixes follow the same rule as in the other two stages.
                If chiffremultiple = 1 Then
                    form_calculseul.m1.Text = nombrechiffre & " x"
                    form_calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        form_calculseul.m3.Text = nombrechiffre & " x"
                        form_calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        form_calculseul.m5.Text = nombrechiffre & " x"
                        form_calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' No stage snapped, which includes drops too low for the base test, so the piece goes back
        ' to triangle44_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle44_2.Top = triangle44_1.Top
            triangle44_2.Left = triangle44_1.Left
        End If
        ' The shared counter goes up once per successful snap and is shown in compteur. Rejected
        ' drops left earlier through Exit Sub and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
