' Handles the mouse release over one triangular piece, triangle27_5, and decides whether it may
' stay where it was dropped. Three placements are tried in turn: to the right of a placed
' even-numbered piece, to its left, then above it. A match snaps the piece into place and disables
' it. It also reads the number on the touching side through couleur_triangle and chiffrage, which
' share their inputs and outputs through fields such as couleur1, couleur, chiffre and
' chiffreg/chiffred/chiffreh. Once snapped, any adjoining neighbours must also show an accepted
' colour, and the piece must not sit exactly on a placed odd-numbered piece; otherwise it goes
' back to triangle27_2's position. A successful drop opens a calculseul window with up to three
' sums and increments the placement counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every rejection puts the piece at triangle27_2's Top and Left and returns early, so no
    ''' window opens and the counter does not move. Only a drop that passes all checks reaches the
    ''' window code and the counter.
    ''' </summary>
    Private Sub triangle27_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle27_5.MouseUpEvent


        ' The right button swaps this piece for triangle27_6, which is brought to the front so
        ' that it is the one drawn and clicked. The drop checks below do not run for triangle27_5.
        If e.button = 2 Then
            triangle27_5.Visible = False
            triangle27_6.Visible = True
            triangle27_6.BringToFront()
            Return
        End If

    
        ' Only the left button clears _mouseDown. Any other button that is not the right one still
        ' runs all the drop checks below with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' trg1, trg2 and trg3 record which placement matched: right of, left of, or above a placed
        ' piece. The trd and trh flags record that a side or lower neighbour matched as well.
        ' These are shared fields, so they must be zeroed before any search or the previous drop's
        ' outcome would be read below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed numbers on this piece's left, right and bottom sides. Each is paired
        ' with the number of the neighbour side it touches when the sums are written. For example,
        ' chiffre1g = 4 is paired with the right-side number of a piece placed to the left.
        chiffre1g = 4
        chiffre1d = 7
        chiffre1b = 5
        '-----------------------------------------------------------------------------------------------------------------AVEC LE PIONS DANS LA BOITE DE GAUCHE QUI GARDE SA POSITION SELECTIONNEE --------------------------------------------------------------------------
        For a = 1 To 61
            ' Only even-numbered pieces (suffix _2, _4, _6) serve as anchors. Panel1.Controls is
            ' scanned in full once per name, which makes 61 × 3 passes over the panel for each
            ' placement.
            For b = 2 To 6 Step 2
                triangle = ("triangle" + a.ToString + "_" + b.ToString)
                For Each ctrl In Panel1.Controls
                    ' An anchor must already be placed (Enabled = False) and must have its Top
                    ' above socle1.Top minus one piece height. Placed pieces lower than that line
                    ' are never used as anchors.
                    If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                        ' Mid(triangle, 9, 12) drops the eight letters of "triangle", so
                        ' triangle27_4 yields "coul27_4d", the name for that piece's right side.
                        ' couleur_triangle runs with couleur1 set this way, and couleur is tested
                        ' right after it.
                        couleur1 = ("coul" + Mid(triangle, 9, 12) + "d")
                        couleur_triangle()

                        ' This is the snap window: the piece must be within 10 pixels, on both
                        ' axes, of the point 30 pixels right of the anchor. Example: an anchor at
                        ' Left 100, Top 200 and a drop at Left 135, Top 195 give 135 - 130 = 5 and
                        ' 195 - 200 = -5. Both are inside the window, so the piece snaps to Left
                        ' 130, Top 200.
                        If triangle27_5.Top - ctrl.Top <= 10 And triangle27_5.Top - ctrl.Top >= -10 And triangle27_5.Left - (ctrl.Left + 30) <= 10 And triangle27_5.Left - (ctrl.Left + 30) >= -10 Then
                            ' Colour codes 3 and 4 accept a right-side contact. The other tests
                            ' accept 1 or 4 for a left side and 2 or 4 for a bottom contact, so
                            ' code 4 passes every side.
                            If couleur = 3 Or couleur = 4 Then
                                chiffre = ("coul" + Mid(triangle, 9, 12) + "d")
                                ' chiffrage is called with chiffre naming the same side as
                                ' couleur1, and the number is read back from chiffred immediately
                                ' afterwards.
                                chiffrage()
                                chiffre2d = chiffred
                                ' The scan keeps going after a match, so a later anchor in scan
                                ' order that is also within 10 pixels would move the piece again.
                                triangle27_5.Top = ctrl.Top
                                triangle27_5.Left = ctrl.Left + 30
                                ' Disabling marks the piece as placed. The overlap scan below, and
                                ' the searches run when other pieces are dropped, recognise placed
                                ' pieces by Enabled = False.
                                triangle27_5.Enabled = False
                                trg1 = 1


                            Else
                                ' With the wrong colour, the piece goes back to triangle27_2's
                                ' position and the handler ends without a window or a count.
                                triangle27_5.Top = triangle27_2.Top
                                triangle27_5.Left = triangle27_2.Left
                                Return
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the piece snapped, a placed even-numbered piece exactly 30 pixels to its right on
        ' the same row is a second neighbour. Exact equality works here because the position was
        ' just copied from the anchor.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = ("triangle" + c.ToString + "_" + d.ToString)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then

                            couleur1 = ("coul" + Mid(triangle2, 9, 12) + "g")
                            couleur_triangle()
                            ' Example: a piece snapped to Left 130, Top 200 looks for a placed
                            ' control at exactly Left 160, Top 200.
                            If triangle27_5.Left + 30 = ctrl2.Left And triangle27_5.Top = ctrl2.Top Then
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = ("coul" + Mid(triangle2, 9, 12) + "g")
                                    chiffrage()
                                    ' chiffre3g keeps the right neighbour's left-side number for
                                    ' row two, where it is paired with chiffre1d = 7.
                                    chiffre3g = chiffreg
                                    trd1 = 1

                                Else
                                    ' A bad colour undoes the placement completely, including
                                    ' re-enabling the piece so it can be dragged again.
                                    triangle27_5.Top = triangle27_2.Top
                                    triangle27_5.Left = triangle27_2.Left
                                    triangle27_5.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' A placed piece exactly 53 pixels below with the same Left touches this piece's bottom.
        ' Its "h" side must have colour 2 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = ("triangle" + f.ToString + "_" + g.ToString)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then

                            couleur1 = ("coul" + Mid(triangle3, 9, 12) + "h")
                            couleur_triangle()
                            ' 53 is the vertical step used throughout this handler between a piece
                            ' and the one under it. The third placement uses the same offset to
                            ' snap a piece above its anchor.
                            If triangle27_5.Top + 53 = ctrl3.Top And triangle27_5.Left = ctrl3.Left Then
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = ("coul" + Mid(triangle3, 9, 12) + "h")
                                    chiffrage()
                                    chiffre4h = chiffreh
                                    trh1 = 1

                                Else
                                    triangle27_5.Top = triangle27_2.Top
                                    triangle27_5.Left = triangle27_2.Left
                                    triangle27_5.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If



        ' This is the overlap guard: a placed odd-numbered piece (_1, _3, _5) at exactly this Top
        ' and Left forces the piece back. triangle27_5 is itself odd-numbered and is disabled once
        ' snapped, which is why its own name is excluded. The guard runs even when no placement
        ' matched.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = ("triangle" + h.ToString + "_" + i.ToString)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then

                        If triangle27_5.Top = ctrl4.Top And triangle27_5.Left = ctrl4.Left And ctrl4.Name <> "triangle27_5" Then
                            triangle27_5.Enabled = True
                            triangle27_5.Top = triangle27_2.Top
                            triangle27_5.Left = triangle27_2.Left
                            triangle27_5.Enabled = True
                            Return
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then
            ' Show is non-modal, so the labels below are filled after the window is already
            ' visible, and each successful drop opens a separate calculseul window.
            Dim calccalcul As New calculseul
            calccalcul.Show()

            ' operation selects the sign: 1 "+", 2 "-", 3 "x", 4 ":". Any other value leaves row
            ' one without operands or sign.
            If operation = 1 Then
                calccalcul.chiffre1.Text = chiffre2d
                calccalcul.chiffre2.Text = chiffre1g
                calccalcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For "-" the value that compares greater goes first. With chiffre2d = 3 and
                ' chiffre1g = 4 the row reads 4 - 3. Equal values take the Else branch, which puts
                ' chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calccalcul.chiffre1.Text = chiffre2d
                    calccalcul.chiffre2.Text = chiffre1g
                Else
                    calccalcul.chiffre1.Text = chiffre1g
                    calccalcul.chiffre2.Text = chiffre2d
                End If

                calccalcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. For "x" the two
                ' factors therefore appear in either order. Randomize reseeds from the system
                ' timer before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then

                    calccalcul.chiffre1.Text = chiffre2d
                    calccalcul.chiffre2.Text = chiffre1g

                Else
                    calccalcul.chiffre1.Text = chiffre1g
                    calccalcul.chiffre2.Text = chiffre2d
                End If
                calccalcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same ordering as subtraction. With chiffre2d = 9 and chiffre1g
                ' = 4 the row reads 9 : 4.
                If chiffre2d > chiffre1g Then
                    calccalcul.chiffre1.Text = chiffre2d
                    calccalcul.chiffre2.Text = chiffre1g
                Else
                    calccalcul.chiffre1.Text = chiffre1g
                    calccalcul.chiffre2.Text = chiffre2d
                End If
                calccalcul.signe1.Text = ":"
            End If

            ' Row two pairs the right neighbour's left-side number chiffre3g with this piece's
            ' right-side number chiffre1d, under the same sign and ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calccalcul.chiffre3.Text = chiffre3g
                    calccalcul.chiffre4.Text = chiffre1d
                    calccalcul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre3g = 9 gives 9 - 7, while chiffre3g = 2 gives 7 - 2.
                    If chiffre3g > chiffre1d Then
                        calccalcul.chiffre3.Text = chiffre3g
                        calccalcul.chiffre4.Text = chiffre1d
                    Else
                        calccalcul.chiffre3.Text = chiffre1d
                        calccalcul.chiffre4.Text = chiffre3g
                    End If
                    calccalcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calccalcul.chiffre3.Text = chiffre3g
                        calccalcul.chiffre4.Text = chiffre1d
                    Else
                        calccalcul.chiffre3.Text = chiffre1d
                        calccalcul.chiffre4.Text = chiffre3g
                    End If
                    calccalcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calccalcul.chiffre3.Text = chiffre3g
                        calccalcul.chiffre4.Text = chiffre1d
                    Else
                        calccalcul.chiffre3.Text = chiffre1d
                        calccalcul.chiffre4.Text = chiffre3g
                    End If
                    calccalcul.signe2.Text = ":"
                End If
            End If

            ' Row three pairs the lower neighbour's number chiffre4h with this piece's bottom
            ' number chiffre1b = 5.
            If trh1 = 1 Then
                If operation = 1 Then
                    calccalcul.chiffre5.Text = chiffre4h
                    calccalcul.chiffre6.Text = chiffre1b
                    calccalcul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calccalcul.chiffre5.Text = chiffre4h
                        calccalcul.chiffre6.Text = chiffre1b
                    Else
                        calccalcul.chiffre5.Text = chiffre1b
                        calccalcul.chiffre6.Text = chiffre4h
                    End If
                    calccalcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        calccalcul.chiffre5.Text = chiffre4h
                        calccalcul.chiffre6.Text = chiffre1b

                    Else
                        calccalcul.chiffre5.Text = chiffre1b
                        calccalcul.chiffre6.Text = chiffre4h
                    End If
                    calccalcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calccalcul.chiffre5.Text = chiffre4h
                        calccalcul.chiffre6.Text = chiffre1b
                    Else
                        calccalcul.chiffre5.Text = chiffre1b
                        calccalcul.chiffre6.Text = chiffre4h
                    End If
                    calccalcul.signe3.Text = ":"
                End If
            End If

            ' A row without a neighbour gets "/" in its operands and answer box, and that answer
            ' box is disabled.
            If trd1 = 0 Then
                calccalcul.chiffre3.Text = "/"
                calccalcul.chiffre4.Text = "/"
                calccalcul.resultat2.Text = "/"
                calccalcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calccalcul.chiffre5.Text = "/"
                calccalcul.chiffre6.Text = "/"
                calccalcul.resultat3.Text = "/"
                calccalcul.resultat3.Enabled = False
            End If
            ' total is disabled only when both rows two and three are missing. With one extra row
            ' it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calccalcul.total.Text = "/"
                calccalcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each filled row read nombrechiffre
            ' followed by " x". For example, 3 gives "3 x". Rows shown as "/" leave their m labels
            ' untouched.
            If chiffremultiple = 1 Then
                calccalcul.m1.Text = (nombrechiffre) & " x"
                calccalcul.m2.Text = (nombrechiffre) & " x"
                If trd1 = 1 Then
                    calccalcul.m3.Text = (nombrechiffre) & " x"
                    calccalcul.m4.Text = (nombrechiffre) & " x"
                End If
                If trh1 = 1 Then
                    calccalcul.m5.Text = (nombrechiffre) & " x"
                    calccalcul.m6.Text = (nombrechiffre) & " x"
                End If
            End If

        End If

        '------------------------------------------------------------------------------------------------------------- avec le pion qui se met dans la boite de GAUCHE ---------------------------------------------------------------------
        If trg1 = 0 Then
            ' The second placement is tried only when the first found nothing. Here the piece is
            ' dropped near the point 30 pixels left of a placed even-numbered piece, and the
            ' anchor's left side ("g") must show colour 1 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = ("triangle" + a.ToString + "_" + b.ToString)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            couleur1 = ("coul" + Mid(triangle, 9, 12) + "g")
                            couleur_triangle()
                            ' Example: an anchor at Left 100, Top 200 and a drop at Left 64, Top
                            ' 207 give 64 - 70 = -6 and 207 - 200 = 7. Both are within 10, so the
                            ' piece snaps to Left 70, Top 200.
                            If triangle27_5.Top - ctrl.Top <= 10 And triangle27_5.Top - ctrl.Top >= -10 And triangle27_5.Left - (ctrl.Left - 30) <= 10 And triangle27_5.Left - (ctrl.Left - 30) >= -10 Then
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = ("coul" + Mid(triangle, 9, 12) + "g")
                                    chiffrage()
                                    chiffre2g = chiffreg
                                    triangle27_5.Top = ctrl.Top
                                    triangle27_5.Left = ctrl.Left - 30
                                    triangle27_5.Enabled = False
                                    trg2 = 1
                                    ' gauche is set to 1 only in this placement and is not read
                                    ' anywhere in this handler.
                                    gauche = 1

                                Else
                                    triangle27_5.Top = triangle27_2.Top
                                    triangle27_5.Left = triangle27_2.Left
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The anchor is now on the right. A placed piece exactly 30 pixels to the left on the
            ' same row is the other side neighbour, and its right side ("d") must show colour 3 or
            ' 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = ("triangle" + c.ToString + "_" + d.ToString)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then
                                couleur1 = ("coul" + Mid(triangle2, 9, 12) + "d")
                                couleur_triangle()
                                If triangle27_5.Left - 30 = ctrl2.Left And triangle27_5.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" + Mid(triangle2, 9, 12) + "d")
                                        chiffrage()
                                        ' chiffre3d goes into row two, paired with chiffre1g. The
                                        ' lower-neighbour test that follows matches the first
                                        ' placement and fills chiffre4h.
                                        chiffre3d = chiffred
                                        trd2 = 1

                                    Else
                                        triangle27_5.Top = triangle27_2.Top
                                        triangle27_5.Left = triangle27_2.Left
                                        triangle27_5.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle" + f.ToString + "_" + g.ToString)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                                couleur1 = ("coul" + Mid(triangle3, 9, 12) + "h")
                                couleur_triangle()
                                If triangle27_5.Top + 53 = ctrl3.Top And triangle27_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" + Mid(triangle3, 9, 12) + "h")
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh2 = 1
                                    Else
                                        triangle27_5.Top = triangle27_2.Top
                                        triangle27_5.Left = triangle27_2.Left
                                        triangle27_5.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The same overlap guard runs again, because the piece may have moved during this
            ' placement.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = ("triangle" + h.ToString + "_" + i.ToString)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then
                            If triangle27_5.Top = ctrl4.Top And triangle27_5.Left = ctrl4.Left And ctrl4.Name <> "triangle27_5" Then
                                triangle27_5.Enabled = True
                                triangle27_5.Top = triangle27_2.Top
                                triangle27_5.Left = triangle27_2.Left
                                triangle27_5.Enabled = True
                                Return
                            End If
                        End If
                    Next
                Next
            Next

            ' Row one of this window pairs the anchor's left-side number chiffre2g with chiffre1d.
            ' Row two pairs chiffre3d with chiffre1g, and row three is built as in the first
            ' window.
            If trg2 = 1 Then
                Dim calccalcul2 As New calculseul
                calccalcul2.Show()

                If operation = 1 Then
                    calccalcul2.chiffre1.Text = chiffre2g
                    calccalcul2.chiffre2.Text = chiffre1d
                    calccalcul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example for "-": chiffre2g = 2 against chiffre1d = 7 shows 7 - 2.
                    If chiffre2g > chiffre1d Then
                        calccalcul2.chiffre1.Text = chiffre2g
                        calccalcul2.chiffre2.Text = chiffre1d
                    Else
                        calccalcul2.chiffre1.Text = chiffre1d
                        calccalcul2.chiffre2.Text = chiffre2g
                    End If
                    calccalcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        calccalcul2.chiffre1.Text = chiffre2g
                        calccalcul2.chiffre2.Text = chiffre1d

                    Else
                        calccalcul2.chiffre1.Text = chiffre1d
                        calccalcul2.chiffre2.Text = chiffre2g
                    End If
                    calccalcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calccalcul2.chiffre1.Text = chiffre2g
                        calccalcul2.chiffre2.Text = chiffre1d
                    Else
                        calccalcul2.chiffre1.Text = chiffre1d
                        calccalcul2.chiffre2.Text = chiffre2g
                    End If
                    calccalcul2.signe1.Text = ":"
                End If

                ' trd2 is set only by the left-neighbour test, so row two appears only when that
                ' neighbour's right side matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calccalcul2.chiffre3.Text = chiffre3d
                        calccalcul2.chiffre4.Text = chiffre1g
                        calccalcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calccalcul2.chiffre3.Text = chiffre3d
                            calccalcul2.chiffre4.Text = chiffre1g
                        Else
                            calccalcul2.chiffre3.Text = chiffre1g
                            calccalcul2.chiffre4.Text = chiffre3d
                        End If
                        calccalcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            calccalcul2.chiffre3.Text = chiffre3d
                            calccalcul2.chiffre4.Text = chiffre1g
                        Else
                            calccalcul2.chiffre3.Text = chiffre1g
                            calccalcul2.chiffre4.Text = chiffre3d
                        End If
                        calccalcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calccalcul2.chiffre3.Text = chiffre3d
                            calccalcul2.chiffre4.Text = chiffre1g
                        Else
                            calccalcul2.chiffre3.Text = chiffre1g
                            calccalcul2.chiffre4.Text = chiffre3d
                        End If
                        calccalcul2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then

                        calccalcul2.chiffre5.Text = chiffre4h
                        calccalcul2.chiffre6.Text = chiffre1b
                        calccalcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calccalcul2.chiffre5.Text = chiffre4h
                            calccalcul2.chiffre6.Text = chiffre1b
                        Else
                            calccalcul2.chiffre5.Text = chiffre1b
                            calccalcul2.chiffre6.Text = chiffre4h
                        End If

                        calccalcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            calccalcul2.chiffre5.Text = chiffre4h
                            calccalcul2.chiffre6.Text = chiffre1b

                        Else
                            calccalcul2.chiffre5.Text = chiffre1b
                            calccalcul2.chiffre6.Text = chiffre4h
                        End If
                        calccalcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calccalcul2.chiffre5.Text = chiffre4h
                            calccalcul2.chiffre6.Text = chiffre1b
                        Else
                            calccalcul2.chiffre5.Text = chiffre1b
                            calccalcul2.chiffre6.Text = chiffre4h
                        End If
                        calccalcul2.signe3.Text = ":"
                    End If
                End If

                ' The placeholder and disabling rules are the same as in the first window, driven
                ' here by trd2 and trh2.
                If trd2 = 0 Then
                    calccalcul2.chiffre3.Text = "/"
                    calccalcul2.chiffre4.Text = "/"
                    calccalcul2.resultat2.Text = "/"
                    calccalcul2.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calccalcul2.chiffre5.Text = "/"
                    calccalcul2.chiffre6.Text = "/"
                    calccalcul2.resultat3.Text = "/"
                    calccalcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calccalcul2.total.Text = "/"
                    calccalcul2.total.Enabled = False
                End If

                ' The multiple prefix follows the same per-row rule as in the first window.
                If chiffremultiple = 1 Then
                    calccalcul2.m1.Text = (nombrechiffre) & " x"
                    calccalcul2.m2.Text = (nombrechiffre) & " x"
                    If trd2 = 1 Then
                        calccalcul2.m3.Text = (nombrechiffre) & " x"
                        calccalcul2.m4.Text = (nombrechiffre) & " x"

                    End If
                    If trh2 = 1 Then
                        calccalcul2.m5.Text = (nombrechiffre) & " x"
                        calccalcul2.m6.Text = (nombrechiffre) & " x"
                    End If
                End If
            End If
        End If


        '------------------------------------------------------------------------------------------------------------------------------------------- avec le pion qui se met dans la boite du HAUt

        If trg1 = 0 And trg2 = 0 Then
            ' The third placement is tried only when neither side placement matched: the piece
            ' sits above a placed even-numbered piece. Example: an anchor at Top 300, Left 120 and
            ' a drop at Top 250, Left 125 give 250 - 300 + 53 = 3 and 5. Both are in range, so the
            ' piece snaps to Top 247, Left 120.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = ("triangle" + a.ToString + "_" + b.ToString)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            couleur1 = ("coul" + Mid(triangle, 9, 12) + "h")
                            couleur_triangle()
                            If triangle27_5.Top - ctrl.Top + 53 <= 10 And triangle27_5.Top - ctrl.Top + 53 >= -10 And triangle27_5.Left - ctrl.Left <= 10 And triangle27_5.Left - ctrl.Left >= -10 Then
                                ' The anchor's "h" side must show colour 2 or 4. Its number
                                ' becomes chiffre2h and is paired with this piece's bottom number
                                ' chiffre1b = 5 in row one.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = ("coul" + Mid(triangle, 9, 12) + "h")
                                    chiffrage()
                                    chiffre2h = chiffreh
                                    ' Subtracting 53 places the piece exactly one vertical step
                                    ' above the anchor, the same step the lower-neighbour tests
                                    ' use.
                                    triangle27_5.Top = ctrl.Top - 53
                                    triangle27_5.Left = ctrl.Left
                                    triangle27_5.Enabled = False
                                    trg3 = 1

                                Else
                                    triangle27_5.Top = triangle27_2.Top
                                    triangle27_5.Left = triangle27_2.Left
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' A placed piece exactly 30 pixels to the left must show colour 3 or 4 on its right
            ' side; its number is stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = ("triangle" + c.ToString + "_" + d.ToString)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then
                                couleur1 = ("coul" + Mid(triangle2, 9, 12) + "d")
                                couleur_triangle()
                                If triangle27_5.Left - 30 = ctrl2.Left And triangle27_5.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" + Mid(triangle2, 9, 12) + "d")
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd3 = 1

                                    Else
                                        triangle27_5.Top = triangle27_2.Top
                                        triangle27_5.Left = triangle27_2.Left
                                        triangle27_5.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A placed piece exactly 30 pixels to the right must show colour 1 or 4 on its left
            ' side. Both side tests set trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle" + f.ToString + "_" + g.ToString)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                                couleur1 = ("coul" + Mid(triangle3, 9, 12) + "g")
                                couleur_triangle()
                                If triangle27_5.Left + 30 = ctrl3.Left And triangle27_5.Top = ctrl3.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = ("coul" + Mid(triangle2, 9, 12) + "g")
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd3 = 1

                                    Else
                                        triangle27_5.Top = triangle27_2.Top
                                        triangle27_5.Left = triangle27_2.Left
                                        triangle27_5.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap guard runs once more for the position reached by the third placement.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = ("triangle" + h.ToString + "_" + i.ToString)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then
                            If triangle27_5.Top = ctrl4.Top And triangle27_5.Left = ctrl4.Left And ctrl4.Name <> "triangle27_5" Then
                                triangle27_5.Enabled = True
                                triangle27_5.Top = triangle27_2.Top
                                triangle27_5.Left = triangle27_2.Left
                                triangle27_5.Enabled = True
                                Return
                            End If
                        End If
                    Next
                Next
            Next

            ' Row one of this window pairs chiffre2h with chiffre1b. Whenever trd3 is set, row two
            ' is written from chiffre3d and chiffre1g.
            If trg3 = 1 Then
                Dim calccalcul3 As New calculseul
                calccalcul3.Show()

                If operation = 1 Then
                    calccalcul3.chiffre1.Text = chiffre2h
                    calccalcul3.chiffre2.Text = chiffre1b
                    calccalcul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calccalcul3.chiffre1.Text = chiffre2h
                        calccalcul3.chiffre2.Text = chiffre1b
                    Else
                        calccalcul3.chiffre1.Text = chiffre1b
                        calccalcul3.chiffre2.Text = chiffre2h
                    End If
                    calccalcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        calccalcul3.chiffre1.Text = chiffre2h
                        calccalcul3.chiffre2.Text = chiffre1b

                    Else
                        calccalcul3.chiffre1.Text = chiffre1b
                        calccalcul3.chiffre2.Text = chiffre2h
                    End If
                    calccalcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calccalcul3.chiffre1.Text = chiffre2h
                        calccalcul3.chiffre2.Text = chiffre1b
                    Else
                        calccalcul3.chiffre1.Text = chiffre1b
                        calccalcul3.chiffre2.Text = chiffre2h
                    End If
                    calccalcul3.signe1.Text = ":"
                End If

                ' The sign and ordering rules are the same as in the other windows. For "x", a
                ' fresh random draw decides the order.
                If trd3 = 1 Then
                    If operation = 1 Then

                        calccalcul3.chiffre3.Text = chiffre3d
                        calccalcul3.chiffre4.Text = chiffre1g
                        calccalcul3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calccalcul3.chiffre3.Text = chiffre3d
                            calccalcul3.chiffre4.Text = chiffre1g
                        Else
                            calccalcul3.chiffre3.Text = chiffre1g
                            calccalcul3.chiffre4.Text = chiffre3d
                        End If
                        calccalcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            calccalcul3.chiffre3.Text = chiffre3d
                            calccalcul3.chiffre4.Text = chiffre1g

                        Else
                            calccalcul3.chiffre3.Text = chiffre1g
                            calccalcul3.chiffre4.Text = chiffre3d
                        End If
                        calccalcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calccalcul3.chiffre3.Text = chiffre3d
                            calccalcul3.chiffre4.Text = chiffre1g
                        Else
                            calccalcul3.chiffre3.Text = chiffre1g
                            calccalcul3.chiffre4.Text = chiffre3d
                        End If
                        calccalcul3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calccalcul3.chiffre5.Text = chiffre4h
                        calccalcul3.chiffre6.Text = chiffre1b
                        calccalcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calccalcul3.chiffre5.Text = chiffre4h
                            calccalcul3.chiffre6.Text = chiffre1b
                        Else
                            calccalcul3.chiffre5.Text = chiffre1b
                            calccalcul3.chiffre6.Text = chiffre4h
                        End If
                        calccalcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            calccalcul3.chiffre5.Text = chiffre4h
                            calccalcul3.chiffre6.Text = chiffre1b

                        Else
                            calccalcul3.chiffre5.Text = chiffre1b
                            calccalcul3.chiffre6.Text = chiffre4h
                        End If
                        calccalcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calccalcul3.chiffre5.Text = chiffre4h
                            calccalcul3.chiffre6.Text = chiffre1b
                        Else
                            calccalcul3.chiffre5.Text = chiffre1b
                            calccalcul3.chiffre6.Text = chiffre4h
                        End If
                        calccalcul3.signe3.Text = ":"
                    End If
                End If

                ' The placeholder rules again, driven here by trd3 and trh3.
                If trd3 = 0 Then
                    calccalcul3.chiffre3.Text = "/"
                    calccalcul3.chiffre4.Text = "/"
                    calccalcul3.resultat2.Text = "/"
                    calccalcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calccalcul3.chiffre5.Text = "/"
                    calccalcul3.chiffre6.Text = "/"
                    calccalcul3.resultat3.Text = "/"
                    calccalcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calccalcul3.total.Text = "/"
                    calccalcul3.total.Enabled = False
                End If

                ' The multiple prefix is applied to rows one and two, and to row three when trh3
                ' is set.
                If chiffremultiple = 1 Then
                    calccalcul3.m1.Text = (nombrechiffre) & " x"
                    calccalcul3.m2.Text = (nombrechiffre) & " x"
                    If trd3 = 1 Then
                        calccalcul3.m3.Text = (nombrechiffre) & " x"
                        calccalcul3.m4.Text = (nombrechiffre) & " x"
                    End If
                    If trh3 = 1 Then
                        calccalcul3.m5.Text = (nombrechiffre) & " x"
                        calccalcul3.m6.Text = (nombrechiffre) & " x"
                    End If
                End If
            End If
        End If

        ' Any of the three placements counts as one drop. compteurtriangle is incremented and
        ' shown in compteur. Early returns never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When nothing matched and no check returned early, the piece goes back to triangle27_2's
        ' position. It stays enabled, since only a matched placement disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle27_5.Top = triangle27_2.Top
            triangle27_5.Left = triangle27_2.Left
        End If
    End Sub


End Class
