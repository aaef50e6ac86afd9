' Handles the release of the draggable piece triangle19_2 on the seul form. A release with button
' code 2 swaps the piece for triangle19_3; any other release tries to snap it onto the board held
' in Panel1. Placement is tried in three orders: to the right of a placed odd-suffix triangle,
' then to its left, then below it. Each later order runs only if the earlier ones found no anchor,
' and the trg flags carry that result from one phase to the next. Once snapped, the piece compares
' couleur codes with neighbours on its other sides, collects their values through chiffrage, and
' rejects the spot if a placed even-suffix triangle already sits there. A placement that passes
' opens a calculseul form with one to three operations whose sign comes from operation, and
' increments compteurtriangle; all of this shares class-level fields with couleur_triangle and
' chiffrage, so the order of assignments and calls matters.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Apart from the button-2 swap, the handler ends in one of two ways: triangle19_2 is snapped
    ''' next to an anchor and disabled, with a calculseul form shown, or triangle19_2 is moved back
    ''' onto triangle19_1's position.
    ''' </summary>
    Private Sub triangle19_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle19_2.MouseUpEvent
        ' Button code 2 does no placement at all: the piece is hidden, triangle19_3 is shown in
        ' its place, and BringToFront keeps the new piece from being drawn under the other
        ' controls.
        If e.button = 2 Then
            triangle19_2.Visible = False
            triangle19_3.Visible = True
            triangle19_3.BringToFront()
            Exit Sub

        End If

        ' _mouseDown is cleared only for button code 1; any other code besides 2 still runs the
        ' placement below with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are class fields, so they must be cleared on every release; otherwise a
        ' result left over from an earlier drop would steer the phases below and the form
        ' building.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own fixed operands. In every operation built below, chiffre1g is
        ' paired with a neighbour's d value, chiffre1d with a g value and chiffre1h with a b
        ' value.
        chiffre1g = 2
        chiffre1d = 2
        chiffre1h = 9

        ' First phase looks for a placed triangle that the piece was dropped just to the right of.
        ' a runs from 1 to 61 and b takes 1, 3 and 5, so only odd-suffix names are tried; a name
        ' with no matching control simply finds nothing.
        For a = 1 To 10 * 6 + 1
            For b = 1 To 3 * 2 - 1 Step 2
                ' Mid(triangle, 9, 12) drops the eight-letter prefix "triangle", so triangle5_3
                ' yields "5_3" and triangle12_1 yields "12_1"; the length 12 just has to cover the
                ' longest index pair.
                triangle = "triangle" & a & "_" & b

                ' Panel1.Controls is walked in full for each of the 183 names, and each later
                ' phase repeats the same walk.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then


                        ' Only disabled triangles count as placed anchors. The second test keeps
                        ' the drop above the base: with socle1.Top = 400 and triangle1_1.Height =
                        ' 50, the piece's Top must be under 350 for any anchor to be considered.
                        If ctrl.Enabled = False And triangle19_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' couleur1 is set to the anchor's d key, for example "coul5_3d",
                            ' before couleur_triangle is called, and the test below reads couleur
                            ' afterwards. This happens for every placed candidate, even ones far
                            ' from the drop.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' This is a ±10 pixel window around the spot 30 pixels right of the
                            ' anchor. Example: with the anchor at Top 205, Left 100 and the piece
                            ' at Top 200, Left 135, the offsets are -5 and 135 - 130 = 5, both
                            ' inside, so the piece snaps to Top 205, Left 130.
                            If triangle19_2.Top - ctrl.Top <= 10 And triangle19_2.Top - ctrl.Top >= -10 And triangle19_2.Left - (ctrl.Left + 30) <= 10 And triangle19_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' Against an anchor's d side, couleur 1 or 4 is accepted. In the
                                ' other checks 4 is also accepted, together with 3 for a g key and
                                ' 2 for a b key.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre gets the same key before chiffrage is called, and
                                    ' the value is then read from chiffred. The g and b checks
                                    ' read chiffreg and chiffreb the same way.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    ' chiffre2d becomes the first operand source for row 1 of the
                                    ' form, paired with chiffre1g.
                                    chiffre2d = chiffred

                                    ' Snapping writes the exact offset from the anchor. The
                                    ' neighbour searches below depend on this, because they
                                    ' compare positions with = rather than with a tolerance.
                                    triangle19_2.Top = ctrl.Top
                                    triangle19_2.Left = ctrl.Left + 30
                                    ' Disabling marks triangle19_2 as placed, which is the same
                                    ' state the searches use to recognise anchors. That is also
                                    ' why the overlap check has to skip triangle19_2's own name.
                                    triangle19_2.Enabled = False

                                    ' trg1 gates both neighbour searches and the form for this
                                    ' arrangement, and it stops the left and below phases from
                                    ' running. The loop keeps going after a match, so a later
                                    ' anchor in range of the new position can move the piece again
                                    ' and overwrite chiffre2d.
                                    trg1 = 1
                                Else
                                    ' An anchor in range with the wrong couleur ends the handler
                                    ' at once: the piece goes back to triangle19_1's position, no
                                    ' other anchor is tried, and the counter is left alone.
                                    triangle19_2.Top = triangle19_1.Top
                                    triangle19_2.Left = triangle19_1.Left
                                    Exit Sub
                                End If



                            End If

                        End If


                    End If


                Next
            Next
        Next
        ' Second phase for this arrangement: a placed triangle exactly 30 pixels right of the
        ' snapped piece is its d-side neighbour. That neighbour's g key must give couleur 3 or 4.
        If trg1 = 1 Then


            For c = 1 To 10 * 6 + 1
                For d = 1 To 3 * 2 - 1 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' Unlike the anchor search, the neighbour searches apply no test
                                ' against socle1.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Exact equality works only because the piece was just snapped to
                                ' a whole offset of its anchor; a neighbour that is off by even
                                ' one pixel is not found.
                                If triangle19_2.Left + 30 = ctrl2.Left And triangle19_2.Top = ctrl2.Top Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g feeds row 2 of the form together with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the snap: the piece returns to
                                        ' triangle19_1's position and is enabled again, so it no
                                        ' longer counts as placed.
                                        triangle19_2.Top = triangle19_1.Top
                                        triangle19_2.Left = triangle19_1.Left
                                        triangle19_2.Enabled = True
                                        Exit Sub
                                    End If


                                End If

                            End If


                        End If


                    Next
                Next
            Next

        End If
        ' Third phase: this looks for a placed triangle directly above the snapped piece. Its b
        ' key must give couleur 2 or 4, and its value becomes chiffre4b for row 3.
        If trg1 = 1 Then


            For f = 1 To 10 * 6 + 1
                For g = 1 To 3 * 2 - 1 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()


                                ' The neighbour sits 53 pixels higher at the same Left; for
                                ' example, a piece at Top 205, Left 130 looks for a triangle at
                                ' Top 152, Left 130.
                                If triangle19_2.Top - 53 = ctrl3.Top And triangle19_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb


                                        trh1 = 1
                                    Else
                                        triangle19_2.Top = triangle19_1.Top
                                        triangle19_2.Left = triangle19_1.Left
                                        triangle19_2.Enabled = True
                                        Exit Sub
                                    End If


                                End If

                            End If

                        End If

                    Next
                Next
            Next
        End If
        ' This overlap check runs whatever the phases above found. It walks the even suffixes 2, 4
        ' and 6, which include triangle19_2's own name; a placed one at exactly the same Top and
        ' Left means the spot is already taken.
        For h = 1 To 10 * 6 + 1
            For i = 2 To 3 * 2 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' triangle19_2 is disabled after a snap and always matches its own
                            ' position, so its name is excluded; without that, every successful
                            ' snap would be undone here.
                            If triangle19_2.Top = ctrl4.Top And triangle19_2.Left = ctrl4.Left And ctrl4.Name <> "triangle19_2" Then
                                ' Leaving here after the trg flags were set means no calculseul
                                ' form is shown and compteurtriangle is not incremented.
                                triangle19_2.Enabled = True
                                triangle19_2.Top = triangle19_1.Top
                                triangle19_2.Left = triangle19_1.Left
                                triangle19_2.Enabled = True
                                Exit Sub
                            End If

                        End If


                    End If


                Next
            Next
        Next
        ' This builds the exercise window for a piece placed right of its anchor. Row 1 is always
        ' filled; rows 2 and 3 are filled only when trd1 or trh1 found a neighbour.
        If trg1 = 1 Then
            ' A new calculseul instance is created for each accepted drop, so each one opens its
            ' own window.
            Dim url2 As New calculseul()
            url2.Show()
            ' Timer2 is started and valide is set to "1" on this form before the new window's
            ' fields are filled.
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":". Any
            ' other value leaves row 1's operands and sign untouched.
            If operation = 1 Then
                url2.chiffre1.Text = chiffre2d
                url2.chiffre2.Text = chiffre1g
                url2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the larger value goes first. For example, chiffre2d = 3 against
                ' chiffre1g = 2 gives 3 - 2, while chiffre2d = 1 gives 2 - 1.
                If chiffre2d > chiffre1g Then
                    url2.chiffre1.Text = chiffre2d
                    url2.chiffre2.Text = chiffre1g
                Else
                    url2.chiffre1.Text = chiffre1g
                    url2.chiffre2.Text = chiffre2d
                End If
                url2.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize with no argument reseeds from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal
                ' chance; the result decides which operand comes first for "x".
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    url2.chiffre1.Text = chiffre2d
                    url2.chiffre2.Text = chiffre1g
                Else
                    url2.chiffre1.Text = chiffre1g
                    url2.chiffre2.Text = chiffre2d
                End If
                url2.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' ":" uses the same larger-first rule as "-".
                If chiffre2d > chiffre1g Then
                    url2.chiffre1.Text = chiffre2d
                    url2.chiffre2.Text = chiffre1g
                Else
                    url2.chiffre1.Text = chiffre1g
                    url2.chiffre2.Text = chiffre2d
                End If
                url2.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's chiffre3g with chiffre1d, using the same
            ' ordering per operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    url2.chiffre3.Text = chiffre3g
                    url2.chiffre4.Text = chiffre1d
                    url2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then

                        url2.chiffre3.Text = chiffre3g
                        url2.chiffre4.Text = chiffre1d
                    Else
                        url2.chiffre3.Text = chiffre1d
                        url2.chiffre4.Text = chiffre3g
                    End If
                    url2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        url2.chiffre3.Text = chiffre3g
                        url2.chiffre4.Text = chiffre1d
                    Else
                        url2.chiffre3.Text = chiffre1d
                        url2.chiffre4.Text = chiffre3g
                    End If
                    url2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then

                        url2.chiffre3.Text = chiffre3g
                        url2.chiffre4.Text = chiffre1d
                    Else
                        url2.chiffre3.Text = chiffre1d
                        url2.chiffre4.Text = chiffre3g
                    End If
                    url2.signe2.Text = ":"

                End If

            End If

            ' Row 3 pairs the above neighbour's chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    url2.chiffre5.Text = chiffre4b
                    url2.chiffre6.Text = chiffre1h
                    url2.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then

                        url2.chiffre5.Text = chiffre4b
                        url2.chiffre6.Text = chiffre1h
                    Else
                        url2.chiffre5.Text = chiffre1h
                        url2.chiffre6.Text = chiffre4b
                    End If
                    url2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        url2.chiffre5.Text = chiffre4b
                        url2.chiffre6.Text = chiffre1h
                    Else
                        url2.chiffre5.Text = chiffre1h
                        url2.chiffre6.Text = chiffre4b
                    End If
                    url2.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then

                        url2.chiffre5.Text = chiffre4b
                        url2.chiffre6.Text = chiffre1h
                    Else
                        url2.chiffre5.Text = chiffre1h
                        url2.chiffre6.Text = chiffre4b
                    End If
                    url2.signe3.Text = ":"
                End If

            End If
            ' A row without a neighbour is filled with "/", and its result field is disabled so it
            ' cannot be filled in.
            If trd1 = 0 Then
                url2.chiffre3.Text = "/"
                url2.chiffre4.Text = "/"
                url2.resultat2.Text = "/"
                url2.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                url2.chiffre5.Text = "/"
                url2.chiffre6.Text = "/"
                url2.resultat3.Text = "/"
                url2.resultat3.Enabled = False
            End If
            ' When only row 1 exists, total is also blanked with "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                url2.total.Text = "/"
                url2.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand gets a "nombrechiffre x" label in
            ' front of it. m1 and m2 are always set; m3 to m6 are set only for rows that exist.
            If chiffremultiple = 1 Then
                url2.m1.Text = nombrechiffre & " x"
                url2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    url2.m3.Text = nombrechiffre & " x"
                    url2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    url2.m5.Text = nombrechiffre & " x"
                    url2.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If

        ' fin comparaison triangle1/2 


        If trg1 = 0 Then
            ' The left phase is reached only when no right-side anchor was found. Here the piece
            ' must sit about 30 pixels left of a placed odd-suffix triangle, and that anchor's g
            ' key must give couleur 3 or 4.
            For a = 1 To 10 * 6 + 1
                For b = 1 To 3 * 2 - 1 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And triangle19_2.Top < (socle1.Top - triangle1_1.Height) Then
                                ' This is the anchor's g key, for example "coul7_1g" for
                                ' triangle7_1.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The ±10 window is centred 30 pixels left of the anchor; an
                                ' anchor at Left 100 admits a piece whose Left is from 60 to 80.
                                If triangle19_2.Top - ctrl.Top <= 10 And triangle19_2.Top - ctrl.Top >= -10 And triangle19_2.Left - (ctrl.Left - 30) <= 10 And triangle19_2.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre2g is the anchor's value for row 1, paired with
                                        ' chiffre1d.
                                        chiffre2g = chiffreg

                                        triangle19_2.Top = ctrl.Top
                                        triangle19_2.Left = ctrl.Left - 30
                                        triangle19_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        ' An anchor in range with the wrong couleur sends the
                                        ' piece back and stops the handler, so the below phase is
                                        ' never tried.
                                        triangle19_2.Top = triangle19_1.Top
                                        triangle19_2.Left = triangle19_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If


                        End If
                    Next
                Next
            Next
            ' With the piece left of its anchor, the remaining neighbours are the triangle 30
            ' pixels further left (d key, couleur 1 or 4) and the one 53 pixels above (b key,
            ' couleur 2 or 4).
            If trg2 = 1 Then
                For c = 1 To 10 * 6 + 1
                    For d = 1 To 3 * 2 - 1 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    ' This is an exact test against the snapped Left minus 30; a
                                    ' match is stored in chiffre3d for row 2.
                                    If triangle19_2.Left - 30 = ctrl2.Left And triangle19_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle19_2.Top = triangle19_1.Top
                                            triangle19_2.Left = triangle19_1.Left
                                            triangle19_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If
            ' The above-neighbour check is the same as in the right-side arrangement and writes
            ' the same chiffre4b field.
            If trg2 = 1 Then


                For f = 1 To 10 * 6 + 1
                    For g = 1 To 3 * 2 - 1 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()


                                    If triangle19_2.Top - 53 = ctrl3.Top And triangle19_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb


                                            trh2 = 1
                                        Else
                                            triangle19_2.Top = triangle19_1.Top
                                            triangle19_2.Left = triangle19_1.Left
                                            triangle19_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next
                Next

            End If
            ' The overlap check runs again here because the earlier one ran before this phase
            ' snapped the piece; this one tests the new spot.
            For h = 1 To 10 * 6 + 1
                For i = 2 To 3 * 2 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle19_2.Top = ctrl4.Top And triangle19_2.Left = ctrl4.Left And ctrl4.Name <> "triangle19_2" Then
                                    triangle19_2.Enabled = True
                                    triangle19_2.Top = triangle19_1.Top
                                    triangle19_2.Left = triangle19_1.Left
                                    triangle19_2.Enabled = True
                                    Exit Sub
                                End If

                            End If


                        End If


                    Next
                Next
            Next
            ' In this window, row 1 pairs the anchor's chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h. The ordering
            ' rules for "-", "x" and ":" are the same as in the first window.
            If trg2 = 1 Then

                Dim urlm As New calculseul()
                urlm.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' Example with operation 2: chiffre2g = 1 against chiffre1d = 2 gives row 1 as 2 -
                ' 1.
                If operation = 1 Then
                    urlm.chiffre1.Text = chiffre2g
                    urlm.chiffre2.Text = chiffre1d
                    urlm.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        urlm.chiffre1.Text = chiffre2g
                        urlm.chiffre2.Text = chiffre1d
                    Else
                        urlm.chiffre1.Text = chiffre1d
                        urlm.chiffre2.Text = chiffre2g
                    End If
                    urlm.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        urlm.chiffre1.Text = chiffre2g
                        urlm.chiffre2.Text = chiffre1d
                    Else
                        urlm.chiffre1.Text = chiffre1d
                        urlm.chiffre2.Text = chiffre2g
                    End If
                    urlm.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        urlm.chiffre1.Text = chiffre2g
                        urlm.chiffre2.Text = chiffre1d
                    Else
                        urlm.chiffre1.Text = chiffre1d
                        urlm.chiffre2.Text = chiffre2g
                    End If
                    urlm.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        urlm.chiffre3.Text = chiffre3d
                        urlm.chiffre4.Text = chiffre1g
                        urlm.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            urlm.chiffre3.Text = chiffre3d
                            urlm.chiffre4.Text = chiffre1g
                        Else
                            urlm.chiffre3.Text = chiffre1g
                            urlm.chiffre4.Text = chiffre3d
                        End If
                        urlm.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            urlm.chiffre3.Text = chiffre3d
                            urlm.chiffre4.Text = chiffre1g
                        Else
                            urlm.chiffre3.Text = chiffre1g
                            urlm.chiffre4.Text = chiffre3d
                        End If
                        urlm.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            urlm.chiffre3.Text = chiffre3d
                            urlm.chiffre4.Text = chiffre1g
                        Else
                            urlm.chiffre3.Text = chiffre1g
                            urlm.chiffre4.Text = chiffre3d
                        End If
                        urlm.signe2.Text = ":"
                    End If

                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        urlm.chiffre5.Text = chiffre4b
                        urlm.chiffre6.Text = chiffre1h
                        urlm.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then

                            urlm.chiffre5.Text = chiffre4b
                            urlm.chiffre6.Text = chiffre1h
                        Else
                            urlm.chiffre5.Text = chiffre1h
                            urlm.chiffre6.Text = chiffre4b
                        End If
                        urlm.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            urlm.chiffre5.Text = chiffre4b
                            urlm.chiffre6.Text = chiffre1h
                        Else
                            urlm.chiffre5.Text = chiffre1h
                            urlm.chiffre6.Text = chiffre4b
                        End If
                        urlm.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then

                            urlm.chiffre5.Text = chiffre4b
                            urlm.chiffre6.Text = chiffre1h
                        Else
                            urlm.chiffre5.Text = chiffre1h
                            urlm.chiffre6.Text = chiffre4b
                        End If
                        urlm.signe3.Text = ":"

                    End If
                End If
                ' Missing rows and a lone row 1 are blanked in the same way as in the first
                ' window.
                If trd2 = 0 Then
                    urlm.chiffre3.Text = "/"
                    urlm.chiffre4.Text = "/"
                    urlm.resultat2.Text = "/"
                    urlm.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    urlm.chiffre5.Text = "/"
                    urlm.chiffre6.Text = "/"
                    urlm.resultat3.Text = "/"
                    urlm.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    urlm.total.Text = "/"
                    urlm.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    urlm.m1.Text = nombrechiffre & " x"
                    urlm.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        urlm.m3.Text = nombrechiffre & " x"
                        urlm.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        urlm.m5.Text = nombrechiffre & " x"
                        urlm.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

            ' COMPARAISON ENTRE GAUCHE ET MIDI SUR LA LIGNE +++++++++++++++++++++++++++++++++++++++++++++++
        End If
        ' The below phase is reached only when neither side phase found an anchor. The piece must
        ' be about 53 pixels below a placed odd-suffix triangle at about the same Left, and the
        ' anchor's b key must give couleur 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 10 * 6 + 1
                For b = 1 To 3 * 2 - 1 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And triangle19_2.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Example: with the anchor at Top 100, Left 100, a piece at Top
                                ' 158, Left 95 gives 158 - 100 - 53 = 5 and -5, both within ±10.
                                If triangle19_2.Top - ctrl.Top - 53 <= 10 And triangle19_2.Top - ctrl.Top - 53 >= -10 And triangle19_2.Left - ctrl.Left <= 10 And triangle19_2.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece snaps exactly 53 pixels under the anchor at
                                        ' the anchor's Left; with the example above that is Top
                                        ' 153, Left 100.
                                        triangle19_2.Top = ctrl.Top + 53
                                        triangle19_2.Left = ctrl.Left
                                        triangle19_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle19_2.Top = triangle19_1.Top
                                        triangle19_2.Left = triangle19_1.Left
                                        Exit Sub

                                    End If
                                End If

                            End If


                        End If

                    Next
                Next
            Next
            ' The neighbours here are the triangle 30 pixels to the left (d key, into chiffre3d)
            ' and the one 30 pixels to the right (g key, into chiffre4g). There is no above search
            ' because the anchor itself is above.
            If trg3 = 1 Then


                For c = 1 To 10 * 6 + 1
                    For d = 1 To 3 * 2 - 1 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' This is the neighbour 30 pixels to the left; its d key must
                                    ' give couleur 1 or 4.
                                    If triangle19_2.Left - 30 = ctrl2.Left And triangle19_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle19_2.Top = triangle19_1.Top
                                            triangle19_2.Left = triangle19_1.Left
                                            triangle19_2.Enabled = True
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


                For f = 1 To 10 * 6 + 1
                    For g = 1 To 3 * 2 - 1 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()


                                    ' This is the neighbour 30 pixels to the right; its g key must
                                    ' give couleur 3 or 4, and its value is kept in chiffre4g for
                                    ' row 3.
                                    If triangle19_2.Left + 30 = ctrl3.Left And triangle19_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg


                                            trh3 = 1
                                        Else
                                            triangle19_2.Top = triangle19_1.Top
                                            triangle19_2.Left = triangle19_1.Left
                                            triangle19_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If
            ' This overlap check tests the position the below phase snapped to.
            For h = 1 To 10 * 6 + 1
                For i = 2 To 3 * 2 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle19_2.Top = ctrl4.Top And triangle19_2.Left = ctrl4.Left And ctrl4.Name <> "triangle19_2" Then
                                    triangle19_2.Enabled = True
                                    triangle19_2.Top = triangle19_1.Top
                                    triangle19_2.Left = triangle19_1.Left
                                    triangle19_2.Enabled = True
                                    Exit Sub
                                End If

                            End If


                        End If


                    Next
                Next
            Next
            ' In this window, row 1 pairs the anchor's chiffre2b with chiffre1h, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim urlb As New calculseul()
                urlb.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' Example with operation 1: chiffre2b = 4 gives row 1 as 4 + 9, because chiffre1h
                ' is always 9.
                If operation = 1 Then
                    urlb.chiffre1.Text = chiffre2b
                    urlb.chiffre2.Text = chiffre1h
                    urlb.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        urlb.chiffre1.Text = chiffre2b
                        urlb.chiffre2.Text = chiffre1h
                    Else
                        urlb.chiffre1.Text = chiffre1h
                        urlb.chiffre2.Text = chiffre2b
                    End If
                    urlb.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        urlb.chiffre1.Text = chiffre2b
                        urlb.chiffre2.Text = chiffre1h
                    Else
                        urlb.chiffre1.Text = chiffre1h
                        urlb.chiffre2.Text = chiffre2b
                    End If
                    urlb.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        urlb.chiffre1.Text = chiffre2b
                        urlb.chiffre2.Text = chiffre1h
                    Else
                        urlb.chiffre1.Text = chiffre1h
                        urlb.chiffre2.Text = chiffre2b
                    End If
                    urlb.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        urlb.chiffre3.Text = chiffre3d
                        urlb.chiffre4.Text = chiffre1g
                        urlb.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            urlb.chiffre3.Text = chiffre3d
                            urlb.chiffre4.Text = chiffre1g
                        Else
                            urlb.chiffre3.Text = chiffre1g
                            urlb.chiffre4.Text = chiffre3d
                        End If
                        urlb.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            urlb.chiffre3.Text = chiffre3d
                            urlb.chiffre4.Text = chiffre1g
                        Else
                            urlb.chiffre3.Text = chiffre1g
                            urlb.chiffre4.Text = chiffre3d
                        End If
                        urlb.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            urlb.chiffre3.Text = chiffre3d
                            urlb.chiffre4.Text = chiffre1g
                        Else
                            urlb.chiffre3.Text = chiffre1g
                            urlb.chiffre4.Text = chiffre3d
                        End If
                        urlb.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        urlb.chiffre5.Text = chiffre4g
                        urlb.chiffre6.Text = chiffre1d
                        urlb.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            urlb.chiffre5.Text = chiffre4g
                            urlb.chiffre6.Text = chiffre1d
                        Else
                            urlb.chiffre5.Text = chiffre1d
                            urlb.chiffre6.Text = chiffre4g
                        End If
                        urlb.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            urlb.chiffre5.Text = chiffre4g
                            urlb.chiffre6.Text = chiffre1d
                        Else
                            urlb.chiffre5.Text = chiffre1d
                            urlb.chiffre6.Text = chiffre4g
                        End If
                        urlb.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            urlb.chiffre5.Text = chiffre4g
                            urlb.chiffre6.Text = chiffre1d
                        Else
                            urlb.chiffre5.Text = chiffre1d
                            urlb.chiffre6.Text = chiffre4g
                        End If
                        urlb.signe3.Text = ":"
                    End If

                End If
                ' Missing rows and a lone row 1 are blanked exactly as in the other two windows.
                If trd3 = 0 Then
                    urlb.chiffre3.Text = "/"
                    urlb.chiffre4.Text = "/"
                    urlb.resultat2.Text = "/"
                    urlb.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    urlb.chiffre5.Text = "/"
                    urlb.chiffre6.Text = "/"
                    urlb.resultat3.Text = "/"
                    urlb.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    urlb.total.Text = "/"
                    urlb.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    urlb.m1.Text = nombrechiffre & " x"
                    urlb.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        urlb.m3.Text = nombrechiffre & " x"
                        urlb.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        urlb.m5.Text = nombrechiffre & " x"
                        urlb.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' fin de la comparaison entre gauche et droit pour laligne du haut
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No phase found an anchor, so the piece is returned to triangle19_1's position.
            ' Enabled is not touched here because the piece is disabled only when a snap sets a
            ' trg flag.
            triangle19_2.Top = triangle19_1.Top
            triangle19_2.Left = triangle19_1.Left
        End If
        ' Any snap that got through every check counts as one placement, and compteur shows the
        ' running total.
        If (trg1 = 1 Or trg2 = 1) Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
