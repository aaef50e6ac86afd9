' Handles the drop of the draggable piece triangle58_2. A right click swaps it for triangle58_3.
' Otherwise the piece is tested against the disabled pieces in Panel1 named triangle{n}_{1|3|5}
' for three anchoring spots in turn: 30 px right of a placed piece, 30 px left of one, then 53 px
' below one. Once a spot snaps, exact-position checks on the piece's other sides collect further
' edge values through couleur_triangle and chiffrage, which share data with this handler through
' the fields couleur1/couleur and chiffre/chiffreg/chiffred/chiffreb. A piece landing exactly on
' another disabled even-suffixed piece, or a colour mismatch, sends it back to triangle58_1's
' position and ends the handler early. An accepted drop opens a calculseul form filled with up to
' three number pairs and the operator chosen by operation, and increments the placement counter.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Tries three placements in a fixed order and keeps the first that snaps: beside a placed
    ''' piece on its right (trg1), beside one on its left (trg2), then below one (trg3). Each later
    ''' stage runs only while the earlier stage flags are still 0, so a piece that anchors in stage
    ''' one never tests the others. The tr* flags and chiffre* values are form-level fields, so they
    ''' are reset at the start of every drop.
    ''' </summary>
    Private Sub triangle58_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle58_2.MouseUpEvent
        ' Right button (2) hides this piece and brings triangle58_3 to the front in its place. The
        ' rest of the handler does not run for triangle58_2.
        If e.button = 2 Then
            triangle58_2.Visible = False
            triangle58_3.Visible = True
            triangle58_3.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears the drag flag. A middle or other non-right button leaves
        ' _mouseDown unchanged but still goes through all the placement tests below.
        If e.button = 1 Then _mouseDown = False
        ' Each stage owns three flags. trg* marks the anchoring snap, and trd* and trh* mark the
        ' two extra neighbours found afterwards. All nine must start at 0 because every later
        ' branch is chosen by testing them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own three edge values. When the form is filled, chiffre1g is
        ' always paired with a value read under a 'd' suffix, chiffre1d with one read under a 'g'
        ' suffix, and chiffre1h with one read under a 'b' suffix.
        chiffre1g = 1
        chiffre1d = 8
        chiffre1h = 1
        ' Stage one scans the names triangle1_1 to triangle61_5 with odd suffixes only (1, 3, 5).
        ' That is 61 x 3 = 183 names, each compared against every control in Panel1. Only disabled
        ' controls count, because Enabled = False is what this handler sets on a piece once it is
        ' snapped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Controls are found by Name rather than by reference, so a piece takes part only
                ' if its Name follows this exact pattern with numbers in 1..61 and 1..5.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Anchoring is allowed only while the piece's Top is above socle1.Top
                        ' minus one piece height, so a drop near or below that line never snaps.
                        ' The neighbour scans that follow do not apply this limit.
                        If ctrl.Enabled = False And triangle58_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the 8-character "triangle" prefix. For
                            ' "triangle12_3" it yields "12_3", so couleur1 becomes "coul12_3d".
                            ' couleur is tested only after couleur_triangle has run on that name.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The snap window is ±10 px around the spot 30 px right of the placed
                            ' piece. Example: a placed piece at Left 100, Top 200 and a drop at
                            ' Left 135, Top 195 give 135 - 130 = 5 and 195 - 200 = -5. Both are in
                            ' range, so the piece lands at Left 130, Top 200.
                            If triangle58_2.Top - ctrl.Top <= 10 And triangle58_2.Top - ctrl.Top >= -10 And triangle58_2.Left - (ctrl.Left + 30) <= 10 And triangle58_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour codes 2 and 4 are accepted for the 'd' edge here. Any
                                ' other code inside the snap window rejects the drop outright
                                ' instead of trying the remaining controls.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre names the same edge as couleur1. The value is taken
                                    ' from chiffred right after chiffrage runs and kept in
                                    ' chiffre2d, which is what the first row of the calculation
                                    ' form shows.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is aligned exactly, so the neighbour checks below
                                    ' can use exact equality (Left ± 30, Top - 53) instead of a
                                    ' window.
                                    triangle58_2.Top = ctrl.Top
                                    triangle58_2.Left = ctrl.Left + 30
                                    triangle58_2.Enabled = False
                                    ' trg1 = 1 selects stage one for everything below. The scan
                                    ' does not stop here, so a later placed piece that also falls
                                    ' inside the window would move the piece again and replace
                                    ' chiffre2d.
                                    trg1 = 1
                                Else
                                    ' On a rejected colour, the piece returns to where
                                    ' triangle58_1 sits and the handler ends, so no counter change
                                    ' or calculation form follows.
                                    triangle58_2.Top = triangle58_1.Top
                                    triangle58_2.Left = triangle58_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' Neighbour on the far side: a placed piece exactly 30 px to the right at the same Top.
        ' Its 'g' edge must carry colour 3 or 4. Any other colour re-enables the piece and returns
        ' it to triangle58_1's position.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Exact equality holds because the anchor step already aligned the
                                ' piece. Example: with the piece now at Left 130, Top 200, the
                                ' neighbour must sit at Left 160, Top 200.
                                If triangle58_2.Left + 30 = ctrl2.Left And triangle58_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second row of the form, paired with
                                        ' chiffre1d, and trd1 = 1 switches that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle58_2.Top = triangle58_1.Top
                                        triangle58_2.Left = triangle58_1.Left
                                        triangle58_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c

        End If

        ' Neighbour above: a placed piece whose Top is exactly 53 px less, at the same Left.
        ' Example: with the piece at Top 200, the neighbour must be at Top 147. Its 'b' edge
        ' accepts any colour 1 to 4, and only a code outside that range sends the piece back.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle58_2.Top - 53 = ctrl3.Top And triangle58_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre4b is written by this check and by the matching
                                        ' stage-two check. Only the stage whose flag is set reads
                                        ' it afterwards.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle58_2.Top = triangle58_1.Top
                                        triangle58_2.Left = triangle58_1.Left
                                        triangle58_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If


        ' The overlap guard runs in every stage. A disabled piece with an even suffix (2, 4, 6) at
        ' exactly this Left and Top means the spot is taken, so the piece is re-enabled and
        ' returned to triangle58_1's position. Because this runs before the form is built, an
        ' overlapping drop never opens one.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle58_2 itself, which has an even suffix
                            ' and may have just been disabled by the snap. Both coordinates must
                            ' match exactly; a piece that is merely close does not count as
                            ' overlapping.
                            If triangle58_2.Top = ctrl4.Top And triangle58_2.Left = ctrl4.Left And ctrl4.Name <> "triangle58_2" Then
                                triangle58_2.Enabled = True
                                triangle58_2.Top = triangle58_1.Top
                                triangle58_2.Left = triangle58_1.Left
                                triangle58_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        ' For an accepted stage-one drop, a calculseul form is shown and filled with up to three
        ' rows: chiffre1/chiffre2 with signe1, chiffre3/chiffre4 with signe2, and
        ' chiffre5/chiffre6 with signe3. valide.Text = 1 relies on VB's implicit conversion of the
        ' number 1 to the string "1".
        If trg1 = 1 Then
            Dim calcgauche As New calculseul
            calcgauche.Show()
            Timer2.Enabled = True
            valide.Text = 1
            ' operation picks the operator: 1 gives '+', 2 gives '-', 3 gives 'x', 4 gives ':'.
            ' For 2 and 4 the larger number is shown first, so a subtraction never yields a
            ' negative difference. Equal values take the Else branch, which displays the same. Any
            ' other operation value leaves the row's text as calculseul set it.
            If operation = 1 Then
                calcgauche.chiffre1.Text = CStr(chiffre2d)
                calcgauche.chiffre2.Text = CStr(chiffre1g)
                calcgauche.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcgauche.chiffre1.Text = CStr(chiffre2d)
                    calcgauche.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcgauche.chiffre1.Text = CStr(chiffre1g)
                    calcgauche.chiffre2.Text = CStr(chiffre2d)
                End If
                calcgauche.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) gives 1 or 2, because Rnd returns a value in [0, 1). For
                ' example, Rnd = 0.3 gives Int(1.6) = 1 and Rnd = 0.7 gives Int(2.4) = 2. This
                ' coin flip only decides which factor is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcgauche.chiffre1.Text = CStr(chiffre2d)
                    calcgauche.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcgauche.chiffre1.Text = CStr(chiffre1g)
                    calcgauche.chiffre2.Text = CStr(chiffre2d)
                End If
                calcgauche.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcgauche.chiffre1.Text = CStr(chiffre2d)
                    calcgauche.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcgauche.chiffre1.Text = CStr(chiffre1g)
                    calcgauche.chiffre2.Text = CStr(chiffre2d)
                End If

                calcgauche.signe1.Text = ":"
            End If

            ' The second row is filled only when the right-hand neighbour was found. It pairs
            ' chiffre3g with chiffre1d under the same operator and ordering rules as the first
            ' row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcgauche.chiffre3.Text = CStr(chiffre3g)
                    calcgauche.chiffre4.Text = CStr(chiffre1d)
                    calcgauche.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcgauche.chiffre3.Text = CStr(chiffre3g)
                        calcgauche.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcgauche.chiffre3.Text = CStr(chiffre1d)
                        calcgauche.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calcgauche.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcgauche.chiffre3.Text = CStr(chiffre3g)
                        calcgauche.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcgauche.chiffre3.Text = CStr(chiffre1d)
                        calcgauche.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calcgauche.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcgauche.chiffre3.Text = CStr(chiffre3g)
                        calcgauche.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcgauche.chiffre3.Text = CStr(chiffre1d)
                        calcgauche.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calcgauche.signe2.Text = ":"
                End If
            End If

            ' The third row is filled only when the neighbour above was found. It pairs chiffre4b
            ' with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcgauche.chiffre5.Text = CStr(chiffre4b)
                    calcgauche.chiffre6.Text = CStr(chiffre1h)
                    calcgauche.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcgauche.chiffre5.Text = CStr(chiffre4b)
                        calcgauche.chiffre6.Text = CStr(chiffre1h)
                    Else
                        calcgauche.chiffre5.Text = CStr(chiffre1h)
                        calcgauche.chiffre6.Text = CStr(chiffre4b)
                    End If
                    calcgauche.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcgauche.chiffre5.Text = CStr(chiffre4b)
                        calcgauche.chiffre6.Text = CStr(chiffre1h)
                    Else
                        calcgauche.chiffre5.Text = CStr(chiffre1h)
                        calcgauche.chiffre6.Text = CStr(chiffre4b)
                    End If
                    calcgauche.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcgauche.chiffre5.Text = CStr(chiffre4b)
                        calcgauche.chiffre6.Text = CStr(chiffre1h)
                    Else
                        calcgauche.chiffre5.Text = CStr(chiffre1h)
                        calcgauche.chiffre6.Text = CStr(chiffre4b)
                    End If
                    calcgauche.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour shows '/' in both numbers and its result, and its result box
            ' is disabled, so only rows that hold a pair can be answered.
            If trd1 = 0 Then
                calcgauche.chiffre3.Text = "/"
                calcgauche.chiffre4.Text = "/"
                calcgauche.resultat2.Text = "/"
                calcgauche.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcgauche.chiffre5.Text = "/"
                calcgauche.chiffre6.Text = "/"
                calcgauche.resultat3.Text = "/"
                calcgauche.resultat3.Enabled = False
            End If

            ' When neither extra row exists there is nothing to total, so the total box is
            ' disabled too. With at least one extra row it keeps whatever calculseul gave it.
            If trd1 = 0 And trh1 = 0 Then
                calcgauche.total.Text = "/"
                calcgauche.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active row's numbers get a nombrechiffre prefix.
            ' Example: nombrechiffre = 3 puts "3 x" in m1 and m2, and in m3/m4 or m5/m6 only for
            ' rows whose neighbour flag is 1.
            If chiffremultiple = 1 Then
                calcgauche.m1.Text = CStr(nombrechiffre) + " x"
                calcgauche.m2.Text = CStr(nombrechiffre) + " x"
                If trd1 = 1 Then
                    calcgauche.m3.Text = CStr(nombrechiffre) + " x"
                    calcgauche.m4.Text = CStr(nombrechiffre) + " x"
                End If
                If trh1 = 1 Then
                    calcgauche.m5.Text = CStr(nombrechiffre) + " x"
                    calcgauche.m6.Text = CStr(nombrechiffre) + " x"
                End If
            End If
        End If

        ' Stage two runs only when stage one did not anchor. The target spot is 30 px left of a
        ' placed piece, matched on that piece's 'g' edge. Example: a placed piece at Left 100 puts
        ' this piece at Left 70.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle58_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The window is ±10 px on both axes around Left - 30. Colours 3
                                ' and 4 are accepted; any other code inside the window rejects the
                                ' drop and ends the handler.
                                If triangle58_2.Top - ctrl.Top <= 10 And triangle58_2.Top - ctrl.Top >= -10 And triangle58_2.Left - (ctrl.Left - 30) <= 10 And triangle58_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle58_2.Top = ctrl.Top
                                        triangle58_2.Left = ctrl.Left - 30
                                        triangle58_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only here, and this handler never
                                        ' resets it, so it stays 1 after the first stage-two snap.
                                        gauche = 1

                                    Else
                                        triangle58_2.Top = triangle58_1.Top
                                        triangle58_2.Left = triangle58_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' Neighbour further left: a placed piece exactly 30 px to the left at the same Top.
            ' Its 'd' edge must carry colour 2 or 4, and its value goes to chiffre3d for the
            ' second row.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Example: with the piece now at Left 70, Top 200, the
                                    ' neighbour must sit at Left 40, Top 200.
                                    If triangle58_2.Left - 30 = ctrl2.Left And triangle58_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle58_2.Top = triangle58_1.Top
                                            triangle58_2.Left = triangle58_1.Left
                                            triangle58_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c

            End If


            ' This is the same neighbour-above test as in stage one (Top - 53, any colour 1 to 4),
            ' but it sets trh2 instead of trh1.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle58_2.Top - 53 = ctrl3.Top And triangle58_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle58_2.Top = triangle58_1.Top
                                            triangle58_2.Left = triangle58_1.Left
                                            triangle58_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If


            ' The same overlap guard as in stage one, now checking the position stage two left the
            ' piece in.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle58_2.Top = ctrl4.Top And triangle58_2.Left = ctrl4.Left And ctrl4.Name <> "triangle58_2" Then
                                    triangle58_2.Enabled = True
                                    triangle58_2.Top = triangle58_1.Top
                                    triangle58_2.Left = triangle58_1.Left
                                    triangle58_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' For an accepted stage-two drop, the rows pair chiffre2g with chiffre1d, chiffre3d
            ' with chiffre1g, and chiffre4b with chiffre1h. The operator, ordering and '/' rules
            ' are the same as in the stage-one form.
            If trg2 = 1 Then

                Dim calcdroit As New calculseul
                calcdroit.Show()
                Timer2.Enabled = True
                valide.Text = 1
                If operation = 1 Then
                    calcdroit.chiffre1.Text = CStr(chiffre2g)
                    calcdroit.chiffre2.Text = CStr(chiffre1d)
                    calcdroit.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcdroit.chiffre1.Text = CStr(chiffre2g)
                        calcdroit.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcdroit.chiffre1.Text = CStr(chiffre1d)
                        calcdroit.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calcdroit.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' mul is redrawn for every multiplication row, so each row picks its factor
                    ' order independently.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcdroit.chiffre1.Text = CStr(chiffre2g)
                        calcdroit.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcdroit.chiffre1.Text = CStr(chiffre1d)
                        calcdroit.chiffre2.Text = CStr(chiffre2g)
                    End If

                    calcdroit.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcdroit.chiffre1.Text = CStr(chiffre2g)
                        calcdroit.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcdroit.chiffre1.Text = CStr(chiffre1d)
                        calcdroit.chiffre2.Text = CStr(chiffre2g)
                    End If

                    calcdroit.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calcdroit.chiffre3.Text = CStr(chiffre3d)
                        calcdroit.chiffre4.Text = CStr(chiffre1g)
                        calcdroit.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcdroit.chiffre3.Text = CStr(chiffre3d)
                            calcdroit.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcdroit.chiffre3.Text = CStr(chiffre1g)
                            calcdroit.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcdroit.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcdroit.chiffre3.Text = CStr(chiffre3d)
                            calcdroit.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcdroit.chiffre3.Text = CStr(chiffre1g)
                            calcdroit.chiffre4.Text = CStr(chiffre3d)
                        End If

                        calcdroit.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcdroit.chiffre3.Text = CStr(chiffre3d)
                            calcdroit.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcdroit.chiffre3.Text = CStr(chiffre1g)
                            calcdroit.chiffre4.Text = CStr(chiffre3d)
                        End If

                        calcdroit.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcdroit.chiffre5.Text = CStr(chiffre4b)
                        calcdroit.chiffre6.Text = CStr(chiffre1h)
                        calcdroit.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcdroit.chiffre5.Text = CStr(chiffre4b)
                            calcdroit.chiffre6.Text = CStr(chiffre1h)
                        Else
                            calcdroit.chiffre5.Text = CStr(chiffre1h)
                            calcdroit.chiffre6.Text = CStr(chiffre4b)
                        End If
                        calcdroit.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcdroit.chiffre5.Text = CStr(chiffre4b)
                            calcdroit.chiffre6.Text = CStr(chiffre1h)
                        Else
                            calcdroit.chiffre5.Text = CStr(chiffre1h)
                            calcdroit.chiffre6.Text = CStr(chiffre4b)
                        End If

                        calcdroit.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcdroit.chiffre5.Text = CStr(chiffre4b)
                            calcdroit.chiffre6.Text = CStr(chiffre1h)
                        Else
                            calcdroit.chiffre5.Text = CStr(chiffre1h)
                            calcdroit.chiffre6.Text = CStr(chiffre4b)
                        End If

                        calcdroit.signe3.Text = ":"
                    End If

                End If


                If trd2 = 0 Then
                    calcdroit.chiffre3.Text = "/"
                    calcdroit.chiffre4.Text = "/"
                    calcdroit.resultat2.Text = "/"
                    calcdroit.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcdroit.chiffre5.Text = "/"
                    calcdroit.chiffre6.Text = "/"
                    calcdroit.resultat3.Text = "/"
                    calcdroit.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcdroit.total.Text = "/"
                    calcdroit.total.Enabled = False
                End If

                ' The prefixes are set the same way as in stage one, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    calcdroit.m1.Text = CStr(nombrechiffre) + " x"
                    calcdroit.m2.Text = CStr(nombrechiffre) + " x"
                    If trd2 = 1 Then
                        calcdroit.m3.Text = CStr(nombrechiffre) + " x"
                        calcdroit.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh2 = 1 Then
                        calcdroit.m5.Text = CStr(nombrechiffre) + " x"
                        calcdroit.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If

            End If

        End If

        ' Stage three runs only when neither side anchored. The target spot is 53 px below a
        ' placed piece at the same Left, matched on its 'b' edge with any colour 1 to 4. Example:
        ' a placed piece at Top 147, Left 100 and a drop at Top 205, Left 96 give 205 - 147 - 53 =
        ' 5 and 96 - 100 = -4, so the piece lands at Top 200, Left 100.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle58_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                If triangle58_2.Top - ctrl.Top - 53 <= 10 And triangle58_2.Top - ctrl.Top - 53 >= -10 And triangle58_2.Left - ctrl.Left <= 10 And triangle58_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle58_2.Top = ctrl.Top + 53
                                        triangle58_2.Left = ctrl.Left
                                        triangle58_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle58_2.Top = triangle58_1.Top
                                        triangle58_2.Left = triangle58_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' Neighbour to the left: a placed piece exactly 30 px to the left on the same row,
            ' read through its 'd' edge (colour 2 or 4). It gives chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle58_2.Left - 30 = ctrl2.Left And triangle58_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle58_2.Top = triangle58_1.Top
                                            triangle58_2.Left = triangle58_1.Left
                                            triangle58_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c

            End If

            ' Neighbour to the right: a placed piece exactly 30 px to the right on the same row,
            ' read through its 'g' edge (colour 3 or 4). It gives chiffre4g and sets trh3. So in
            ' this stage the third row holds a 'g' value, not a 'b' value.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle58_2.Left + 30 = ctrl3.Left And triangle58_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle58_2.Top = triangle58_1.Top
                                            triangle58_2.Left = triangle58_1.Left
                                            triangle58_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If


            ' The overlap guard again, now checking the stage-three position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle58_2.Top = ctrl4.Top And triangle58_2.Left = ctrl4.Left And ctrl4.Name <> "triangle58_2" Then
                                    triangle58_2.Enabled = True
                                    triangle58_2.Top = triangle58_1.Top
                                    triangle58_2.Left = triangle58_1.Left
                                    triangle58_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' For an accepted stage-three drop, the rows pair chiffre2b with chiffre1h, chiffre3d
            ' with chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim calchaut As New calculseul
                calchaut.Show()
                Timer2.Enabled = True
                valide.Text = 1
                If operation = 1 Then
                    calchaut.chiffre1.Text = CStr(chiffre2b)
                    calchaut.chiffre2.Text = CStr(chiffre1h)
                    calchaut.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calchaut.chiffre1.Text = CStr(chiffre2b)
                        calchaut.chiffre2.Text = CStr(chiffre1h)
                    Else
                        calchaut.chiffre1.Text = CStr(chiffre1h)
                        calchaut.chiffre2.Text = CStr(chiffre2b)
                    End If
                    calchaut.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calchaut.chiffre1.Text = CStr(chiffre2b)
                        calchaut.chiffre2.Text = CStr(chiffre1h)
                    Else
                        calchaut.chiffre1.Text = CStr(chiffre1h)
                        calchaut.chiffre2.Text = CStr(chiffre2b)
                    End If
                    calchaut.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calchaut.chiffre1.Text = CStr(chiffre2b)
                        calchaut.chiffre2.Text = CStr(chiffre1h)
                    Else
                        calchaut.chiffre1.Text = CStr(chiffre1h)
                        calchaut.chiffre2.Text = CStr(chiffre2b)
                    End If
                    calchaut.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calchaut.chiffre3.Text = CStr(chiffre3d)
                        calchaut.chiffre4.Text = CStr(chiffre1g)
                        calchaut.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calchaut.chiffre3.Text = CStr(chiffre3d)
                            calchaut.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calchaut.chiffre3.Text = CStr(chiffre1g)
                            calchaut.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calchaut.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calchaut.chiffre3.Text = CStr(chiffre3d)
                            calchaut.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calchaut.chiffre3.Text = CStr(chiffre1g)
                            calchaut.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calchaut.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calchaut.chiffre3.Text = CStr(chiffre3d)
                            calchaut.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calchaut.chiffre3.Text = CStr(chiffre1g)
                            calchaut.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calchaut.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calchaut.chiffre5.Text = CStr(chiffre4g)
                        calchaut.chiffre6.Text = CStr(chiffre1d)
                        calchaut.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calchaut.chiffre5.Text = CStr(chiffre4g)
                            calchaut.chiffre6.Text = CStr(chiffre1d)
                        Else
                            calchaut.chiffre5.Text = CStr(chiffre1d)
                            calchaut.chiffre6.Text = CStr(chiffre4g)
                        End If
                        calchaut.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calchaut.chiffre5.Text = CStr(chiffre4g)
                            calchaut.chiffre6.Text = CStr(chiffre1d)
                        Else
                            calchaut.chiffre5.Text = CStr(chiffre1d)
                            calchaut.chiffre6.Text = CStr(chiffre4g)
                        End If
                        calchaut.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calchaut.chiffre5.Text = CStr(chiffre4g)
                            calchaut.chiffre6.Text = CStr(chiffre1d)
                        Else
                            calchaut.chiffre5.Text = CStr(chiffre1d)
                            calchaut.chiffre6.Text = CStr(chiffre4g)
                        End If
                        calchaut.signe3.Text = ":"
                    End If

                End If

                ' The '/' placeholders and disabled boxes follow the same rule as in the other two
                ' stages, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calchaut.chiffre3.Text = "/"
                    calchaut.chiffre4.Text = "/"
                    calchaut.resultat2.Text = "/"
                    calchaut.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calchaut.chiffre5.Text = "/"
                    calchaut.chiffre6.Text = "/"
                    calchaut.resultat3.Text = "/"
                    calchaut.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calchaut.total.Text = "/"
                    calchaut.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calchaut.m1.Text = CStr(nombrechiffre) + " x"
                    calchaut.m2.Text = CStr(nombrechiffre) + " x"
                    If trd3 = 1 Then
                        calchaut.m3.Text = CStr(nombrechiffre) + " x"
                        calchaut.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh3 = 1 Then
                        calchaut.m5.Text = CStr(nombrechiffre) + " x"
                        calchaut.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If

            End If
        End If

        ' No stage anchored, because the piece was outside every snap window or below the socle1
        ' limit, so it goes back to triangle58_1's position. Drops rejected inside a window have
        ' already exited and never reach this point.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle58_2.Top = triangle58_1.Top
            triangle58_2.Left = triangle58_1.Left
        End If

        ' At most one of the three flags can be 1, because each later stage runs only while the
        ' earlier ones are 0, so an accepted drop adds exactly one to the count. compteur.Text
        ' receives the count through implicit conversion to a string.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
