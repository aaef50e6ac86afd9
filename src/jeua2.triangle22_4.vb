' Handles the drop of the draggable piece triangle22_4 on Panel1 by trying to snap it next to a
' triangle already placed, meaning any disabled control named triangleN_M. It tries the slot to
' that triangle's right, then to its left, then 53 pixels below it, and accepts a side only when
' couleur_triangle reports a matching colour code. Once the piece is anchored, it looks for
' exactly aligned neighbours on its other two sides and reads each matching side's number through
' chiffrage. It then opens a calculseul form with one exercise row per matched side, laid out
' according to the shared operation setting. All of this runs through shared fields: couleur1 and
' chiffre carry each request, couleur, chiffred, chiffreg and chiffreb carry the answers, and the
' tr flags record which sides matched, so a failed match sends the piece back to triangle22_1's
' position and a success raises the counter shown in compteur.
Partial Public Class jeua2
    Inherits Form


    ''' <summary>
    ''' Runs on every button release over the piece. The three anchor scenarios run in sequence, and
    ''' each later one is guarded by the flags of the earlier ones, so at most one calculseul form
    ''' can be opened per drop.
    ''' </summary>
    Private Sub triangle22_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle22_4.MouseUpEvent

        ' One form reference per scenario: objbisa for the anchor to the left of the piece,
        ' objbisb for the anchor to its right, objbisc for the anchor above. Only the reference of
        ' the scenario that succeeds is ever created.
        Dim objbisa As calculseul
        Dim objbisb As calculseul
        Dim objbisc As calculseul

        ' Right button: this piece is hidden and triangle22_5 is shown in its place. The rest of the
        ' handler does not run afterwards.
        If e.button = 2 Then

            triangle22_4.Visible = False
            triangle22_5.Visible = True
            ' Puts the replacement piece at the top of the panel's z-order so that it is drawn
            ' over the other pieces.
            triangle22_5.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears _mouseDown. Any button other than the right one, which
        ' is handled above, still runs the placement logic below.
        If e.button = 1 Then _mouseDown = False
        ' All nine match flags are reset on each drop because they are shared fields. The g, d and
        ' h flags suffixed 1, 2 or 3 record the anchor, the second side and the third side matched
        ' in scenarios one, two and three, and the form-building code reads them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers for this piece's own sides: 2 on its g side, 5 on its d side, 6 on its b
        ' side. Each exercise row pairs one of them with the number read from the facing
        ' neighbour.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1h = 6

        '################################ proximité des triangles pour les imprimés


        '**********************************triangles du haut
        '*********************************************** triangles du dessous pour le 1er groupe
        For a = 1 To 61
            ' Scans every name from triangle1_1 to triangle61_5 with an odd suffix of 1, 3 or 5.
            ' Even-suffixed names are only used by the overlap guard further down. Each name is
            ' compared against every control in Panel1, so one pass makes 61 x 3 full walks of the
            ' control collection.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b


                ' Matching is by Name alone. A generated name that has no control in the panel
                ' finds no hit and costs nothing beyond the walk.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then


                        ' Within this handler a disabled control counts as a placed triangle and
                        ' so can serve as an anchor. The piece must also have been dropped above
                        ' socle1's top minus one triangle height, so a drop lower down never snaps
                        ' in this scenario.
                        If ctrl.Enabled = False And triangle22_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Builds the colour key of the candidate's d side from the text after
                            ' the eight letters of "triangle". For triangle14_3, Mid from position
                            ' 9 gives "14_3", so couleur1 becomes "coul14_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle works from the shared couleur1, and its answer is
                            ' read from the shared couleur on the following lines. The key must
                            ' therefore be set before the call and the result checked before the
                            ' next call overwrites it.
                            Call couleur_triangle()
                            ' Tolerance box of plus or minus 10 pixels around the slot 30 pixels
                            ' right of the candidate. Example: with the candidate at Left 100 and
                            ' Top 200, a drop at Left 137 and Top 195 gives 137 - 130 = 7 and 195
                            ' - 200 = -5, both in range, so the piece snaps.
                            If triangle22_4.Top - ctrl.Top <= 10 And triangle22_4.Top - ctrl.Top >= -10 And triangle22_4.Left - (ctrl.Left + 30) <= 10 And triangle22_4.Left - (ctrl.Left + 30) >= -10 Then


                                ' A d side accepts colour code 3 or code 4, and 4 is accepted by
                                ' every side check in this handler. Any other code near the slot
                                ' rejects the whole drop at once, without trying further
                                ' candidates.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage takes its key from the shared chiffre and leaves
                                    ' the d-side number in chiffred. The value is copied into
                                    ' chiffre2d at once because the neighbour searches below call
                                    ' chiffrage again.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()


                                    chiffre2d = chiffred
                                    ' Snaps the piece exactly onto the slot, which is what lets
                                    ' the neighbour tests below use exact offsets. Disabling the
                                    ' piece makes later scans treat it as placed.
                                    triangle22_4.Top = ctrl.Top
                                    triangle22_4.Left = ctrl.Left + 30
                                    triangle22_4.Enabled = False
                                    ' The scan keeps going after a match, so any later candidate
                                    ' is tested against the new snapped position rather than the
                                    ' original drop point.
                                    trg1 = 1
                                Else

                                    ' Rejected drop: the piece returns to triangle22_1's position
                                    ' and the handler ends with no form opened and no change to
                                    ' the counter.
                                    triangle22_4.Top = triangle22_1.Top
                                    triangle22_4.Left = triangle22_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next



        '****************************************triangour droit

        If trg1 = 1 Then
            ' Second side for the anchor at the piece's left: a placed triangle exactly 30 pixels
            ' to the right on the same row. No tolerance is needed because the piece already sits
            ' on a snapped position.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Key of the neighbour's g side, built the same way as the anchor
                                ' key, for example "coul14_3g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Exact offset test. With the piece snapped at Left 130, only a
                                ' neighbour at Left 160 on the same Top qualifies.
                                If triangle22_4.Left + 30 = ctrl2.Left And triangle22_4.Top = ctrl2.Top Then
                                    ' A g side accepts code 2 or 4. A mismatched colour on an
                                    ' adjacent placed triangle rejects the drop even though the
                                    ' anchor already matched.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' The neighbour's g number is kept in chiffre3g for the
                                        ' second exercise row.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else

                                        ' Undoes the snap: the position goes back to triangle22_1
                                        ' and Enabled is restored so the piece is no longer
                                        ' counted as placed. trg1 stays at 1, but the handler
                                        ' exits before the form and counter steps.
                                        triangle22_4.Top = triangle22_1.Top
                                        triangle22_4.Left = triangle22_1.Left
                                        triangle22_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next
                Next
            Next

        End If

        '****************************************triangour du bas
        If trg1 = 1 Then
            ' Third side: a placed triangle exactly 53 pixels above the piece at the same Left,
            ' matched on its b side.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Example: with the piece at Top 253 and Left 130, only a triangle
                                ' at Top 200 and Left 130 passes this test.
                                If triangle22_4.Top - 53 = ctrl3.Top And triangle22_4.Left = ctrl3.Left Then
                                    ' A b side accepts code 1 or 4. Its number goes into chiffre4b
                                    ' and sets trh1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else

                                        ' Same rollback as for the second side: reset the
                                        ' position, re-enable the piece, leave the handler.
                                        triangle22_4.Top = triangle22_1.Top
                                        triangle22_4.Left = triangle22_1.Left
                                        triangle22_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If


        '***************************************************triangle en haut a droite

        For h = 1 To 61
            ' Overlap guard: names with an even suffix of 2, 4 or 6 are checked for exactly the
            ' same Top and Left as the piece. This loop runs whatever trg1 is. A hit ends the
            ' handler, so the later scenarios never run.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes the piece itself, whose suffix 4 is even and
                            ' which, once snapped, is a disabled control at exactly its own
                            ' position.
                            If triangle22_4.Top = ctrl4.Top And triangle22_4.Left = ctrl4.Left And ctrl4.Name <> "triangle22_4" Then

                                ' The piece is re-enabled and moved back so that it is no longer
                                ' treated as a placed triangle sitting on top of another.
                                triangle22_4.Enabled = True
                                triangle22_4.Top = triangle22_1.Top
                                triangle22_4.Left = triangle22_1.Left
                                triangle22_4.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The form is built only after all three side searches and the overlap guard have passed
        ' without an exit, so every filled row corresponds to a side that really matched.
        If trg1 = 1 Then
            ' A new calculseul window opens for each successful drop. The reference is local to
            ' this handler, and nothing here reads the form back afterwards.
            objbisa = New calculseul
            objbisa.Show()
            ' Row one pairs the anchor's d number with this piece's g number. operation 1 writes a
            ' sum with the anchor's number first. A value of operation outside 1 to 4 leaves the
            ' row's labels untouched.
            If operation = 1 Then

                objbisa.chiffre1.Text = chiffre2d
                objbisa.chiffre2.Text = chiffre1g
                objbisa.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' Subtraction puts the operand that wins the > comparison first. With
                    ' chiffre2d = 7 the row reads 7 - 2; with chiffre2d = 1 it reads 2 - 1. Equal
                    ' values fall to the Else branch, which shows the same pair either way.
                    If chiffre2d > chiffre1g Then
                        objbisa.chiffre1.Text = chiffre2d
                        objbisa.chiffre2.Text = chiffre1g
                    Else

                        objbisa.chiffre1.Text = chiffre1g
                        objbisa.chiffre2.Text = chiffre2d
                    End If
                    objbisa.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1),
                        ' so Int(2 * Rnd() + 1) is 1 or 2, and that choice decides which factor is
                        ' written first.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            objbisa.chiffre1.Text = chiffre2d
                            objbisa.chiffre2.Text = chiffre1g
                        Else
                            objbisa.chiffre1.Text = chiffre1g
                            objbisa.chiffre2.Text = chiffre2d
                        End If
                        objbisa.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division orders its operands the same way as subtraction, greater
                            ' first, and writes ':' as the sign.
                            If chiffre2d > chiffre1g Then
                                objbisa.chiffre1.Text = chiffre2d
                                objbisa.chiffre2.Text = chiffre1g
                            Else

                                objbisa.chiffre1.Text = chiffre1g
                                objbisa.chiffre2.Text = chiffre2d
                            End If
                            objbisa.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row two is filled only when the neighbour at the right matched. It pairs chiffre3g
            ' with this piece's d number under the same per-operation rules.
            If trd1 = 1 Then
                If operation = 1 Then

                    objbisa.chiffre3.Text = chiffre3g
                    objbisa.chiffre4.Text = chiffre1d
                    objbisa.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        ' Example for subtraction: chiffre1d is 5, so a neighbour number of 8
                        ' gives 8 - 5 and a neighbour number of 3 gives 5 - 3.
                        If chiffre3g > chiffre1d Then
                            objbisa.chiffre3.Text = chiffre3g
                            objbisa.chiffre4.Text = chiffre1d
                        Else

                            objbisa.chiffre3.Text = chiffre1d
                            objbisa.chiffre4.Text = chiffre3g
                        End If
                        objbisa.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            ' The random draw is repeated for each row, so the factor order can
                            ' differ from row to row within one form.
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                objbisa.chiffre3.Text = chiffre3g
                                objbisa.chiffre4.Text = chiffre1d
                            Else
                                objbisa.chiffre3.Text = chiffre1d
                                objbisa.chiffre4.Text = chiffre3g
                            End If
                            objbisa.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    objbisa.chiffre3.Text = chiffre3g
                                    objbisa.chiffre4.Text = chiffre1d
                                Else

                                    objbisa.chiffre3.Text = chiffre1d
                                    objbisa.chiffre4.Text = chiffre3g
                                End If
                                objbisa.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' Row three pairs the number from the triangle above, chiffre4b, with this piece's b
            ' number, 6.
            If trh1 = 1 Then
                If operation = 1 Then

                    objbisa.chiffre5.Text = chiffre4b
                    objbisa.chiffre6.Text = chiffre1h
                    objbisa.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        ' Example: chiffre4b = 9 gives 9 - 6, while chiffre4b = 4 gives 6 - 4.
                        If chiffre4b > chiffre1h Then
                            objbisa.chiffre5.Text = chiffre4b
                            objbisa.chiffre6.Text = chiffre1h
                        Else

                            objbisa.chiffre5.Text = chiffre1h
                            objbisa.chiffre6.Text = chiffre4b
                        End If
                        objbisa.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                objbisa.chiffre5.Text = chiffre4b
                                objbisa.chiffre6.Text = chiffre1h
                            Else
                                objbisa.chiffre5.Text = chiffre1h
                                objbisa.chiffre6.Text = chiffre4b
                            End If
                            objbisa.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    objbisa.chiffre5.Text = chiffre4b
                                    objbisa.chiffre6.Text = chiffre1h
                                Else

                                    objbisa.chiffre5.Text = chiffre1h
                                    objbisa.chiffre6.Text = chiffre4b
                                End If
                                objbisa.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' A row without a matched neighbour is shown as '/' in its operands and result, and
            ' its result box is disabled, so only real pairs can be answered.
            If trd1 = 0 Then

                objbisa.chiffre3.Text = "/"
                objbisa.chiffre4.Text = "/"
                objbisa.resultat2.Text = "/"
                objbisa.resultat2.Enabled = False
            End If
            ' The same blanking applies to row three when no triangle was matched above the piece.
            If trh1 = 0 Then
                objbisa.chiffre5.Text = "/"
                objbisa.chiffre6.Text = "/"
                objbisa.resultat3.Text = "/"
                objbisa.resultat3.Enabled = False
            End If
            ' When only the anchor row exists, the total box is blanked and disabled too. With at
            ' least one more row it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                objbisa.total.Text = "/"
                objbisa.total.Enabled = False
            End If



            ' When chiffremultiple is 1, the operand labels of each active row get nombrechiffre
            ' followed by " x" as a prefix. Row one always has them.
            If chiffremultiple = 1 Then
                objbisa.m1.Text = nombrechiffre & " x"
                objbisa.m2.Text = nombrechiffre & " x"


                ' Rows two and three get the prefix only if their side matched, which keeps the
                ' blanked '/' rows free of it.
                If trd1 = 1 Then
                    objbisa.m3.Text = nombrechiffre & " x"
                    objbisa.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    objbisa.m5.Text = nombrechiffre & " x"
                    objbisa.m6.Text = nombrechiffre & " x"
                End If

            End If


        End If

        '************************************************************************************************
        '***************************************triangle gauche en bas
        If trg1 = 0 Then

            ' Second scenario, reached only when no anchor was found at the piece's left. Here the
            ' slot is 30 pixels left of the candidate, and the candidate's g side faces the piece.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same preconditions as in the first scenario: the candidate must be
                            ' placed, and the drop must be above socle1's top minus one triangle
                            ' height.
                            If ctrl.Enabled = False And triangle22_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Example: a candidate at Left 100 gives a slot at Left 70, and a
                                ' drop at Left 62 gives 62 - 70 = -8, inside the plus-or-minus-10
                                ' box. Top uses the same tolerance.
                                If triangle22_4.Top - ctrl.Top <= 10 And triangle22_4.Top - ctrl.Top >= -10 And triangle22_4.Left - (ctrl.Left - 30) <= 10 And triangle22_4.Left - (ctrl.Left - 30) >= -10 Then


                                    ' A g side needs code 2 or 4. On a match, chiffre2g receives
                                    ' the anchor's number and the piece snaps to exactly 30 pixels
                                    ' left of the candidate.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle22_4.Top = ctrl.Top
                                        triangle22_4.Left = ctrl.Left - 30
                                        triangle22_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path. This handler never
                                        ' reads or clears it.
                                        gauche = 1
                                    Else

                                        ' Near a candidate but with a mismatched colour, the drop
                                        ' is rejected and the third scenario is not tried.
                                        triangle22_4.Top = triangle22_1.Top
                                        triangle22_4.Left = triangle22_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '***************************************triangle droit en bas

            If trg2 = 1 Then
                ' Second side for this scenario: a neighbour exactly 30 pixels further left whose
                ' d side faces the piece, accepted with code 3 or 4. Its number goes into
                ' chiffre3d and sets trd2.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' Exact test. With the piece snapped at Left 70, only a
                                    ' triangle at Left 40 on the same Top qualifies.
                                    If triangle22_4.Left - 30 = ctrl2.Left And triangle22_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else

                                            ' A mismatched colour on the left neighbour rolls the
                                            ' drop back and ends the handler before the form is
                                            ' built.
                                            triangle22_4.Top = triangle22_1.Top
                                            triangle22_4.Left = triangle22_1.Left
                                            triangle22_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '****************************************triangour du bas
            If trg2 = 1 Then
                ' The third side is searched as in the first scenario: 53 pixels above at the same
                ' Left, on the b side, with the result written to chiffre4b.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    ' The offset of 53 matches the vertical snap distance that the
                                    ' third scenario uses for its anchor.
                                    If triangle22_4.Top - 53 = ctrl3.Top And triangle22_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else

                                            triangle22_4.Top = triangle22_1.Top
                                            triangle22_4.Left = triangle22_1.Left
                                            triangle22_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '***************************************************triangle en haut a droite

            For h = 1 To 61
                ' Overlap guard repeated for this scenario, with the same exclusion of the piece
                ' by its own name.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle22_4.Top = ctrl4.Top And triangle22_4.Left = ctrl4.Left And ctrl4.Name <> "triangle22_4" Then

                                    triangle22_4.Enabled = True
                                    triangle22_4.Top = triangle22_1.Top
                                    triangle22_4.Left = triangle22_1.Left
                                    triangle22_4.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' objbisb mirrors objbisa with the sides swapped: the anchor's g number against this
            ' piece's d number, the left neighbour's d number against its g number, and the
            ' triangle above against its b number.
            If trg2 = 1 Then
                objbisb = New calculseul
                objbisb.Show()
                ' The sum is written with the anchor's number, chiffre2g, first.
                If operation = 1 Then

                    objbisb.chiffre1.Text = chiffre2g
                    objbisb.chiffre2.Text = chiffre1d
                    objbisb.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Example: with chiffre2g = 3 and chiffre1d = 5, the Else branch writes 5
                        ' - 3.
                        If chiffre2g > chiffre1d Then
                            objbisb.chiffre1.Text = chiffre2g
                            objbisb.chiffre2.Text = chiffre1d
                        Else

                            objbisb.chiffre1.Text = chiffre1d
                            objbisb.chiffre2.Text = chiffre2g
                        End If
                        objbisb.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            ' Same random choice of factor order as in the other forms, drawn
                            ' again for this row.
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                objbisb.chiffre1.Text = chiffre2g
                                objbisb.chiffre2.Text = chiffre1d
                            Else
                                objbisb.chiffre1.Text = chiffre1d
                                objbisb.chiffre2.Text = chiffre2g
                            End If
                            objbisb.signe1.Text = "x"
                        Else
                            ' For division the greater operand comes first, so 5 and 3 are shown
                            ' as 5 : 3.
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    objbisb.chiffre1.Text = chiffre2g
                                    objbisb.chiffre2.Text = chiffre1d
                                Else

                                    objbisb.chiffre1.Text = chiffre1d
                                    objbisb.chiffre2.Text = chiffre2g
                                End If
                                objbisb.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row two pairs the left neighbour's d number with this piece's g number, 2, and
                ' is filled only when trd2 is 1.
                If trd2 = 1 Then
                    If operation = 1 Then

                        objbisb.chiffre3.Text = chiffre3d
                        objbisb.chiffre4.Text = chiffre1g
                        objbisb.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                objbisb.chiffre3.Text = chiffre3d
                                objbisb.chiffre4.Text = chiffre1g
                            Else

                                objbisb.chiffre3.Text = chiffre1g
                                objbisb.chiffre4.Text = chiffre3d
                            End If
                            objbisb.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    objbisb.chiffre3.Text = chiffre3d
                                    objbisb.chiffre4.Text = chiffre1g
                                Else
                                    objbisb.chiffre3.Text = chiffre1g
                                    objbisb.chiffre4.Text = chiffre3d
                                End If
                                objbisb.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        objbisb.chiffre3.Text = chiffre3d
                                        objbisb.chiffre4.Text = chiffre1g
                                    Else

                                        objbisb.chiffre3.Text = chiffre1g
                                        objbisb.chiffre4.Text = chiffre3d
                                    End If
                                    objbisb.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Row three uses chiffre4b exactly as in the first form. That field is shared by
                ' both scenarios, but only one scenario fills it on any drop.
                If trh2 = 1 Then
                    If operation = 1 Then

                        objbisb.chiffre5.Text = chiffre4b
                        objbisb.chiffre6.Text = chiffre1h
                        objbisb.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                objbisb.chiffre5.Text = chiffre4b
                                objbisb.chiffre6.Text = chiffre1h
                            Else

                                objbisb.chiffre5.Text = chiffre1h
                                objbisb.chiffre6.Text = chiffre4b
                            End If
                            objbisb.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    objbisb.chiffre5.Text = chiffre4b
                                    objbisb.chiffre6.Text = chiffre1h
                                Else
                                    objbisb.chiffre5.Text = chiffre1h
                                    objbisb.chiffre6.Text = chiffre4b
                                End If
                                objbisb.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        objbisb.chiffre5.Text = chiffre4b
                                        objbisb.chiffre6.Text = chiffre1h
                                    Else

                                        objbisb.chiffre5.Text = chiffre1h
                                        objbisb.chiffre6.Text = chiffre4b
                                    End If
                                    objbisb.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Missing neighbours are blanked in the same way as in the first form, so the
                ' second row shows '/' when no neighbour was found on the left.
                If trd2 = 0 Then

                    objbisb.chiffre3.Text = "/"
                    objbisb.chiffre4.Text = "/"
                    objbisb.resultat2.Text = "/"
                    objbisb.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    objbisb.chiffre5.Text = "/"
                    objbisb.chiffre6.Text = "/"
                    objbisb.resultat3.Text = "/"
                    objbisb.resultat3.Enabled = False
                End If
                ' The total box is disabled only when both extra rows are missing.
                If trd2 = 0 And trh2 = 0 Then
                    objbisb.total.Text = "/"
                    objbisb.total.Enabled = False
                End If

                ' The nombrechiffre prefixes follow the same rule as in the first form.
                If chiffremultiple = 1 Then
                    objbisb.m1.Text = nombrechiffre & " x"
                    objbisb.m2.Text = nombrechiffre & " x"


                    If trd2 = 1 Then
                        objbisb.m3.Text = nombrechiffre & " x"
                        objbisb.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        objbisb.m5.Text = nombrechiffre & " x"
                        objbisb.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If


        '************************************************************************************************
        '***************************************triangle en haut
        If trg1 = 0 And trg2 = 0 Then

            ' Third scenario, tried only when neither side anchor was found. The candidate's b
            ' side is the anchor, and the slot lies 53 pixels below it.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle22_4.Top < socle1.Top - triangle1_1.Height Then

                                ' The key uses the candidate's b side, for example "coul14_3b" for
                                ' triangle14_3.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' The 53-pixel offset is folded into the tolerance test. A
                                ' candidate at Top 100 gives a slot at Top 153, and a drop at Top
                                ' 160 yields 160 - 100 - 53 = 7, inside the box. Left must also
                                ' lie within 10 of the candidate's Left.
                                If triangle22_4.Top - ctrl.Top - 53 <= 10 And triangle22_4.Top - ctrl.Top - 53 >= -10 And triangle22_4.Left - ctrl.Left <= 10 And triangle22_4.Left - ctrl.Left >= -10 Then


                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snaps the piece to exactly 53 below the candidate at the
                                        ' same Left. chiffre2b keeps the anchor's b number for row
                                        ' one.
                                        triangle22_4.Top = ctrl.Top + 53
                                        triangle22_4.Left = ctrl.Left
                                        triangle22_4.Enabled = False
                                        ' trg3 is what the neighbour searches, the form block and
                                        ' the final counter check test for this scenario.
                                        trg3 = 1
                                    Else

                                        ' A mismatched colour below a candidate returns the piece
                                        ' and ends the handler. At this point the piece has not
                                        ' been disabled by this scenario.
                                        triangle22_4.Top = triangle22_1.Top
                                        triangle22_4.Left = triangle22_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '***************************************triangle gauche

            If trg3 = 1 Then
                ' A neighbour is searched on each side at exact offsets. The one 30 pixels to the
                ' left must offer its d side, and its number goes into chiffre3d.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' Example: with the piece snapped at Left 100, only a triangle
                                    ' at Left 70 on the same Top qualifies here.
                                    If triangle22_4.Left - 30 = ctrl2.Left And triangle22_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            triangle22_4.Top = triangle22_1.Top
                                            triangle22_4.Left = triangle22_1.Left
                                            triangle22_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '****************************************triangle droit
            If trg3 = 1 Then
                ' On the other side, a neighbour 30 pixels to the right must offer its g side with
                ' code 2 or 4.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    ' With the piece at Left 100, only a triangle at Left 130 on
                                    ' the same Top qualifies.
                                    If triangle22_4.Left + 30 = ctrl3.Left And triangle22_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            ' Its number goes into chiffre4g and sets trh3, which
                                            ' drives the third row of objbisc.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else

                                            ' A mismatch rolls the piece back and re-enables it,
                                            ' as in the other scenarios.
                                            triangle22_4.Top = triangle22_1.Top
                                            triangle22_4.Left = triangle22_1.Left
                                            triangle22_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '***************************************************triangle en haut a droite

            For h = 1 To 61
                ' Last overlap guard, identical to the earlier ones. A hit here also cancels a
                ' snap that this scenario has just made.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle22_4.Top = ctrl4.Top And triangle22_4.Left = ctrl4.Left And ctrl4.Name <> "triangle22_4" Then

                                    triangle22_4.Enabled = True
                                    triangle22_4.Top = triangle22_1.Top
                                    triangle22_4.Left = triangle22_1.Left
                                    triangle22_4.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' objbisc pairs the anchor above with this piece's b number, the left neighbour with
            ' its g number, and the right neighbour with its d number.
            If trg3 = 1 Then
                objbisc = New calculseul
                objbisc.Show()
                ' The sum puts chiffre2b first, then this piece's 6.
                If operation = 1 Then

                    objbisc.chiffre1.Text = chiffre2b
                    objbisc.chiffre2.Text = chiffre1h
                    objbisc.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Example: chiffre2b = 9 gives 9 - 6, and chiffre2b = 2 gives 6 - 2.
                        If chiffre2b > chiffre1h Then
                            objbisc.chiffre1.Text = chiffre2b
                            objbisc.chiffre2.Text = chiffre1h
                        Else

                            objbisc.chiffre1.Text = chiffre1h
                            objbisc.chiffre2.Text = chiffre2b
                        End If
                        objbisc.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            ' The factor order is drawn at random here too, independently of the
                            ' other rows.
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                objbisc.chiffre1.Text = chiffre2b
                                objbisc.chiffre2.Text = chiffre1h
                            Else
                                objbisc.chiffre1.Text = chiffre1h
                                objbisc.chiffre2.Text = chiffre2b
                            End If
                            objbisc.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    objbisc.chiffre1.Text = chiffre2b
                                    objbisc.chiffre2.Text = chiffre1h
                                Else

                                    objbisc.chiffre1.Text = chiffre1h
                                    objbisc.chiffre2.Text = chiffre2b
                                End If
                                objbisc.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row two reuses chiffre3d, now holding the left neighbour's d number, against
                ' this piece's g number, 2.
                If trd3 = 1 Then
                    If operation = 1 Then

                        objbisc.chiffre3.Text = chiffre3d
                        objbisc.chiffre4.Text = chiffre1g
                        objbisc.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                objbisc.chiffre3.Text = chiffre3d
                                objbisc.chiffre4.Text = chiffre1g
                            Else

                                objbisc.chiffre3.Text = chiffre1g
                                objbisc.chiffre4.Text = chiffre3d
                            End If
                            objbisc.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    objbisc.chiffre3.Text = chiffre3d
                                    objbisc.chiffre4.Text = chiffre1g
                                Else
                                    objbisc.chiffre3.Text = chiffre1g
                                    objbisc.chiffre4.Text = chiffre3d
                                End If
                                objbisc.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        objbisc.chiffre3.Text = chiffre3d
                                        objbisc.chiffre4.Text = chiffre1g
                                    Else

                                        objbisc.chiffre3.Text = chiffre1g
                                        objbisc.chiffre4.Text = chiffre3d
                                    End If
                                    objbisc.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Row three pairs the right neighbour's g number with this piece's d number, 5.
                If trh3 = 1 Then
                    If operation = 1 Then

                        objbisc.chiffre5.Text = chiffre4g
                        objbisc.chiffre6.Text = chiffre1d
                        objbisc.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            ' Example: chiffre4g = 7 gives 7 - 5, and chiffre4g = 5 falls to the
                            ' Else branch, which shows 5 - 5.
                            If chiffre4g > chiffre1d Then
                                objbisc.chiffre5.Text = chiffre4g
                                objbisc.chiffre6.Text = chiffre1d
                            Else

                                objbisc.chiffre5.Text = chiffre1d
                                objbisc.chiffre6.Text = chiffre4g
                            End If
                            objbisc.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    objbisc.chiffre5.Text = chiffre4g
                                    objbisc.chiffre6.Text = chiffre1d
                                Else
                                    objbisc.chiffre5.Text = chiffre1d
                                    objbisc.chiffre6.Text = chiffre4g
                                End If
                                objbisc.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        objbisc.chiffre5.Text = chiffre4g
                                        objbisc.chiffre6.Text = chiffre1d
                                    Else

                                        objbisc.chiffre5.Text = chiffre1d
                                        objbisc.chiffre6.Text = chiffre4g
                                    End If
                                    objbisc.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Rows for missing neighbours are blanked and their result boxes disabled, as in
                ' the other two forms.
                If trd3 = 0 Then

                    objbisc.chiffre3.Text = "/"
                    objbisc.chiffre4.Text = "/"
                    objbisc.resultat2.Text = "/"
                    objbisc.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    objbisc.chiffre5.Text = "/"
                    objbisc.chiffre6.Text = "/"
                    objbisc.resultat3.Text = "/"
                    objbisc.resultat3.Enabled = False
                End If
                ' With neither side neighbour matched, only row one can be answered, so the total
                ' box is disabled.
                If trd3 = 0 And trh3 = 0 Then
                    objbisc.total.Text = "/"
                    objbisc.total.Enabled = False
                End If

                ' The multiple prefix is applied under the same rule as before.
                If chiffremultiple = 1 Then
                    objbisc.m1.Text = nombrechiffre & " x"
                    objbisc.m2.Text = nombrechiffre & " x"


                    If trd3 = 1 Then
                        objbisc.m3.Text = nombrechiffre & " x"
                        objbisc.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        objbisc.m5.Text = nombrechiffre & " x"
                        objbisc.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' No anchor in any scenario: the piece goes back to triangle22_1's position. It needs no
        ' re-enabling, because every path that disables it also sets one of these flags to 1.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle22_4.Top = triangle22_1.Top
            triangle22_4.Left = triangle22_1.Left
        End If
        ' Each successful drop adds one to compteurtriangle and shows the new value in compteur.
        ' Rejected drops leave through Exit Sub earlier and are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
