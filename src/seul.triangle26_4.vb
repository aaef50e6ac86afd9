' Handles the release of the movable piece triangle26_4 on the seul form: it tries to snap the
' piece next to an already placed triangle, then opens a calculseul exercise built from the
' numbers on the edges that touch. Three placements are tried in a fixed order: to the right of an
' anchor, to the left of one, then below one, and each later attempt runs only if the earlier ones
' found nothing. After a snap, the piece is checked against its two other possible neighbours and
' against any piece already sitting on its spot; a colour mismatch on a touching edge, or an
' overlap, sends it back to triangle26_1's position and ends the handler before any exercise form
' opens. The helpers couleur_triangle and chiffrage work through shared variables: couleur1 or
' chiffre is set first, and couleur or chiffred/chiffreg/chiffreb is read right after the call.
' The trg/trd/trh flags record which edge pairs touch, decide which rows of the exercise are
' filled, and drive the placed-piece counter.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle26_4. Its result is only side effects: the piece's
    ''' position and Enabled state, the nine flags, the chiffre variables, a possible new calculseul
    ''' window, Timer2, valide and the compteur label. Enabled = False is used throughout as the
    ''' mark of a placed piece, both for this piece and for every anchor it looks for.
    ''' </summary>
    Private Sub triangle26_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle26_4.MouseUpEvent





        ' A right-button release swaps triangle26_4 for triangle26_5, and the snap search below does
        ' not run.
        If e.button = 2 Then
            Me.triangle26_4.Visible = False
            Me.triangle26_5.Visible = True
            ' BringToFront keeps the newly shown piece above any control stacked on the same spot.
            ' Because Exit Sub comes before the flag reset below, flags and positions left by the
            ' previous drop stay as they were.
            Me.triangle26_5.BringToFront()
            Exit Sub
        End If


        ' Only a left release clears _mouseDown. Any other non-right button still runs the snap
        ' search but leaves _mouseDown unchanged.
        If (e.button = 1) Then _mouseDown = False

        ' Every drop starts with all nine flags at zero. The later attempts are gated on trg1 and
        ' trg2 and the form rows on trd/trh, so leftover values from an earlier drop would skip
        ' attempts or fill rows wrongly.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed edge numbers of this piece: 5 on the g edge, 8 on the d edge and 4
        ' on the h edge. Each exercise row pairs one of them with the number read from the
        ' touching edge of the neighbour.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1h = 4

        ' First attempt: the anchor is any placed triangle whose name ends in _1, _3 or _5, and
        ' the piece is meant to sit 30 pixels to its right at the same height. For each of the 61
        ' × 3 candidate names, the whole Panel1.Controls collection is scanned.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' For example, a = 12 and b = 3 give "triangle12_3". Names with no matching
                ' control are simply never found in the inner scan.
                triangle = "triangle" & a & "_" & b


                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only disabled controls count as anchors. The drop must also be above
                        ' socle1 by at least one triangle height: with socle1.Top = 400 and
                        ' triangle1_1.Height = 50, the piece's Top must be below 350, so a piece
                        ' released over the base is never snapped.
                        If (ctrl.Enabled = False) And (triangle26_4.Top < (socle1.Top - triangle1_1.Height)) Then


                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest, so "triangle12_3" gives couleur1 = "coul12_3d", the d edge
                            ' of that anchor. Note that couleur_triangle runs for every disabled
                            ' candidate, even one far from the piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()


                            ' A ±10 pixel window around the target spot (ctrl.Top, ctrl.Left +
                            ' 30). With an anchor at Top 100, Left 200, the target is (100, 230);
                            ' a drop at (106, 224) gives differences 6 and -6 and snaps, while a
                            ' drop at (100, 241) gives 11 and does not.
                            If ((triangle26_4.Top - ctrl.Top) <= 10 And (triangle26_4.Top - ctrl.Top) >= -10) And ((triangle26_4.Left - (ctrl.Left + 30)) <= 10 And (triangle26_4.Left - (ctrl.Left + 30)) >= -10) Then


                                ' The anchor's d edge is accepted only when couleur is 3 or 4. Any
                                ' other value, once the piece is inside the window, counts as a
                                ' mismatch.
                                If couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffrage reads chiffre, and its result is taken from
                                    ' chiffred. It is kept as chiffre2d for the first row of the
                                    ' exercise.
                                    Call chiffrage()

                                    chiffre2d = chiffred

                                    ' The piece is set to the exact target position, not left
                                    ' where it was dropped. The neighbour and overlap checks that
                                    ' follow compare coordinates with strict equality, so an
                                    ' off-by-a-few position would never match. Disabling the piece
                                    ' marks it as placed.
                                    Me.triangle26_4.Top = ctrl.Top
                                    Me.triangle26_4.Left = ctrl.Left + 30
                                    Me.triangle26_4.Enabled = False
                                    trg1 = 1

                                Else

                                    ' A wrong colour inside the snap window sends the piece back
                                    ' to triangle26_1's position and ends the handler. No form
                                    ' opens and the counter does not change. Enabled is not
                                    ' touched here because the piece has not been snapped in this
                                    ' branch.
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


        ' Once snapped to the right of an anchor, the piece's own d side faces whatever lies 30
        ' pixels further right. That neighbour's g edge is read, and its number becomes the second
        ' row.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then


                                ' Same naming rule as above, but with a g suffix: "triangle7_5"
                                ' gives "coul7_5g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()


                                ' Exact equality is enough here because both pieces sit on snapped
                                ' coordinates: the neighbour's Left must be exactly the piece's
                                ' Left + 30, on the same Top.
                                If ((triangle26_4.Left + 30) = ctrl2.Left) And (triangle26_4.Top = ctrl2.Top) Then


                                    ' A g edge is accepted for colour 2 or 4. On a mismatch the
                                    ' placement is undone.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        Call chiffrage()

                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        ' Undoing a snap must also re-enable the piece, since it
                                        ' was disabled when it snapped. Otherwise it would stay
                                        ' marked as placed while sitting at the start position.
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


        ' The third check looks for a placed triangle exactly 53 pixels higher in the same column,
        ' whose b edge meets the piece. Its number is paired with chiffre1h in the third row.
        If trg1 = 1 Then


            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()


                                If ((triangle26_4.Top - 53) = ctrl3.Top) And (triangle26_4.Left = ctrl3.Left) Then

                                    ' A b edge is accepted for colour 1 or 4. Any other colour
                                    ' returns the piece and ends the handler, so a bad top contact
                                    ' cancels a good side contact too.
                                    If couleur = 1 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        Call chiffrage()

                                        chiffre4b = chiffreb

                                        trh1 = 1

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

        ' Overlap check: a placed piece whose name ends in _2, _4 or _6 sitting at exactly the
        ' same spot blocks the drop. The name test is needed because triangle26_4 itself matches
        ' this pattern and is disabled after a snap, so it would otherwise collide with itself.
        ' This check runs whether or not the first snap succeeded.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i


                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            If (triangle26_4.Top = ctrl4.Top) And (triangle26_4.Left = ctrl4.Left) And (ctrl4.Name <> "triangle26_4") Then

                                ' The piece is returned to triangle26_1's position and made
                                ' movable again. Exit Sub skips the exercise and the counter.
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


        ' An exercise opens only after every check has passed, so any earlier Exit Sub means no
        ' calculseul window. Each snap creates a new instance. Timer2 is started and valide set to
        ' "1" at the same moment the window is shown.
        If trg1 = 1 Then

            Dim Form3 As New calculseul

            Form3.Show()
            Timer2.Enabled = True

            valide.Text = "1"

            ' operation picks the sign: 1 addition, 2 subtraction, 3 multiplication, 4 division.
            ' Any other value leaves row one's numbers and sign unset.
            If operation = 1 Then
                Form3.chiffre1.Text = chiffre2d
                Form3.chiffre2.Text = chiffre1g
                Form3.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For subtraction, the larger number goes first. If chiffre2d is 7, the row reads
                ' 7 - 5; if it is 3, it reads 5 - 3. When the two are equal, the Else branch puts
                ' chiffre1g first, which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    Form3.chiffre1.Text = chiffre2d
                    Form3.chiffre2.Text = chiffre1g
                Else
                    Form3.chiffre1.Text = chiffre1g
                    Form3.chiffre2.Text = chiffre2d
                End If
                Form3.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. This randomly chooses which factor is written first. Randomize reseeds
                ' from the timer before every draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    Form3.chiffre1.Text = chiffre2d
                    Form3.chiffre2.Text = chiffre1g
                Else
                    Form3.chiffre1.Text = chiffre1g
                    Form3.chiffre2.Text = chiffre2d
                End If
                Form3.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction, larger first, so the
                ' quotient is never below 1.
                If chiffre2d > chiffre1g Then
                    Form3.chiffre1.Text = chiffre2d
                    Form3.chiffre2.Text = chiffre1g
                Else
                    Form3.chiffre1.Text = chiffre1g
                    Form3.chiffre2.Text = chiffre2d
                End If

                Form3.signe1.Text = ":"

            End If


            ' The second row pairs the right neighbour's g number (chiffre3g) with this piece's d
            ' number (chiffre1d). It uses the same per-operation ordering as row one.
            If trd1 = 1 Then

                If operation = 1 Then
                    Form3.chiffre3.Text = chiffre3g
                    Form3.chiffre4.Text = chiffre1d
                    Form3.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        Form3.chiffre3.Text = chiffre3g
                        Form3.chiffre4.Text = chiffre1d
                    Else
                        Form3.chiffre3.Text = chiffre1d
                        Form3.chiffre4.Text = chiffre3g
                    End If
                    Form3.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        Form3.chiffre3.Text = chiffre3g
                        Form3.chiffre4.Text = chiffre1d
                    Else
                        Form3.chiffre3.Text = chiffre1d
                        Form3.chiffre4.Text = chiffre3g
                    End If
                    Form3.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        Form3.chiffre3.Text = chiffre3g
                        Form3.chiffre4.Text = chiffre1d
                    Else
                        Form3.chiffre3.Text = chiffre1d
                        Form3.chiffre4.Text = chiffre3g
                    End If

                    Form3.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the upper neighbour's b number (chiffre4b) with this piece's h
            ' number (chiffre1h).
            If trh1 = 1 Then

                If operation = 1 Then
                    Form3.chiffre5.Text = chiffre4b
                    Form3.chiffre6.Text = chiffre1h
                    Form3.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        Form3.chiffre5.Text = chiffre4b
                        Form3.chiffre6.Text = chiffre1h
                    Else
                        Form3.chiffre5.Text = chiffre1h
                        Form3.chiffre6.Text = chiffre4b
                    End If
                    Form3.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        Form3.chiffre5.Text = chiffre4b
                        Form3.chiffre6.Text = chiffre1h
                    Else
                        Form3.chiffre5.Text = chiffre1h
                        Form3.chiffre6.Text = chiffre4b
                    End If
                    Form3.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        Form3.chiffre5.Text = chiffre4b
                        Form3.chiffre6.Text = chiffre1h
                    Else
                        Form3.chiffre5.Text = chiffre1h
                        Form3.chiffre6.Text = chiffre4b
                    End If
                    Form3.signe3.Text = ":"

                End If
            End If

            ' Rows with no touching neighbour show "/" in both operands and in their result box,
            ' and that box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                Form3.chiffre3.Text = "/"
                Form3.chiffre4.Text = "/"
                Form3.resultat2.Text = "/"
                Form3.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                Form3.chiffre5.Text = "/"
                Form3.chiffre6.Text = "/"
                Form3.resultat3.Text = "/"
                Form3.resultat3.Enabled = False
            End If

            ' When only the first row applies, the total box is also shown as "/" and disabled. A
            ' single product or sum has nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                Form3.total.Text = "/"
                Form3.total.Enabled = False
            End If

            ' When chiffremultiple is 1, every active row gets the label nombrechiffre followed by
            ' " x" in front of each operand. Rows blanked out above get no label.
            If chiffremultiple = 1 Then

                Form3.m1.Text = nombrechiffre & " x"
                Form3.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    Form3.m3.Text = nombrechiffre & " x"
                    Form3.m4.Text = nombrechiffre & " x"

                End If


                If trh1 = 1 Then

                    Form3.m5.Text = nombrechiffre & " x"
                    Form3.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If


        ' Second attempt, reached only when nothing snapped on the right: the piece is meant to
        ' sit 30 pixels to the left of a placed anchor, touching the anchor's g edge.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If (ctrl.Enabled = False) And (triangle26_4.Top < (socle1.Top - triangle1_1.Height)) Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()


                                ' Same ±10 window, now around (ctrl.Top, ctrl.Left - 30). With an
                                ' anchor at Left 200, the target Left is 170, and a drop at Left
                                ' 175 gives a difference of 5 and snaps.
                                If (triangle26_4.Top - ctrl.Top) <= 10 And (triangle26_4.Top - ctrl.Top) >= -10 And (triangle26_4.Left - (ctrl.Left - 30)) <= 10 And (triangle26_4.Left - (ctrl.Left - 30)) >= -10 Then


                                    ' The anchor's g edge must be colour 2 or 4. Its number
                                    ' becomes chiffre2g and is later paired with this piece's d
                                    ' number.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        Call chiffrage()

                                        chiffre2g = chiffreg

                                        Me.triangle26_4.Top = ctrl.Top
                                        Me.triangle26_4.Left = ctrl.Left - 30
                                        Me.triangle26_4.Enabled = False
                                        trg2 = 1

                                        ' gauche is set only on this left-side snap. It is never
                                        ' cleared by this handler.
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

            ' With the piece on the left of an anchor, its g side faces a triangle 30 pixels
            ' further left. That triangle's d edge must be colour 3 or 4, and its number goes to
            ' row two as chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()


                                    If ((triangle26_4.Left - 30) = ctrl2.Left) And (triangle26_4.Top = ctrl2.Top) Then


                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1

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

            ' This upper-neighbour check is the same as in the first attempt and also writes
            ' chiffre4b. Only one attempt ever reaches its form, so the shared variable is never
            ' read by two exercises from the same drop.
            If trg2 = 1 Then


                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()

                                    If ((triangle26_4.Top - 53) = ctrl3.Top) And (triangle26_4.Left = ctrl3.Left) Then

                                        If couleur = 1 Or couleur = 4 Then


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

            ' The overlap check is repeated for this attempt and runs even when trg2 stayed 0.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If (triangle26_4.Top = ctrl4.Top) And (triangle26_4.Left = ctrl4.Left) And (ctrl4.Name <> "triangle26_4") Then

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

            ' Form4's rows are the mirror of Form3's: chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then

                Dim Form4 As New calculseul

                Form4.Show()
                Timer2.Enabled = True

                valide.Text = "1"

                If operation = 1 Then
                    Form4.chiffre1.Text = chiffre2g
                    Form4.chiffre2.Text = chiffre1d
                    Form4.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' As in the first attempt, the larger operand goes first. Here it is chosen
                    ' between the anchor's g number and this piece's d number.
                    If chiffre2g > chiffre1d Then
                        Form4.chiffre1.Text = chiffre2g
                        Form4.chiffre2.Text = chiffre1d
                    Else
                        Form4.chiffre1.Text = chiffre1d
                        Form4.chiffre2.Text = chiffre2g
                    End If
                    Form4.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        Form4.chiffre1.Text = chiffre2g
                        Form4.chiffre2.Text = chiffre1d
                    Else
                        Form4.chiffre1.Text = chiffre1d
                        Form4.chiffre2.Text = chiffre2g
                    End If
                    Form4.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        Form4.chiffre1.Text = chiffre2g
                        Form4.chiffre2.Text = chiffre1d
                    Else
                        Form4.chiffre1.Text = chiffre1d
                        Form4.chiffre2.Text = chiffre2g
                    End If

                    Form4.signe1.Text = ":"

                End If

                ' Row two appears only if a triangle touched the piece's left side with an
                ' accepted d-edge colour.
                If trd2 = 1 Then

                    If operation = 1 Then
                        Form4.chiffre3.Text = chiffre3d
                        Form4.chiffre4.Text = chiffre1g
                        Form4.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            Form4.chiffre3.Text = chiffre3d
                            Form4.chiffre4.Text = chiffre1g
                        Else
                            Form4.chiffre3.Text = chiffre1g
                            Form4.chiffre4.Text = chiffre3d
                        End If
                        Form4.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            Form4.chiffre3.Text = chiffre3d
                            Form4.chiffre4.Text = chiffre1g
                        Else
                            Form4.chiffre3.Text = chiffre1g
                            Form4.chiffre4.Text = chiffre3d
                        End If
                        Form4.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Form4.chiffre3.Text = chiffre3d
                            Form4.chiffre4.Text = chiffre1g
                        Else
                            Form4.chiffre3.Text = chiffre1g
                            Form4.chiffre4.Text = chiffre3d
                        End If

                        Form4.signe2.Text = ":"
                    End If
                End If

                ' Row three appears only if a triangle was found exactly 53 pixels above with an
                ' accepted b-edge colour.
                If trh2 = 1 Then

                    If operation = 1 Then
                        Form4.chiffre5.Text = chiffre4b
                        Form4.chiffre6.Text = chiffre1h
                        Form4.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            Form4.chiffre5.Text = chiffre4b
                            Form4.chiffre6.Text = chiffre1h
                        Else
                            Form4.chiffre5.Text = chiffre1h
                            Form4.chiffre6.Text = chiffre4b
                        End If
                        Form4.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            Form4.chiffre5.Text = chiffre4b
                            Form4.chiffre6.Text = chiffre1h
                        Else
                            Form4.chiffre5.Text = chiffre1h
                            Form4.chiffre6.Text = chiffre4b
                        End If
                        Form4.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            Form4.chiffre5.Text = chiffre4b
                            Form4.chiffre6.Text = chiffre1h
                        Else
                            Form4.chiffre5.Text = chiffre1h
                            Form4.chiffre6.Text = chiffre4b
                        End If
                        Form4.signe3.Text = ":"

                    End If
                End If

                ' Unused rows are blanked and disabled exactly as in Form3.
                If trd2 = 0 Then
                    Form4.chiffre3.Text = "/"
                    Form4.chiffre4.Text = "/"
                    Form4.resultat2.Text = "/"
                    Form4.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    Form4.chiffre5.Text = "/"
                    Form4.chiffre6.Text = "/"
                    Form4.resultat3.Text = "/"
                    Form4.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    Form4.total.Text = "/"
                    Form4.total.Enabled = False
                End If

                ' The nombrechiffre labels follow the same rule as Form3, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then

                    Form4.m1.Text = nombrechiffre & " x"
                    Form4.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        Form4.m3.Text = nombrechiffre & " x"
                        Form4.m4.Text = nombrechiffre & " x"

                    End If


                    If trh2 = 1 Then

                        Form4.m5.Text = nombrechiffre & " x"
                        Form4.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If

        End If


        ' Third attempt, reached only when neither side placement matched: the piece is meant to
        ' sit 53 pixels below a placed anchor in the same column, touching its b edge.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If (ctrl.Enabled = False) And (triangle26_4.Top < (socle1.Top - triangle1_1.Height)) Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()


                                ' The vertical offset of 53 is subtracted before applying the ±10
                                ' window. With an anchor at Top 100, Left 200, a drop at (160,
                                ' 195) gives 160 - 100 - 53 = 7 and a Left difference of -5, so it
                                ' snaps to (153, 200).
                                If ((triangle26_4.Top - ctrl.Top - 53) <= 10 And (triangle26_4.Top - ctrl.Top - 53) >= -10) And ((triangle26_4.Left - ctrl.Left) <= 10 And (triangle26_4.Left - ctrl.Left) >= -10) Then


                                    ' A b edge is accepted for colour 1 or 4. Its number,
                                    ' chiffre2b, is paired with this piece's h number in row one.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                        Call chiffrage()

                                        chiffre2b = chiffreb

                                        ' The piece snaps to exactly 53 pixels below the anchor,
                                        ' which the exact-equality neighbour checks that follow
                                        ' depend on.
                                        Me.triangle26_4.Top = ctrl.Top + 53
                                        Me.triangle26_4.Left = ctrl.Left
                                        Me.triangle26_4.Enabled = False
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

            ' In this position the left neighbour, exactly 30 pixels left on the same Top, must
            ' show a d edge of colour 3 or 4. Its number becomes chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()


                                    If ((triangle26_4.Left - 30) = ctrl2.Left) And (triangle26_4.Top = ctrl2.Top) Then


                                        If couleur = 3 Or couleur = 4 Then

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

            ' The right neighbour, exactly 30 pixels right on the same Top, must show a g edge of
            ' colour 2 or 4. Unlike the side attempts, its number fills the third row as chiffre4g
            ' instead of a b-edge number.
            If trg3 = 1 Then


                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()


                                    If ((triangle26_4.Left + 30) = ctrl3.Left) And (triangle26_4.Top = ctrl3.Top) Then


                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            Call chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1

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

            ' The overlap check is repeated for this attempt under the same rules.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If (triangle26_4.Top = ctrl4.Top) And (triangle26_4.Left = ctrl4.Left) And (ctrl4.Name <> "triangle26_4") Then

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

            ' Form5's pairings: chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g
            ' with chiffre1d.
            If trg3 = 1 Then

                Dim Form5 As New calculseul

                Form5.Show()
                Timer2.Enabled = True

                valide.Text = "1"

                If operation = 1 Then
                    Form5.chiffre1.Text = chiffre2b
                    Form5.chiffre2.Text = chiffre1h
                    Form5.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' The larger of the anchor's b number and this piece's h number is written
                    ' first for subtraction.
                    If chiffre2b > chiffre1h Then
                        Form5.chiffre1.Text = chiffre2b
                        Form5.chiffre2.Text = chiffre1h
                    Else
                        Form5.chiffre1.Text = chiffre1h
                        Form5.chiffre2.Text = chiffre2b
                    End If
                    Form5.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        Form5.chiffre1.Text = chiffre2b
                        Form5.chiffre2.Text = chiffre1h
                    Else
                        Form5.chiffre1.Text = chiffre1h
                        Form5.chiffre2.Text = chiffre2b
                    End If
                    Form5.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        Form5.chiffre1.Text = chiffre2b
                        Form5.chiffre2.Text = chiffre1h
                    Else
                        Form5.chiffre1.Text = chiffre1h
                        Form5.chiffre2.Text = chiffre2b
                    End If

                    Form5.signe1.Text = ":"

                End If


                ' Row two here comes from the left neighbour's d edge, the same pairing as in
                ' Form4.
                If trd3 = 1 Then

                    If operation = 1 Then
                        Form5.chiffre3.Text = chiffre3d
                        Form5.chiffre4.Text = chiffre1g
                        Form5.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            Form5.chiffre3.Text = chiffre3d
                            Form5.chiffre4.Text = chiffre1g
                        Else
                            Form5.chiffre3.Text = chiffre1g
                            Form5.chiffre4.Text = chiffre3d
                        End If
                        Form5.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            Form5.chiffre3.Text = chiffre3d
                            Form5.chiffre4.Text = chiffre1g
                        Else
                            Form5.chiffre3.Text = chiffre1g
                            Form5.chiffre4.Text = chiffre3d
                        End If
                        Form5.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Form5.chiffre3.Text = chiffre3d
                            Form5.chiffre4.Text = chiffre1g
                        Else
                            Form5.chiffre3.Text = chiffre1g
                            Form5.chiffre4.Text = chiffre3d
                        End If

                        Form5.signe2.Text = ":"
                    End If
                End If

                ' Row three here pairs the right neighbour's g number with this piece's d number,
                ' not the h pairing used by the other two forms.
                If trh3 = 1 Then

                    If operation = 1 Then
                        Form5.chiffre5.Text = chiffre4g
                        Form5.chiffre6.Text = chiffre1d
                        Form5.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            Form5.chiffre5.Text = chiffre4g
                            Form5.chiffre6.Text = chiffre1d
                        Else
                            Form5.chiffre5.Text = chiffre1d
                            Form5.chiffre6.Text = chiffre4g
                        End If
                        Form5.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            Form5.chiffre5.Text = chiffre4g
                            Form5.chiffre6.Text = chiffre1d
                        Else
                            Form5.chiffre5.Text = chiffre1d
                            Form5.chiffre6.Text = chiffre4g
                        End If
                        Form5.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        ' Division again puts the larger operand first.
                        If chiffre4g > chiffre1d Then
                            Form5.chiffre5.Text = chiffre4g
                            Form5.chiffre6.Text = chiffre1d
                        Else
                            Form5.chiffre5.Text = chiffre1d
                            Form5.chiffre6.Text = chiffre4g
                        End If
                        Form5.signe3.Text = ":"

                    End If
                End If

                ' Unused rows are blanked and disabled as in the other two forms.
                If trd3 = 0 Then
                    Form5.chiffre3.Text = "/"
                    Form5.chiffre4.Text = "/"
                    Form5.resultat2.Text = "/"
                    Form5.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    Form5.chiffre5.Text = "/"
                    Form5.chiffre6.Text = "/"
                    Form5.resultat3.Text = "/"
                    Form5.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    Form5.total.Text = "/"
                    Form5.total.Enabled = False
                End If

                ' The nombrechiffre labels follow the same rule, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then

                    Form5.m1.Text = nombrechiffre & " x"
                    Form5.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        Form5.m3.Text = nombrechiffre & " x"
                        Form5.m4.Text = nombrechiffre & " x"

                    End If


                    If trh3 = 1 Then

                        Form5.m5.Text = nombrechiffre & " x"
                        Form5.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If
        End If


        ' No anchor was close enough in any of the three placements, so the piece returns to
        ' triangle26_1's position. Its Enabled state is left as it was, since nothing disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle26_4.Top = triangle26_1.Top
            triangle26_4.Left = triangle26_1.Left

        End If

        ' Only a drop that reached the end with a snap increases the counter. Every rejection path
        ' above leaves through Exit Sub before this point. The label shows the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
