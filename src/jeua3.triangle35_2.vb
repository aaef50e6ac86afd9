' Handles the release of a draggable triangle piece on Panel1. It tries to snap the piece against
' a piece already placed there and, when the piece fits, opens a calculseul exercise window built
' from the matching edge numbers. Three placement attempts run in a fixed order: 30 pixels right
' of a placed piece, then 30 pixels left of one, then 53 pixels below one. Each later attempt runs
' only if the earlier ones did not snap. Each attempt snaps, checks the other two edges against
' neighbours, rejects overlaps and only then fills the window; a colour mismatch or an overlap
' returns the piece to triangle35_1's position and leaves the handler. The class-level flags trg1
' to trh3 and the chiffre fields carry results from stage to stage, and a successful snap
' increments the visible counter.
Partial Public Class jeua3
    Inherits Form

    Private Sub triangle35_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle35_2.MouseUpEvent
        ' A right-button release swaps this piece for triangle35_3. The snap search below does not
        ' run after a right release.
        If e.button = 2 Then
            ' triangle35_3 is shown wherever it already sits; nothing here moves it onto
            ' triangle35_2's spot or changes either piece's Enabled state.
            triangle35_2.Visible = False
            triangle35_3.Visible = True
            triangle35_3.BringToFront()
            ' Leaving here also skips clearing _mouseDown, which only the left-button branch below
            ' does.
            Exit Sub
        End If


        ' Only a left release clears the drag flag. A release of any button other than 1 or 2
        ' still runs the whole snap search with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False


        End If


        ' These flags are class fields read again near the end of the handler. Resetting them on
        ' every release keeps a snap found on an earlier drop from opening a window or raising the
        ' counter now. trg1, trg2 and trg3 record which placement attempt snapped; the trd and trh
        ' flags record whether that attempt's second and third rows found a neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own edge numbers. In all three attempts chiffre1g is paired with
        ' a value read from a d key, chiffre1d with one read from a g key and chiffre1h with one
        ' read from a b key, each time as the other operand of one window row.
        chiffre1g = 9
        chiffre1d = 3
        chiffre1h = 4


        ' First attempt. Only names with odd suffixes (1, 3, 5) from 1 to 61 are built, so
        ' even-suffixed pieces, this one included, are never snap targets. Each name is looked up
        ' by scanning all of Panel1's controls. Example: a = 12, b = 3 gives triangle12_3.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' The name is kept in the class field triangle because the colour and number keys
                ' below are cut from it.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The Top test allows a snap
                        ' only when the piece was dropped higher than socle1's top by at least one
                        ' piece height (triangle1_1.Height), so a release down on the base area
                        ' never snaps in this attempt.
                        If ctrl.Enabled = False And triangle35_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 removes the eight-letter prefix "triangle", and
                            ' the length 12 is enough to keep the whole suffix. For triangle12_3
                            ' the key is coul12_3d. couleur_triangle is called with that key in
                            ' couleur1, and couleur is read after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a ±10 pixel window around the spot 30 pixels right of the
                            ' placed piece. Example: ctrl at Top 100, Left 200 and a drop at Top
                            ' 106, Left 224 give differences 6 and 224 − 230 = −6. Both are inside
                            ' the window, so the piece is aligned to Top 100, Left 230.
                            If triangle35_2.Top - ctrl.Top <= 10 And triangle35_2.Top - ctrl.Top >= -10 And triangle35_2.Left - (ctrl.Left + 30) <= 10 And triangle35_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 2 or 4 accepts this edge. The g-key checks accept 3
                                ' or 4 and the b-key checks accept 1 or 4, so couleur 4 is
                                ' accepted on every edge.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage is called with the same key in chiffre, and its
                                    ' chiffred result becomes the first operand of row one.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' The piece is placed exactly on the computed spot so the
                                    ' exact-coordinate neighbour and overlap checks below can line
                                    ' up with it.
                                    triangle35_2.Top = ctrl.Top
                                    triangle35_2.Left = ctrl.Left + 30



                                    ' Disabling the piece marks it as placed, which is the same
                                    ' test the scans apply to other pieces. The loops keep running
                                    ' after this, now comparing against the snapped position.
                                    triangle35_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour at the snap spot sends the piece back onto
                                    ' triangle35_1's position and ends the handler, so no window
                                    ' opens and the counter stays the same.
                                    triangle35_2.Top = triangle35_1.Top
                                    triangle35_2.Left = triangle35_1.Left

                                    Exit Sub

                                End If

                            End If

                        End If

                    End If
                Next
            Next

        Next

        ' Neighbours are searched only after a snap, because these checks compare exact
        ' coordinates that only a snapped position matches.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d


                    ' The same name-then-scan lookup is used as in the first pass, with odd
                    ' suffixes only.
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The key now ends in g. For a neighbour named triangle20_1 it is
                                ' coul20_1g.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' There is no tolerance here. A placed piece whose Left is 30 more
                                ' than this piece's, with an equal Top, sits directly to its
                                ' right. Example: this piece snapped at Left 230 matches a placed
                                ' piece at Left 260.
                                If triangle35_2.Left + 30 = ctrl2.Left And triangle35_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffre3g becomes the first operand of row two, paired
                                        ' with chiffre1d, and trd1 makes that row show.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' The snap had already disabled the piece, so this revert
                                        ' enables it again so it can be dragged back out.
                                        triangle35_2.Top = triangle35_1.Top
                                        triangle35_2.Left = triangle35_1.Left

                                        triangle35_2.Enabled = True

                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next
        End If

        ' This third edge is checked independently of the second, so row three can appear even
        ' when row two stays empty.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' A placed piece 53 pixels higher at the same Left is the one
                                ' above, and its b key is read. Example: this piece snapped at Top
                                ' 100 matches a placed piece at Top 47.
                                If triangle35_2.Top - 53 = ctrl3.Top And triangle35_2.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()

                                        ' chiffre4b feeds row three, paired with chiffre1h.
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        triangle35_2.Top = triangle35_1.Top
                                        triangle35_2.Left = triangle35_1.Left
                                        triangle35_2.Enabled = True

                                        Exit Sub

                                    End If
                                End If

                            End If

                        End If

                    Next

                Next
            Next
        End If

        ' The overlap check runs whether or not the first attempt snapped, and it scans only
        ' even-suffixed names (2, 4, 6). If any placed one sits at exactly this piece's Top and
        ' Left, the piece goes back and the handler ends before any window opens or the counter
        ' changes.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The name test excludes triangle35_2 itself. It has an even suffix
                            ' and is disabled after a snap, so without this test it would always
                            ' match its own position.
                            If triangle35_2.Top = ctrl4.Top And triangle35_2.Left = ctrl4.Left And ctrl4.Name <> "triangle35_2" Then
                                triangle35_2.Enabled = True
                                triangle35_2.Top = triangle35_1.Top
                                triangle35_2.Left = triangle35_1.Left
                                triangle35_2.Enabled = True

                                Exit Sub
                            End If


                        End If

                    End If

                Next

            Next

        Next

        ' A snapped first attempt opens one new calculseul window. Row one is always filled; rows
        ' two and three are filled only if trd1 and trh1 were set.
        If trg1 = 1 Then
            ' The window is shown first and its text boxes are filled afterwards, while it is
            ' already on screen.
            Dim nouveau As New calculseul()
            nouveau.Show()
            ' operation chooses the sign: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division. Any other value leaves the row's operands and sign unset.
            If operation = 1 Then
                ' For addition the order is fixed: the neighbour's number comes first, then this
                ' piece's own.
                nouveau.chiffre1.Text = chiffre2d
                nouveau.chiffre2.Text = chiffre1g
                nouveau.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction, whichever value compares greater goes first. Example: chiffre2d
                ' 5 and chiffre1g 9 give 9 then 5.
                If chiffre2d > chiffre1g Then
                    nouveau.chiffre1.Text = chiffre2d
                    nouveau.chiffre2.Text = chiffre1g
                Else
                    nouveau.chiffre1.Text = chiffre1g
                    nouveau.chiffre2.Text = chiffre2d

                End If
                nouveau.signe1.Text = "-"


            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2 with equal chance. Multiplication order is therefore random rather than
                ' decided by size. Randomize reseeds from the system timer on each call.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    nouveau.chiffre1.Text = chiffre2d
                    nouveau.chiffre2.Text = chiffre1g

                Else
                    nouveau.chiffre1.Text = chiffre1g
                    nouveau.chiffre2.Text = chiffre2d
                End If
                nouveau.signe1.Text = "x"


            ElseIf operation = 4 Then
                ' Division puts the value that compares greater first, the same rule as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    nouveau.chiffre1.Text = chiffre2d
                    nouveau.chiffre2.Text = chiffre1g

                Else
                    nouveau.chiffre1.Text = chiffre1g
                    nouveau.chiffre2.Text = chiffre2d

                End If
                nouveau.signe1.Text = ":"

            End If


            ' Row two follows the same per-operation rules, with chiffre3g against chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    nouveau.chiffre3.Text = chiffre3g
                    nouveau.chiffre4.Text = chiffre1d
                    nouveau.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        nouveau.chiffre3.Text = chiffre3g
                        nouveau.chiffre4.Text = chiffre1d
                    Else
                        nouveau.chiffre3.Text = chiffre1d
                        nouveau.chiffre4.Text = chiffre3g

                    End If
                    nouveau.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nouveau.chiffre3.Text = chiffre3g
                        nouveau.chiffre4.Text = chiffre1d
                    Else
                        nouveau.chiffre3.Text = chiffre1d
                        nouveau.chiffre4.Text = chiffre3g

                    End If

                    nouveau.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        nouveau.chiffre3.Text = chiffre3g
                        nouveau.chiffre4.Text = chiffre1d
                    Else
                        nouveau.chiffre3.Text = chiffre1d
                        nouveau.chiffre4.Text = chiffre3g

                    End If
                    nouveau.signe2.Text = ":"

                End If
            End If


            ' Row three uses chiffre4b from the piece above against chiffre1h, with the same
            ' rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    nouveau.chiffre5.Text = chiffre4b
                    nouveau.chiffre6.Text = chiffre1h
                    nouveau.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        nouveau.chiffre5.Text = chiffre4b
                        nouveau.chiffre6.Text = chiffre1h

                    Else
                        nouveau.chiffre5.Text = chiffre1h
                        nouveau.chiffre6.Text = chiffre4b
                    End If


                    nouveau.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nouveau.chiffre5.Text = chiffre4b
                        nouveau.chiffre6.Text = chiffre1h
                    Else

                        nouveau.chiffre5.Text = chiffre1h
                        nouveau.chiffre6.Text = chiffre4b


                    End If
                    nouveau.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        nouveau.chiffre5.Text = chiffre4b
                        nouveau.chiffre6.Text = chiffre1h

                    Else

                        nouveau.chiffre5.Text = chiffre1h
                        nouveau.chiffre6.Text = chiffre4b

                    End If
                    nouveau.signe3.Text = ":"

                End If
            End If

            ' An edge without a neighbour shows "/" in both operand boxes and in the result box,
            ' and the result box is disabled so nothing can be typed there.
            If trd1 = 0 Then
                nouveau.chiffre3.Text = "/"
                nouveau.chiffre4.Text = "/"
                nouveau.resultat2.Text = "/"
                nouveau.resultat2.Enabled = False


            End If


            ' Row three is blanked the same way when nothing was found above.
            If trh1 = 0 Then
                nouveau.chiffre5.Text = "/"
                nouveau.chiffre6.Text = "/"
                nouveau.resultat3.Text = "/"
                nouveau.resultat3.Enabled = False

            End If

            ' When only row one is in use, total is also blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                nouveau.total.Text = "/"
                nouveau.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each filled row show nombrechiffre
            ' followed by " x". Labels of empty rows keep whatever text they had.
            If chiffremultiple = 1 Then
                nouveau.m1.Text = nombrechiffre & " x"
                nouveau.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    nouveau.m3.Text = nombrechiffre & " x"
                    nouveau.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    nouveau.m5.Text = nombrechiffre & " x"
                    nouveau.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' The second attempt runs only when the first did not snap. It uses the same odd-suffixed
        ' scan and base-area guard, but the target spot is 30 pixels left of the placed piece and
        ' that piece's g key is read.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle35_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: ctrl at Top 100, Left 200 and a drop at Top 95, Left
                                ' 178 give differences −5 and 178 − 170 = 8, both within ±10. The
                                ' piece is therefore aligned to Top 100, Left 170.
                                If triangle35_2.Top - ctrl.Top <= 10 And triangle35_2.Top - ctrl.Top >= -10 And triangle35_2.Left - (ctrl.Left - 30) <= 10 And triangle35_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffre2g is paired with chiffre1d in row one of this
                                        ' attempt's window.
                                        chiffre2g = chiffreg

                                        triangle35_2.Top = ctrl.Top
                                        triangle35_2.Left = ctrl.Left - 30

                                        triangle35_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only here; this handler neither reads
                                        ' it nor resets it.
                                        gauche = 1
                                    Else
                                        triangle35_2.Top = triangle35_1.Top
                                        triangle35_2.Left = triangle35_1.Left

                                        Exit Sub

                                    End If


                                End If
                            End If

                        End If

                    Next

                Next

            Next

            ' Looks for a placed piece exactly 30 pixels to the left at the same Top and reads its
            ' d key. The resulting chiffre3d is paired with chiffre1g in row two.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle35_2.Left - 30 = ctrl2.Left And triangle35_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle35_2.Top = triangle35_1.Top
                                            triangle35_2.Left = triangle35_1.Left
                                            triangle35_2.Enabled = True


                                            Exit Sub
                                        End If


                                    End If

                                End If

                            End If

                        Next

                    Next




                Next
            End If

            ' This is the same check for a piece above as in the first attempt: Top 53 less, same
            ' Left, b key. The value is stored in chiffre4b for row three.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle35_2.Top - 53 = ctrl3.Top And triangle35_2.Left = ctrl3.Left Then


                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle35_2.Top = triangle35_1.Top
                                            triangle35_2.Left = triangle35_1.Left
                                            triangle35_2.Enabled = True

                                            Exit Sub

                                        End If


                                    End If

                                End If

                            End If

                        Next

                    Next

                Next
            End If

            ' The overlap check is repeated because this attempt may have moved the piece, and it
            ' follows the same rules as before.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle35_2.Top = ctrl4.Top And triangle35_2.Left = ctrl4.Left And ctrl4.Name <> "triangle35_2" Then
                                    triangle35_2.Enabled = True
                                    triangle35_2.Top = triangle35_1.Top
                                    triangle35_2.Left = triangle35_1.Left
                                    triangle35_2.Enabled = True

                                    Exit Sub
                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' The window for the second attempt pairs chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g and chiffre4b with chiffre1h. The sign and ordering rules are the same as
            ' in the first attempt.
            If trg2 = 1 Then
                Dim nouveau As New calculseul()
                nouveau.Show()

                If operation = 1 Then
                    nouveau.chiffre1.Text = chiffre2g
                    nouveau.chiffre2.Text = chiffre1d
                    nouveau.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        nouveau.chiffre1.Text = chiffre2g
                        nouveau.chiffre2.Text = chiffre1d
                    Else
                        nouveau.chiffre1.Text = chiffre1d
                        nouveau.chiffre2.Text = chiffre2g

                    End If
                    nouveau.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nouveau.chiffre1.Text = chiffre2g
                        nouveau.chiffre2.Text = chiffre1d
                    Else

                        nouveau.chiffre1.Text = chiffre1d
                        nouveau.chiffre2.Text = chiffre2g

                    End If
                    nouveau.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        nouveau.chiffre1.Text = chiffre2g
                        nouveau.chiffre2.Text = chiffre1d
                    Else
                        nouveau.chiffre1.Text = chiffre1d
                        nouveau.chiffre2.Text = chiffre2g

                    End If
                    nouveau.signe1.Text = ":"

                End If


                If trd2 = 1 Then
                    If operation = 1 Then
                        nouveau.chiffre3.Text = chiffre3d
                        nouveau.chiffre4.Text = chiffre1g
                        nouveau.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nouveau.chiffre3.Text = chiffre3d
                            nouveau.chiffre4.Text = chiffre1g

                        Else
                            nouveau.chiffre3.Text = chiffre1g
                            nouveau.chiffre4.Text = chiffre3d

                        End If
                        nouveau.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nouveau.chiffre3.Text = chiffre3d
                            nouveau.chiffre4.Text = chiffre1g

                        Else
                            nouveau.chiffre3.Text = chiffre1g
                            nouveau.chiffre4.Text = chiffre3d

                        End If
                        nouveau.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nouveau.chiffre3.Text = chiffre3d
                            nouveau.chiffre4.Text = chiffre1g

                        Else
                            nouveau.chiffre3.Text = chiffre1g
                            nouveau.chiffre4.Text = chiffre3d

                        End If
                        nouveau.signe2.Text = ":"

                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        nouveau.chiffre5.Text = chiffre4b
                        nouveau.chiffre6.Text = chiffre1h
                        nouveau.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            nouveau.chiffre5.Text = chiffre4b
                            nouveau.chiffre6.Text = chiffre1h

                        Else
                            nouveau.chiffre5.Text = chiffre1h
                            nouveau.chiffre6.Text = chiffre4b


                        End If
                        nouveau.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nouveau.chiffre5.Text = chiffre4b
                            nouveau.chiffre6.Text = chiffre1h
                        Else
                            nouveau.chiffre5.Text = chiffre1h
                            nouveau.chiffre6.Text = chiffre4b

                        End If
                        nouveau.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            nouveau.chiffre5.Text = chiffre4b
                            nouveau.chiffre6.Text = chiffre1h
                        Else
                            nouveau.chiffre5.Text = chiffre1h
                            nouveau.chiffre6.Text = chiffre4b

                        End If
                        nouveau.signe3.Text = ":"

                    End If
                End If

                ' Empty rows get "/" and are disabled exactly as in the first attempt's window.
                If trd2 = 0 Then
                    nouveau.chiffre3.Text = "/"
                    nouveau.chiffre4.Text = "/"
                    nouveau.resultat2.Text = "/"
                    nouveau.resultat2.Enabled = False


                End If

                If trh2 = 0 Then
                    nouveau.chiffre5.Text = "/"
                    nouveau.chiffre6.Text = "/"
                    nouveau.resultat3.Text = "/"
                    nouveau.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then
                    nouveau.total.Text = "/"
                    nouveau.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    nouveau.m1.Text = nombrechiffre & " x"
                    nouveau.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        nouveau.m3.Text = nombrechiffre & " x"
                        nouveau.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        nouveau.m5.Text = nombrechiffre & " x"
                        nouveau.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If


        End If

        ' The third attempt runs only when neither side attempt snapped. The target spot is 53
        ' pixels below a placed piece at the same Left, and that piece's b key is read.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle35_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Subtracting 53 measures the offset from the spot below the
                                ' placed piece. Example: ctrl at Top 47, Left 200 and a drop at
                                ' Top 104, Left 203 give 104 − 47 − 53 = 4 and 3, both within ±10.
                                ' The piece is therefore aligned to Top 100, Left 200.
                                If triangle35_2.Top - ctrl.Top - 53 <= 10 And triangle35_2.Top - ctrl.Top - 53 >= -10 And triangle35_2.Left - ctrl.Left <= 10 And triangle35_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()

                                        ' chiffre2b becomes the first operand of row one, paired
                                        ' with chiffre1h.
                                        chiffre2b = chiffreb

                                        triangle35_2.Top = ctrl.Top + 53
                                        triangle35_2.Left = ctrl.Left


                                        triangle35_2.Enabled = False
                                        trg3 = 1
                                    Else

                                        triangle35_2.Top = triangle35_1.Top
                                        triangle35_2.Left = triangle35_1.Left

                                        Exit Sub

                                    End If


                                End If
                            End If

                        End If

                    Next

                Next

            Next

            ' After this snap, row two comes from a placed piece 30 pixels to the left (its d key,
            ' into chiffre3d). Row three comes from one 30 pixels to the right (its g key, into
            ' chiffre4g).
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle35_2.Left - 30 = ctrl2.Left And triangle35_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else

                                            triangle35_2.Top = triangle35_1.Top
                                            triangle35_2.Left = triangle35_1.Left
                                            triangle35_2.Enabled = True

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
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' This matches an exact right-hand neighbour: Left 30 more,
                                    ' same Top.
                                    If triangle35_2.Left + 30 = ctrl3.Left And triangle35_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            ' chiffre4g is paired with chiffre1d in row three.
                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            triangle35_2.Top = triangle35_1.Top
                                            triangle35_2.Left = triangle35_1.Left
                                            triangle35_2.Enabled = True

                                            Exit Sub

                                        End If


                                    End If

                                End If

                            End If

                        Next

                    Next

                Next
            End If

            ' This is the third overlap rejection, with the same rules as the first two.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle35_2.Top = ctrl4.Top And triangle35_2.Left = ctrl4.Left And ctrl4.Name <> "triangle35_2" Then
                                    triangle35_2.Enabled = True
                                    triangle35_2.Top = triangle35_1.Top
                                    triangle35_2.Left = triangle35_1.Left
                                    triangle35_2.Enabled = True


                                    Exit Sub
                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' The window for the third attempt pairs chiffre2b with chiffre1h, chiffre3d with
            ' chiffre1g and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim nouveau As New calculseul()
                nouveau.Show()
                If operation = 1 Then
                    nouveau.chiffre1.Text = chiffre2b
                    nouveau.chiffre2.Text = chiffre1h
                    nouveau.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        nouveau.chiffre1.Text = chiffre2b
                        nouveau.chiffre2.Text = chiffre1h

                    Else
                        nouveau.chiffre1.Text = chiffre1h
                        nouveau.chiffre2.Text = chiffre2b


                    End If
                    nouveau.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nouveau.chiffre1.Text = chiffre2b
                        nouveau.chiffre2.Text = chiffre1h
                    Else
                        nouveau.chiffre1.Text = chiffre1h
                        nouveau.chiffre2.Text = chiffre2b

                    End If
                    nouveau.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        nouveau.chiffre1.Text = chiffre2b
                        nouveau.chiffre2.Text = chiffre1h
                    Else
                        nouveau.chiffre1.Text = chiffre1h
                        nouveau.chiffre2.Text = chiffre2b

                    End If
                    nouveau.signe1.Text = ":"

                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        nouveau.chiffre3.Text = chiffre3d
                        nouveau.chiffre4.Text = chiffre1g
                        nouveau.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nouveau.chiffre3.Text = chiffre3d
                            nouveau.chiffre4.Text = chiffre1g

                        Else
                            nouveau.chiffre3.Text = chiffre1g
                            nouveau.chiffre4.Text = chiffre3d

                        End If
                        nouveau.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nouveau.chiffre3.Text = chiffre3d
                            nouveau.chiffre4.Text = chiffre1g

                        Else
                            nouveau.chiffre3.Text = chiffre1g
                            nouveau.chiffre4.Text = chiffre3d

                        End If
                        nouveau.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nouveau.chiffre3.Text = chiffre3d
                            nouveau.chiffre4.Text = chiffre1g

                        Else
                            nouveau.chiffre3.Text = chiffre1g
                            nouveau.chiffre4.Text = chiffre3d

                        End If
                        nouveau.signe2.Text = ":"

                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        nouveau.chiffre5.Text = chiffre4g
                        nouveau.chiffre6.Text = chiffre1d
                        nouveau.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            nouveau.chiffre5.Text = chiffre4g
                            nouveau.chiffre6.Text = chiffre1d

                        Else
                            nouveau.chiffre5.Text = chiffre1d
                            nouveau.chiffre6.Text = chiffre4g


                        End If
                        nouveau.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nouveau.chiffre5.Text = chiffre4g
                            nouveau.chiffre6.Text = chiffre1d
                        Else
                            nouveau.chiffre5.Text = chiffre1d
                            nouveau.chiffre6.Text = chiffre4g

                        End If
                        nouveau.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            nouveau.chiffre5.Text = chiffre4g
                            nouveau.chiffre6.Text = chiffre1d
                        Else
                            nouveau.chiffre5.Text = chiffre1d
                            nouveau.chiffre6.Text = chiffre4g

                        End If
                        nouveau.signe3.Text = ":"

                    End If
                End If

                ' Unfilled rows and the total are blanked and disabled under the same rules as the
                ' other two windows.
                If trd3 = 0 Then
                    nouveau.chiffre3.Text = "/"
                    nouveau.chiffre4.Text = "/"
                    nouveau.resultat2.Text = "/"
                    nouveau.resultat2.Enabled = False


                End If

                If trh3 = 0 Then
                    nouveau.chiffre5.Text = "/"
                    nouveau.chiffre6.Text = "/"
                    nouveau.resultat3.Text = "/"
                    nouveau.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then
                    nouveau.total.Text = "/"
                    nouveau.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    nouveau.m1.Text = nombrechiffre & " x"
                    nouveau.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        nouveau.m3.Text = nombrechiffre & " x"
                        nouveau.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        nouveau.m5.Text = nombrechiffre & " x"
                        nouveau.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' When nothing snapped and nothing exited early, the piece returns to triangle35_1's
        ' position. Enabled is left alone, since no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle35_2.Top = triangle35_1.Top
            triangle35_2.Left = triangle35_1.Left

        End If

        ' This is reached only after a snap that passed every colour and overlap check, because
        ' each rejection exits earlier. The count therefore rises once per accepted placement, and
        ' compteur shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub

End Class
