' Handles the mouse release on the triangle10_2 picture control of form jeua2. A right-button
' release hides it and brings triangle10_3 forward; any other release tries to attach it to an
' already placed odd-suffixed triangle in Panel1. Three attachment placements are tried in turn:
' to the right of a piece, to its left, or 53 pixels below it. Each later placement runs only if
' the earlier ones failed. Once placed, the handler looks for further neighbors and rejects any
' spot already taken by an even-suffixed piece. It then opens a calculseul form that pairs each
' matched neighbor number with one of this piece's three fixed numbers, and increments the shared
' placement counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Relies on form-level state shared with other handlers: operation picks the arithmetic sign,
    ''' chiffremultiple and nombrechiffre add multiplier labels, and compteurtriangle counts
    ''' placements. couleur_triangle and chiffrage exchange values through the fields
    ''' couleur1/couleur and chiffre/chiffred/chiffreg/chiffreb. Every rejection returns
    ''' triangle10_2 to triangle10_1's position and leaves with Exit Sub, which skips the counter
    ''' update at the end.
    ''' </summary>
    Private Sub triangle10_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle10_2.MouseUpEvent

        ' Button 2 swaps in triangle10_3 at the front. The checks below do not run for triangle10_2.
        If e.button = 2 Then
            triangle10_2.Visible = False
            triangle10_3.Visible = True
            triangle10_3.BringToFront()
            ' Leaving here skips all snapping, result forms and the counter, so triangle10_2 keeps
            ' whatever position it had before the release.
            Exit Sub
        End If

        ' Only a left-button release clears _mouseDown. Any other button except 2 still reaches
        ' the snapping logic below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' Every release starts with all nine flags at 0. trg1, trg2 and trg3 record which of the
        ' three attachment placements succeeded. trd and trh mark the second and third neighbor
        ' pairs found for that placement. Later blocks test these flags, so stale values from a
        ' previous release must not survive.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the three fixed numbers of this piece. chiffre1g is always paired with a
        ' neighbor's d value, chiffre1d with a neighbor's g value, and chiffre1h with a neighbor's
        ' b value, in all three placements below.
        chiffre1g = 2
        chiffre1d = 7
        chiffre1h = 3

        'recherche si le triangle10_2 est proche d'un triangle disponible
        For a = 1 To 61
            ' Builds the names triangleA_1, triangleA_3 and triangleA_5 for A from 1 to 61, which
            ' makes 183 candidate names. Each name is compared against every control in Panel1, so
            ' the cost grows with the number of controls times 183.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as candidates. This handler disables
                        ' triangle10_2 itself when it snaps, so Enabled = False marks a piece that
                        ' is fixed in place. The height test means snapping is considered only
                        ' while triangle10_2's top is more than triangle1_1's height above
                        ' socle1's top.
                        If ctrl.Enabled = False And triangle10_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-character prefix "triangle" and
                            ' keeps the rest. For example, "triangle10_3" gives "10_3", so
                            ' couleur1 becomes "coul10_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be assigned before this call, because the test below
                            ' reads couleur right after it.
                            couleur_triangle()

                            ' Accepts a drop within 10 pixels on each axis of the slot 30 pixels
                            ' to the right of ctrl. Example: ctrl at Left 100, Top 200 and
                            ' triangle10_2 at Left 135, Top 205 gives differences 5 and 5, so it
                            ' matches. Both ends of each range are inclusive.
                            If triangle10_2.Top - ctrl.Top <= 10 And triangle10_2.Top - ctrl.Top >= -10 And (triangle10_2.Left - (ctrl.Left + 30) <= 10 And triangle10_2.Left - (ctrl.Left + 30) >= -10) Then
                                ' On this side only couleur values 1 and 4 are accepted. Any other
                                ' value of a matching neighbor rejects the drop outright.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre is set to the same key as couleur1. The number is
                                    ' then read back from chiffred, so the assignment must come
                                    ' before the call and the read must come after it.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snaps to the exact slot. The neighbor searches below compare
                                    ' positions with plain equality, so they depend on this exact
                                    ' alignment. The loop does not exit here, so any later
                                    ' controls are tested against the snapped position.
                                    triangle10_2.Top = ctrl.Top
                                    triangle10_2.Left = ctrl.Left + 30
                                    ' Marks the piece as placed, using the same flag the candidate
                                    ' test above relies on for other pieces.
                                    triangle10_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A mismatch sends the piece back onto triangle10_1. Enabled
                                    ' is left as it is here.
                                    triangle10_2.Top = triangle10_1.Top
                                    triangle10_2.Left = triangle10_1.Left
                                    ' Skipping the rest also skips the overlap check, the result
                                    ' form and the counter.
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next

        'triangle suivant2
        If trg1 = 1 Then
            ' Looks for a placed piece exactly 30 pixels to the right at the same Top. No
            ' tolerance is used, because triangle10_2 was just snapped to exact coordinates.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbor on the right contributes its g value, which is
                                ' later paired with chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle10_2.Left + 30 = ctrl2.Left And triangle10_2.Top = ctrl2.Top Then
                                    ' Here couleur values 3 and 4 are accepted. Any other value
                                    ' undoes the snap, re-enables the piece and leaves.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Kept for the second line of the result form.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle10_2.Top = triangle10_1.Top
                                        triangle10_2.Left = triangle10_1.Left
                                        ' Re-enabling is needed because the snap above disabled
                                        ' the piece. Without it, the piece would stay marked as
                                        ' placed at triangle10_1's position.
                                        triangle10_2.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        'triangle suivant 4
        If trg1 = 1 Then
            ' Looks for a placed piece whose Top is exactly 53 pixels above and whose Left is the
            ' same. That piece's b value is paired with chiffre1h.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle10_2.Top - 53 = ctrl3.Top And triangle10_2.Left = ctrl3.Left Then
                                    ' Here couleur values 2 and 4 are accepted. Value 4 is
                                    ' accepted on all three sides in every search of this handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' Kept for the third line of the result form.
                                        chiffre4b = chiffreb

                                        ' Enables the third pair on the result form.
                                        trh1 = 1
                                    Else
                                        triangle10_2.Top = triangle10_1.Top
                                        triangle10_2.Left = triangle10_1.Left
                                        triangle10_2.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        'cherche si recouvre autre chose
        For h = 1 To 61
            ' Even suffixes _2, _4 and _6 name the pieces checked for overlap. If any of them is
            ' placed at exactly triangle10_2's new position, the drop is undone.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle10_2 itself is among the generated names (h = 10, i = 2) and
                            ' may already be disabled by the snap. The name test keeps it from
                            ' colliding with itself.
                            If triangle10_2.Top = ctrl4.Top And triangle10_2.Left = ctrl4.Left And ctrl4.Name <> "triangle10_2" Then

                                ' Restores the piece as unplaced at triangle10_1's position. Exit
                                ' Sub then means no result form is opened and the counter stays
                                ' unchanged.
                                triangle10_2.Enabled = True
                                triangle10_2.Top = triangle10_1.Top
                                triangle10_2.Left = triangle10_1.Left
                                triangle10_2.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        'Cacul  ****************************************************************************************************
        If trg1 = 1 Then

            ' A new calculseul form is created for each successful drop, so repeated drops open
            ' separate windows.
            Dim resultatseul As New calculseul

            ' Show is non-modal, so the form is visible while the fields below are filled in.
            resultatseul.Show()

            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other
            ' value leaves the first line without numbers or a sign.
            If operation = 1 Then

                resultatseul.chiffre1.Text = chiffre2d
                resultatseul.chiffre2.Text = chiffre1g
                resultatseul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the larger number goes first. Example: chiffre2d = 5 gives "5 -
                ' 2", while chiffre2d = 1 gives "2 - 1". When the two are equal, the Else branch
                ' puts chiffre1g first, which shows the same numbers.
                If chiffre2d > chiffre1g Then

                    resultatseul.chiffre1.Text = chiffre2d
                    resultatseul.chiffre2.Text = chiffre1g

                Else
                    resultatseul.chiffre1.Text = chiffre1g
                    resultatseul.chiffre2.Text = chiffre2d
                End If

                resultatseul.signe1.Text = "-"


            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so 2 *
                ' Rnd() + 1 falls in [1, 3) and Int gives 1 or 2. This chooses one of the two
                ' operand orders for the product with equal odds.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    resultatseul.chiffre1.Text = chiffre2d
                    resultatseul.chiffre2.Text = chiffre1g
                Else
                    resultatseul.chiffre1.Text = chiffre1g
                    resultatseul.chiffre2.Text = chiffre2d
                End If

                resultatseul.signe1.Text = "x"


            ElseIf operation = 4 Then

                ' Division also puts the larger number first, following the same comparison as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    resultatseul.chiffre1.Text = chiffre2d
                    resultatseul.chiffre2.Text = chiffre1g
                Else
                    resultatseul.chiffre1.Text = chiffre1g
                    resultatseul.chiffre2.Text = chiffre2d
                End If

                resultatseul.signe1.Text = ":"

            End If

            'calcul triangle5 op2
            If trd1 = 1 Then
                ' The second line is filled only when a right-hand neighbor was matched. It uses
                ' that neighbor's g value with chiffre1d and the same sign rules as the first
                ' line.
                If operation = 1 Then
                    resultatseul.chiffre3.Text = chiffre3g
                    resultatseul.chiffre4.Text = chiffre1d
                    resultatseul.signe2.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        resultatseul.chiffre3.Text = chiffre3g
                        resultatseul.chiffre4.Text = chiffre1d

                    Else
                        resultatseul.chiffre3.Text = chiffre1d
                        resultatseul.chiffre4.Text = chiffre3g
                    End If

                    resultatseul.signe2.Text = "-"


                ElseIf operation = 3 Then

                    ' Each line draws its own random order, so the lines of one form can differ in
                    ' order.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        resultatseul.chiffre3.Text = chiffre3g
                        resultatseul.chiffre4.Text = chiffre1d
                    Else
                        resultatseul.chiffre3.Text = chiffre1d
                        resultatseul.chiffre4.Text = chiffre3g
                    End If

                    resultatseul.signe2.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        resultatseul.chiffre3.Text = chiffre3g
                        resultatseul.chiffre4.Text = chiffre1d
                    Else
                        resultatseul.chiffre3.Text = chiffre1d
                        resultatseul.chiffre4.Text = chiffre3g
                    End If

                    resultatseul.signe2.Text = ":"
                End If

            End If

            'calcul triangle6 op3
            If trh1 = 1 Then
                ' The third line is filled only when the piece 53 pixels above was matched,
                ' pairing its b value with chiffre1h.
                If operation = 1 Then

                    resultatseul.chiffre5.Text = chiffre4b
                    resultatseul.chiffre6.Text = chiffre1h
                    resultatseul.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then

                        resultatseul.chiffre5.Text = chiffre4b
                        resultatseul.chiffre6.Text = chiffre1h

                    Else
                        resultatseul.chiffre5.Text = chiffre1h
                        resultatseul.chiffre6.Text = chiffre4b
                    End If

                    resultatseul.signe3.Text = "-"


                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        resultatseul.chiffre5.Text = chiffre4b
                        resultatseul.chiffre6.Text = chiffre1h
                    Else
                        resultatseul.chiffre5.Text = chiffre1h
                        resultatseul.chiffre6.Text = chiffre4b
                    End If

                    resultatseul.signe3.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        resultatseul.chiffre5.Text = chiffre4b
                        resultatseul.chiffre6.Text = chiffre1h
                    Else
                        resultatseul.chiffre5.Text = chiffre1h
                        resultatseul.chiffre6.Text = chiffre4b
                    End If

                    resultatseul.signe3.Text = ":"

                End If

            End If

            ' With no second pair, the line shows "/" and its answer field is disabled. It is
            ' therefore not left empty and editable.
            If trd1 = 0 Then
                resultatseul.chiffre3.Text = "/"
                resultatseul.chiffre4.Text = "/"
                resultatseul.resultat2.Text = "/"
                resultatseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                resultatseul.chiffre5.Text = "/"
                resultatseul.chiffre6.Text = "/"
                resultatseul.resultat3.Text = "/"
                resultatseul.resultat3.Enabled = False
            End If

            ' The total field is blanked and disabled only when both extra lines are absent. A
            ' single extra pair keeps it active.
            If trd1 = 0 And trh1 = 0 Then
                resultatseul.total.Text = "/"
                resultatseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand gets a prefix label made from
            ' nombrechiffre followed by " x". Labels m3 to m6 are set only for lines that actually
            ' have a pair.
            If chiffremultiple = 1 Then
                resultatseul.m1.Text = nombrechiffre & " x"
                resultatseul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    resultatseul.m3.Text = nombrechiffre & " x"
                    resultatseul.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    resultatseul.m5.Text = nombrechiffre & " x"
                    resultatseul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        'Calcul triangle G*******************************************************************************************

        If trg1 = 0 Then

            'recherche si le triangle gauche est recouvert
            For a = 1 To 61
                ' This branch runs only when the right-hand placement failed. It mirrors that
                ' search with the slot 30 pixels to the left of ctrl.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b    'verification que le triangle cliqué est situé dans le alvatra
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle10_2.Top < socle1.Top - triangle1_1.Height Then
                                ' This time the g value of ctrl is used, and it is later paired
                                ' with chiffre1d.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Same 10-pixel tolerance as before, measured against ctrl.Left -
                                ' 30. Example: ctrl at Left 100 and triangle10_2 at Left 62 gives
                                ' a difference of -8, which is accepted.
                                If triangle10_2.Top - ctrl.Top <= 10 And triangle10_2.Top - ctrl.Top >= -10 And triangle10_2.Left - (ctrl.Left - 30) <= 10 And triangle10_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Here couleur values 3 and 4 are accepted.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        ' Snaps 30 pixels left of ctrl at ctrl's Top, so the
                                        ' searches below can use exact equality.
                                        triangle10_2.Top = ctrl.Top
                                        triangle10_2.Left = ctrl.Left - 30
                                        triangle10_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this placement. It is never
                                        ' reset in this handler.
                                        gauche = 1

                                    Else
                                        triangle10_2.Top = triangle10_1.Top
                                        triangle10_2.Left = triangle10_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            'triangle suivant1
            If trg2 = 1 Then
                ' Looks for a placed piece exactly 30 pixels to the left, whose d value is paired
                ' with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle10_2.Left - 30 = ctrl2.Left And triangle10_2.Top = ctrl2.Top Then
                                        ' Here couleur values 1 and 4 are accepted. A mismatch
                                        ' undoes the snap, re-enables the piece and leaves.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle10_2.Top = triangle10_1.Top
                                            triangle10_2.Left = triangle10_1.Left
                                            triangle10_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            'triangle suivant3
            If trg2 = 1 Then
                ' Looks for the piece exactly 53 pixels above, the same test as in the right-hand
                ' placement, and pairs its b value with chiffre1h.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle10_2.Top - 53 = ctrl3.Top And triangle10_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            ' This shares the field chiffre4b with the right-hand
                                            ' placement. Only one placement runs per release, so
                                            ' the two do not mix.
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle10_2.Top = triangle10_1.Top
                                            triangle10_2.Left = triangle10_1.Left
                                            triangle10_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            '.............................................................................................
            'Fin recherche triangle suivant111111111111111111111111111111111111111111111111111111111111111111
            For h = 1 To 61
                ' Same overlap check as before, now applied to the left-hand position.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle10_2.Top = ctrl4.Top And triangle10_2.Left = ctrl4.Left And ctrl4.Name <> "triangle10_2" Then

                                    triangle10_2.Enabled = True
                                    triangle10_2.Top = triangle10_1.Top
                                    triangle10_2.Left = triangle10_1.Left
                                    triangle10_2.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next


            If trg2 = 1 Then

                Dim resultatseul2 As New calculseul

                resultatseul2.Show()
                If operation = 1 Then

                    resultatseul2.chiffre1.Text = chiffre2g
                    resultatseul2.chiffre2.Text = chiffre1d
                    resultatseul2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Subtraction again puts the larger value first. Example: chiffre2g = 9
                    ' against chiffre1d = 7 gives "9 - 7".
                    If chiffre2g > chiffre1d Then

                        resultatseul2.chiffre1.Text = chiffre2g
                        resultatseul2.chiffre2.Text = chiffre1d

                    Else
                        resultatseul2.chiffre1.Text = chiffre1d
                        resultatseul2.chiffre2.Text = chiffre2g
                    End If

                    resultatseul2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        resultatseul2.chiffre1.Text = chiffre2g
                        resultatseul2.chiffre2.Text = chiffre1d
                    Else
                        resultatseul2.chiffre1.Text = chiffre1d
                        resultatseul2.chiffre2.Text = chiffre2g
                    End If

                    resultatseul2.signe1.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        resultatseul2.chiffre1.Text = chiffre2g
                        resultatseul2.chiffre2.Text = chiffre1d
                    Else
                        resultatseul2.chiffre1.Text = chiffre1d
                        resultatseul2.chiffre2.Text = chiffre2g
                    End If

                    resultatseul2.signe1.Text = ":"

                End If

                ' The second line appears only if the left neighbor's d value was matched.
                If trd2 = 1 Then
                    If operation = 1 Then

                        resultatseul2.chiffre3.Text = chiffre3d
                        resultatseul2.chiffre4.Text = chiffre1g
                        resultatseul2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            resultatseul2.chiffre3.Text = chiffre3d
                            resultatseul2.chiffre4.Text = chiffre1g

                        Else
                            resultatseul2.chiffre3.Text = chiffre1g
                            resultatseul2.chiffre4.Text = chiffre3d
                        End If

                        resultatseul2.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            resultatseul2.chiffre3.Text = chiffre3d
                            resultatseul2.chiffre4.Text = chiffre1g
                        Else
                            resultatseul2.chiffre3.Text = chiffre1g
                            resultatseul2.chiffre4.Text = chiffre3d
                        End If

                        resultatseul2.signe2.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            resultatseul2.chiffre3.Text = chiffre3d
                            resultatseul2.chiffre4.Text = chiffre1g
                        Else
                            resultatseul2.chiffre3.Text = chiffre1g
                            resultatseul2.chiffre4.Text = chiffre3d
                        End If

                        resultatseul2.signe2.Text = ":"
                    End If
                End If

                ' The third line appears only if the piece above was matched.
                If trh2 = 1 Then

                    If operation = 1 Then

                        resultatseul2.chiffre5.Text = chiffre4b
                        resultatseul2.chiffre6.Text = chiffre1h
                        resultatseul2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then

                            resultatseul2.chiffre5.Text = chiffre4b
                            resultatseul2.chiffre6.Text = chiffre1h

                        Else
                            resultatseul2.chiffre5.Text = chiffre1h
                            resultatseul2.chiffre6.Text = chiffre4b
                        End If

                        resultatseul2.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            resultatseul2.chiffre5.Text = chiffre4b
                            resultatseul2.chiffre6.Text = chiffre1h
                        Else
                            resultatseul2.chiffre5.Text = chiffre1h
                            resultatseul2.chiffre6.Text = chiffre4b
                        End If

                        resultatseul2.signe3.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            resultatseul2.chiffre5.Text = chiffre4b
                            resultatseul2.chiffre6.Text = chiffre1h
                        Else
                            resultatseul2.chiffre5.Text = chiffre1h
                            resultatseul2.chiffre6.Text = chiffre4b
                        End If

                        resultatseul2.signe3.Text = ":"

                    End If

                End If

                ' Missing pairs are shown as "/" with their answer fields disabled, as on the
                ' first form.
                If trd2 = 0 Then
                    resultatseul2.chiffre3.Text = "/"
                    resultatseul2.chiffre4.Text = "/"
                    resultatseul2.resultat2.Text = "/"
                    resultatseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    resultatseul2.chiffre5.Text = "/"
                    resultatseul2.chiffre6.Text = "/"
                    resultatseul2.resultat3.Text = "/"
                    resultatseul2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    resultatseul2.total.Text = "/"
                    resultatseul2.total.Enabled = False
                End If

                ' Multiplier labels follow the same rule, added only for lines that have a pair.
                If chiffremultiple = 1 Then
                    resultatseul2.m1.Text = nombrechiffre & " x"
                    resultatseul2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        resultatseul2.m3.Text = nombrechiffre & " x"
                        resultatseul2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        resultatseul2.m5.Text = nombrechiffre & " x"
                        resultatseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If


        End If

        'Calcul triangle B*****************************************************************************
        If trg1 = 0 And trg2 = 0 Then

            'recherche si le triangle base est recouvert
            For a = 1 To 61
                ' Runs only when neither side placement succeeded. It tries to place triangle10_2
                ' directly below a placed piece.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Uses the same height limit above socle1 as the other first-stage
                            ' searches.
                            If ctrl.Enabled = False And triangle10_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The b value of the piece above is used, and it is paired with
                                ' chiffre1h.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The target slot is 53 pixels below ctrl, with a 10-pixel
                                ' tolerance on each axis. Example: ctrl at Top 100, Left 40 and
                                ' triangle10_2 at Top 160, Left 45 gives 160 - 100 - 53 = 7 and 5,
                                ' so it is accepted.
                                If triangle10_2.Top - ctrl.Top - 53 <= 10 And triangle10_2.Top - ctrl.Top - 53 >= -10 And (triangle10_2.Left - ctrl.Left <= 10 And triangle10_2.Left - ctrl.Left >= -10) Then
                                    ' Here couleur values 2 and 4 are accepted.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        ' Snaps exactly 53 pixels below ctrl, so the later
                                        ' neighbor searches and the overlap test can use exact
                                        ' equality.
                                        triangle10_2.Top = ctrl.Top + 53
                                        triangle10_2.Left = ctrl.Left
                                        triangle10_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle10_2.Top = triangle10_1.Top
                                        triangle10_2.Left = triangle10_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            'triangle suivant5
            If trg3 = 1 Then
                ' Looks for a placed piece exactly 30 pixels to the left, whose d value is paired
                ' with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Same offset test as in the left-hand placement's neighbor
                                    ' search.
                                    If triangle10_2.Left - 30 = ctrl2.Left And triangle10_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle10_2.Top = triangle10_1.Top
                                            triangle10_2.Left = triangle10_1.Left
                                            triangle10_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            'triangle suivant6
            If trg3 = 1 Then
                ' Looks for a placed piece exactly 30 pixels to the right, whose g value is paired
                ' with chiffre1d.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle10_2.Left + 30 = ctrl3.Left And triangle10_2.Top = ctrl3.Top Then
                                        ' Here couleur values 3 and 4 are accepted. Any other
                                        ' value undoes the placement.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' This placement uses chiffre4g rather than chiffre4b
                                            ' for its third pair.
                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            triangle10_2.Top = triangle10_1.Top
                                            triangle10_2.Left = triangle10_1.Left
                                            triangle10_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            'cherche si recouvre autre chose
            For h = 1 To 61
                ' Overlap check for the position below ctrl.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle10_2.Top = ctrl4.Top And triangle10_2.Left = ctrl4.Left And ctrl4.Name <> "triangle10_2" Then
                                    triangle10_2.Enabled = True
                                    triangle10_2.Top = triangle10_1.Top
                                    triangle10_2.Left = triangle10_1.Left
                                    triangle10_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            If trg3 = 1 Then
                Dim resultatseul15 As New calculseul
                resultatseul15.Show()

                If operation = 1 Then
                    resultatseul15.chiffre1.Text = chiffre2b
                    resultatseul15.chiffre2.Text = chiffre1h
                    resultatseul15.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Subtraction and division both order by size. With chiffre2b = 1 against
                    ' chiffre1h = 3, the line reads "3 - 1".
                    If chiffre2b > chiffre1h Then
                        resultatseul15.chiffre1.Text = chiffre2b
                        resultatseul15.chiffre2.Text = chiffre1h
                    Else
                        resultatseul15.chiffre1.Text = chiffre1h
                        resultatseul15.chiffre2.Text = chiffre2b
                    End If

                    resultatseul15.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        resultatseul15.chiffre1.Text = chiffre2b
                        resultatseul15.chiffre2.Text = chiffre1h
                    Else
                        resultatseul15.chiffre1.Text = chiffre1h
                        resultatseul15.chiffre2.Text = chiffre2b
                    End If

                    resultatseul15.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        resultatseul15.chiffre1.Text = chiffre2b
                        resultatseul15.chiffre2.Text = chiffre1h
                    Else
                        resultatseul15.chiffre1.Text = chiffre1h
                        resultatseul15.chiffre2.Text = chiffre2b
                    End If

                    resultatseul15.signe1.Text = ":"

                End If

                'OP2

                If trd3 = 1 Then
                    ' The second line depends on trd3, the left neighbor found for this placement.
                    If operation = 1 Then

                        resultatseul15.chiffre3.Text = chiffre3d
                        resultatseul15.chiffre4.Text = chiffre1g
                        resultatseul15.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            resultatseul15.chiffre3.Text = chiffre3d
                            resultatseul15.chiffre4.Text = chiffre1g

                        Else
                            resultatseul15.chiffre3.Text = chiffre1g
                            resultatseul15.chiffre4.Text = chiffre3d
                        End If

                        resultatseul15.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            resultatseul15.chiffre3.Text = chiffre3d
                            resultatseul15.chiffre4.Text = chiffre1g
                        Else
                            resultatseul15.chiffre3.Text = chiffre1g
                            resultatseul15.chiffre4.Text = chiffre3d
                        End If

                        resultatseul15.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            resultatseul15.chiffre3.Text = chiffre3d
                            resultatseul15.chiffre4.Text = chiffre1g
                        Else
                            resultatseul15.chiffre3.Text = chiffre1g
                            resultatseul15.chiffre4.Text = chiffre3d
                        End If

                        resultatseul15.signe2.Text = ":"
                    End If
                End If


                'OP3
                If trh3 = 1 Then
                    ' The third line depends on trh3, the right neighbor found for this placement.
                    If operation = 1 Then

                        resultatseul15.chiffre5.Text = chiffre4g
                        resultatseul15.chiffre6.Text = chiffre1d
                        resultatseul15.signe3.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then

                            resultatseul15.chiffre5.Text = chiffre4g
                            resultatseul15.chiffre6.Text = chiffre1d

                        Else
                            resultatseul15.chiffre5.Text = chiffre1d
                            resultatseul15.chiffre6.Text = chiffre4g
                        End If

                        resultatseul15.signe3.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            resultatseul15.chiffre5.Text = chiffre4g
                            resultatseul15.chiffre6.Text = chiffre1d
                        Else
                            resultatseul15.chiffre5.Text = chiffre1d
                            resultatseul15.chiffre6.Text = chiffre4g
                        End If

                        resultatseul15.signe3.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            resultatseul15.chiffre5.Text = chiffre4g
                            resultatseul15.chiffre6.Text = chiffre1d
                        Else
                            resultatseul15.chiffre5.Text = chiffre1d
                            resultatseul15.chiffre6.Text = chiffre4g
                        End If

                        resultatseul15.signe3.Text = ":"

                    End If

                End If

                ' Unmatched lines are blanked with "/" and disabled, as on the other forms.
                If trd3 = 0 Then
                    resultatseul15.chiffre3.Text = "/"
                    resultatseul15.chiffre4.Text = "/"
                    resultatseul15.resultat2.Text = "/"
                    resultatseul15.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    resultatseul15.chiffre5.Text = "/"
                    resultatseul15.chiffre6.Text = "/"
                    resultatseul15.resultat3.Text = "/"
                    resultatseul15.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    resultatseul15.total.Text = "/"
                    resultatseul15.total.Enabled = False
                End If


                ' Multiplier labels are added only to lines that have pairs.
                If chiffremultiple = 1 Then
                    resultatseul15.m1.Text = nombrechiffre & " x"
                    resultatseul15.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        resultatseul15.m3.Text = nombrechiffre & " x"
                        resultatseul15.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        resultatseul15.m5.Text = nombrechiffre & " x"
                        resultatseul15.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '............................................................................................
        'Si le triangle ne recouvre rien
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No placement matched, so the piece goes back to triangle10_1's position. Enabled is
            ' not changed here.
            triangle10_2.Top = triangle10_1.Top
            triangle10_2.Left = triangle10_1.Left
        End If

        'compteur
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            ' The counter increases only when a placement survived every rejection path. Any Exit
            ' Sub above bypasses this block.
            compteurtriangle = compteurtriangle + 1
            ' Assigning the number to Text relies on Visual Basic's implicit conversion to a
            ' string.
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
