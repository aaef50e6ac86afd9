' Handles the release of the draggable piece triangle7_4 on the board in Panel1. A right click
' swaps it for triangle7_5; otherwise the drop is tested against already placed pieces in up to
' three passes, each only tried when the earlier ones did not snap. A pass snaps the piece beside
' or below a neighbour within a 10-pixel tolerance, then checks its other edges against the
' neighbours that now touch them. couleur_triangle reports an edge colour through couleur, and
' chiffrage reports an edge number through chiffred, chiffreg or chiffreb. A colour mismatch or an
' overlap sends the piece back to triangle7_1's position; a successful pass opens a calculseul
' exercise window and bumps the placement counter.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Placed pieces are recognised by Enabled being False: every neighbour scan below skips
    ''' enabled controls, and a successful snap disables triangle7_4 so that later drops of other
    ''' pieces treat it as placed.
    ''' </summary>
    Private Sub triangle7_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle7_4.MouseUpEvent
        ' One window variable per placement pass. At most one of them is created per call, because
        ' the second pass runs only when the first did not snap and the third only when neither
        ' did.
        Dim fenetre As calculseul

        Dim fenetre1 As calculseul

        Dim fenetre2 As calculseul

        ' A right click swaps in triangle7_5. The handler leaves here, so none of the neighbour
        ' checks below run.
        If e.button = 2 Then
            triangle7_4.Visible = False

            triangle7_5.Visible = True

            ' BringToFront raises triangle7_5 to the top of the panel's z-order, so pieces that
            ' share its position do not hide it.
            triangle7_5.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears _mouseDown. Any other button that is not the right
        ' button still falls through to the placement checks with the flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are cleared on every drop. The g flags record that a pass snapped, and
        ' the d and h flags record that the second and third rows of that pass's window have a
        ' partner. Without this reset, a previous drop's result could fill rows or increase the
        ' counter.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed numbers on this piece's edges: 5 on its left (g) edge, 3 on its
        ' right (d) edge and 2 on its h edge. The h edge is the one that meets a neighbour's
        ' bottom (b) edge. Each number is paired in the window with the number of the neighbour
        ' edge that touches it.
        chiffre1g = 5
        chiffre1d = 3
        chiffre1h = 2

        ' First pass: the drop is treated as landing to the right of a placed piece. a runs from 1
        ' to 61 and b takes only 1, 3 and 5, so only names from triangle1_1 up to triangle61_5
        ' with odd endings are looked for.
        a = 1

        While a < 62
            b = 1

            While b < 7
                ' Builds a candidate name; for example, a = 12 and b = 3 give triangle12_3. The
                ' For Each then walks all of Panel1's controls for that exact name, so each
                ' candidate costs a full pass over the panel.
                triangle = "triangle" + ((a)).ToString + "_" + ((b)).ToString
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate only counts when it is placed and the dropped piece's Top is
                        ' less than socle1.Top minus triangle1_1.Height. For example, with
                        ' socle1.Top 400 and a height of 53, the piece's Top must be under 347.
                        If ctrl.Enabled = False And triangle7_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 strips the "triangle" prefix, so triangle12_3
                            ' becomes coul12_3d. The trailing d selects that candidate's right
                            ' edge, which meets this piece's left edge.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The drop is accepted when triangle7_4 is within 10 pixels, both
                            ' ways, of the spot 30 pixels right of the candidate at the same
                            ' height. For example, a candidate at Left 100, Top 200 accepts Left
                            ' 120 to 140 and Top 190 to 210.
                            If triangle7_4.Top - ctrl.Top <= 10 And triangle7_4.Top - ctrl.Top >= -10 And triangle7_4.Left - (ctrl.Left + 30) <= 10 And triangle7_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' A right-edge colour of 3 or 4 matches. Colour 4 is also accepted
                                ' on left and bottom edges in the later checks, so it matches any
                                ' edge. Any other colour rejects the drop at once instead of
                                ' trying further candidates.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage is given the same edge name through chiffre, and
                                    ' the right-edge number is then read from chiffred. It becomes
                                    ' the neighbour operand set against this piece's 5.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps to the exact offset so that the later
                                    ' exact-equality tests at +30, -30 and -53 pixels can match.
                                    ' Left at the tolerant drop position, those tests would fail.
                                    triangle7_4.Top = ctrl.Top
                                    triangle7_4.Left = ctrl.Left + 30

                                    ' Disabling marks the piece as placed, which is what the
                                    ' neighbour and overlap scans of other drops look for.
                                    triangle7_4.Enabled = False

                                    ' trg1 gates the two further edge checks and the first window.
                                    ' It also keeps the second and third passes from running.
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece returns to triangle7_1's
                                    ' position and the handler ends, so no window opens and the
                                    ' counter stays as it was.
                                    triangle7_4.Top = triangle7_1.Top
                                    triangle7_4.Left = triangle7_1.Left

                                    Exit Sub
                                End If
                            End If
                        End If


                    End If
                Next
                ' The step of 2 keeps b odd. Even-numbered names are only looked at by the overlap
                ' scan further down.
                b += 2
            End While
            a += 1
        End While

        ' Second check of the first pass: with the piece now snapped, it looks for a placed piece
        ' exactly 30 pixels to its right at the same Top, whose left (g) edge meets this piece's
        ' right edge.
        If trg1 = 1 Then
            c = 1
            While c < 62
                d = 1
                While d < 7
                    triangle2 = "triangle" + ((c)).ToString + "_" + ((d)).ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                Call couleur_triangle()
                                ' Exact equality is used here rather than a tolerance, because
                                ' triangle7_4 has just been moved to a precise offset from its
                                ' first neighbour.
                                If triangle7_4.Left + 30 = ctrl2.Left And triangle7_4.Top = ctrl2.Top Then
                                    ' A left-edge colour of 2 or 4 matches. A mismatch undoes the
                                    ' placement by re-enabling the piece and sending it back to
                                    ' triangle7_1.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' The right neighbour's left-edge number is later paired
                                        ' with this piece's right-edge 3 in the window's second
                                        ' row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle7_4.Top = triangle7_1.Top
                                        triangle7_4.Left = triangle7_1.Left
                                        ' Enabled must be restored here because the snap above
                                        ' already disabled the piece. Without this, a rejected
                                        ' piece would stay marked as placed.
                                        triangle7_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    d += 2
                End While
                c += 1
            End While
        End If

        ' Third check of the first pass: it looks for a placed piece exactly 53 pixels higher at
        ' the same Left, whose bottom (b) edge meets this piece's h edge.
        If trg1 = 1 Then
            f = 1
            While f < 62
                g = 1
                While g < 7
                    triangle3 = "triangle" + ((f)).ToString + "_" + ((g)).ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                Call couleur_triangle()
                                If triangle7_4.Top - 53 = ctrl3.Top And triangle7_4.Left = ctrl3.Left Then
                                    ' A bottom-edge colour of 1 or 4 matches. The number read into
                                    ' chiffre4b is paired with this piece's 2 in the third row.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle7_4.Top = triangle7_1.Top
                                        triangle7_4.Left = triangle7_1.Left
                                        triangle7_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                    g += 2
                End While

                f += 1
            End While
        End If


        ' The overlap scan runs whether or not a snap happened. i takes 2, 4 and 6, so it checks
        ' even-numbered names, and any placed one at exactly the same Top and Left sends the piece
        ' back.
        h = 1
        While h < 62
            i = 2
            While i < 7
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle7_4 itself. It falls in this
                            ' even-numbered range and is disabled after a snap, so without the
                            ' test it would always match its own position.
                            If triangle7_4.Top = ctrl4.Top And triangle7_4.Left = ctrl4.Left And ctrl4.Name <> "triangle7_4" Then
                                ' Enabled is set True both before and after the move, so a snapped
                                ' piece that overlaps another returns as draggable.
                                triangle7_4.Enabled = True
                                triangle7_4.Top = triangle7_1.Top
                                triangle7_4.Left = triangle7_1.Left

                                triangle7_4.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If

                Next
                i += 2
            End While
            h += 1
        End While

        ' Builds the exercise window for the first pass. Show returns immediately, so the handler
        ' goes on to fill the labels of the window it has just displayed.
        If trg1 = 1 Then
            fenetre = New calculseul
            fenetre.Show()

            ' operation chooses the sign: 1 shows "+", 2 shows "-", 3 shows "x" and 4 shows ":".
            ' For "+" the neighbour's right-edge number goes first and this piece's 5 second.
            If operation = 1 Then
                fenetre.chiffre1.Text = chiffre2d
                fenetre.chiffre2.Text = chiffre1g
                fenetre.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the larger number goes first. chiffre2d = 7 gives 7 - 5, chiffre2d = 3
                ' gives 5 - 3, and a tie at 5 takes the Else branch, which shows the same two
                ' numbers.
                If chiffre2d > chiffre1g Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int gives 1 or 2. The order of the two factors is therefore picked at
                ' random.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For ":" the larger number is the dividend, chosen by the same comparison as for
                ' "-". For example, a neighbour value of 10 against 5 shows 10 : 5.
                If chiffre2d > chiffre1g Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If

                fenetre.signe1.Text = ":"
            End If

            ' The second row is filled only when the right neighbour was found. It pairs that
            ' neighbour's left-edge number with this piece's right-edge 3.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenetre.chiffre3.Text = chiffre3g
                    fenetre.chiffre4.Text = chiffre1d
                    fenetre.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre3g = 2 against 3 takes the Else branch and shows 3 - 2.
                    If chiffre3g > chiffre1d Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If

                    fenetre.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If

                    fenetre.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the upper neighbour's bottom-edge number with this piece's
            ' h-edge 2.
            If trh1 = 1 Then
                If operation = 1 Then
                    fenetre.chiffre5.Text = chiffre4b
                    fenetre.chiffre6.Text = chiffre1h
                    fenetre.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre4b = 6 against 2 shows 6 - 2, while chiffre4b = 1 shows
                    ' 2 - 1.
                    If chiffre4b > chiffre1h Then
                        fenetre.chiffre5.Text = chiffre4b
                        fenetre.chiffre6.Text = chiffre1h
                    Else
                        fenetre.chiffre5.Text = chiffre1h
                        fenetre.chiffre6.Text = chiffre4b
                    End If

                    fenetre.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetre.chiffre5.Text = chiffre4b
                        fenetre.chiffre6.Text = chiffre1h
                    Else
                        fenetre.chiffre5.Text = chiffre1h
                        fenetre.chiffre6.Text = chiffre4b
                    End If

                    fenetre.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        fenetre.chiffre5.Text = chiffre4b
                        fenetre.chiffre6.Text = chiffre1h
                    Else
                        fenetre.chiffre5.Text = chiffre1h
                        fenetre.chiffre6.Text = chiffre4b
                    End If

                    fenetre.signe3.Text = ":"
                End If
            End If

            ' Rows without a partner show "/" in both operands and the answer box, and that
            ' resultat box is disabled.
            If trd1 = 0 Then
                fenetre.chiffre3.Text = "/"
                fenetre.chiffre4.Text = "/"
                fenetre.resultat2.Text = "/"

                fenetre.resultat2.Enabled = False


            End If

            If trh1 = 0 Then
                fenetre.chiffre5.Text = "/"
                fenetre.chiffre6.Text = "/"
                fenetre.resultat3.Text = "/"

                fenetre.resultat3.Enabled = False


            End If

            ' When only the first row exists, the total box is also set to "/" and disabled. If
            ' either extra row was filled, the total is left as calculseul created it.
            If trd1 = 0 And trh1 = 0 Then
                fenetre.total.Text = "/"
                fenetre.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's operand labels get nombrechiffre
            ' followed by " x"; for example, nombrechiffre 10 shows "10 x". m1 and m2 are always
            ' set because the first row always exists.
            If chiffremultiple = 1 Then
                fenetre.m1.Text = nombrechiffre & " x"
                fenetre.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    fenetre.m3.Text = nombrechiffre & " x"
                    fenetre.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    fenetre.m5.Text = nombrechiffre & " x"
                    fenetre.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second pass, tried only when the first did not snap: the piece lands to the left of a
        ' placed piece, at ctrl.Left - 30.
        If trg1 = 0 Then
            a = 1
            While a < 62
                b = 1
                While b < 7
                    triangle = "triangle" + ((a)).ToString + "_" + ((b)).ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle7_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The g suffix selects the candidate's left edge, which meets this
                                ' piece's right edge. So the colour test is 2 or 4, and the number
                                ' is paired with this piece's 3.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                Call couleur_triangle()
                                ' For example, a candidate at Left 100, Top 200 accepts a drop at
                                ' Left 60 to 80 and Top 190 to 210, then snaps the piece to Left
                                ' 70, Top 200.
                                If triangle7_4.Top - ctrl.Top <= 10 And triangle7_4.Top - ctrl.Top >= -10 And triangle7_4.Left - (ctrl.Left - 30) <= 10 And triangle7_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' The right-hand candidate's left-edge number becomes the
                                        ' first row's neighbour operand in this pass's window.
                                        chiffre2g = chiffreg
                                        triangle7_4.Top = ctrl.Top
                                        triangle7_4.Left = ctrl.Left - 30

                                        triangle7_4.Enabled = False

                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' As in the first pass, a mismatch returns the piece to
                                        ' triangle7_1 and ends the handler before any window or
                                        ' counter change.
                                        triangle7_4.Top = triangle7_1.Top
                                        triangle7_4.Left = triangle7_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If


                        End If
                    Next
                    b += 2
                End While

                a += 1
            End While

            ' Looks for a neighbour exactly 30 pixels further left whose right (d) edge meets this
            ' piece's left edge. It needs colour 3 or 4, and its number chiffre3d is paired with
            ' this piece's 5.
            If trg2 = 1 Then
                c = 1
                While c < 62
                    d = 1
                    While d < 7
                        triangle2 = "triangle" + ((c)).ToString + "_" + ((d)).ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle7_4.Left - 30 = ctrl2.Left And triangle7_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle7_4.Top = triangle7_1.Top
                                            triangle7_4.Left = triangle7_1.Left
                                            ' The piece was disabled by the snap in this pass, so
                                            ' it is re-enabled before being sent back.
                                            triangle7_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next

                        d += 2
                    End While
                    c += 1
                End While
            End If

            ' The upper-neighbour test is the same as in the first pass: 53 pixels up, the b edge,
            ' colour 1 or 4, and the number stored in chiffre4b.
            If trg2 = 1 Then
                f = 1
                While f < 62
                    g = 1
                    While g < 7
                        triangle3 = "triangle" + ((f)).ToString + "_" + ((g)).ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    Call couleur_triangle()
                                    If triangle7_4.Top - 53 = ctrl3.Top And triangle7_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle7_4.Top = triangle7_1.Top
                                            triangle7_4.Left = triangle7_1.Left
                                            triangle7_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If


                            End If

                        Next
                        g += 2
                    End While

                    f += 1
                End While

            End If

            ' The same overlap scan over even-numbered names, now run against the position the
            ' second pass snapped to.
            h = 1
            While h < 62
                i = 2
                While i < 7
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' A placed even-numbered piece at the identical position means the
                                ' two would be stacked, so the drop is undone.
                                If triangle7_4.Top = ctrl4.Top And triangle7_4.Left = ctrl4.Left And ctrl4.Name <> "triangle7_4" Then
                                    triangle7_4.Enabled = True
                                    triangle7_4.Top = triangle7_1.Top
                                    triangle7_4.Left = triangle7_1.Left

                                    triangle7_4.Enabled = True

                                    Exit Sub
                                End If


                            End If

                        End If

                    Next
                    i += 2
                End While
                h += 1
            End While
            ' In the second pass's window, the first row pairs the right-hand neighbour's
            ' left-edge number with 3. The second row pairs the left neighbour with 5, and the
            ' third the upper neighbour with 2.
            If trg2 = 1 Then
                fenetre1 = New calculseul
                fenetre1.Show()
                If operation = 1 Then
                    fenetre1.chiffre1.Text = chiffre2g
                    fenetre1.chiffre2.Text = chiffre1d
                    fenetre1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2g = 1 against 3 takes the Else branch and shows 3 - 1.
                    If chiffre2g > chiffre1d Then
                        fenetre1.chiffre1.Text = chiffre2g
                        fenetre1.chiffre2.Text = chiffre1d
                    Else
                        fenetre1.chiffre1.Text = chiffre1d
                        fenetre1.chiffre2.Text = chiffre2g
                    End If

                    fenetre1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetre1.chiffre1.Text = chiffre2g
                        fenetre1.chiffre2.Text = chiffre1d
                    Else
                        fenetre1.chiffre1.Text = chiffre1d
                        fenetre1.chiffre2.Text = chiffre2g
                    End If
                    fenetre1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fenetre1.chiffre1.Text = chiffre2g
                        fenetre1.chiffre2.Text = chiffre1d
                    Else
                        fenetre1.chiffre1.Text = chiffre1d
                        fenetre1.chiffre2.Text = chiffre2g
                    End If

                    fenetre1.signe1.Text = ":"
                End If

                ' The second row exists only if a left neighbour with a matching right edge was
                ' found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        fenetre1.chiffre3.Text = chiffre3d
                        fenetre1.chiffre4.Text = chiffre1g
                        fenetre1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre1.chiffre3.Text = chiffre3d
                            fenetre1.chiffre4.Text = chiffre1g
                        Else
                            fenetre1.chiffre3.Text = chiffre1g
                            fenetre1.chiffre4.Text = chiffre3d
                        End If
                        fenetre1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetre1.chiffre3.Text = chiffre3d
                            fenetre1.chiffre4.Text = chiffre1g
                        Else
                            fenetre1.chiffre3.Text = chiffre1g
                            fenetre1.chiffre4.Text = chiffre3d
                        End If
                        fenetre1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre1.chiffre3.Text = chiffre3d
                            fenetre1.chiffre4.Text = chiffre1g
                        Else
                            fenetre1.chiffre3.Text = chiffre1g
                            fenetre1.chiffre4.Text = chiffre3d
                        End If
                        fenetre1.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        fenetre1.chiffre5.Text = chiffre4b
                        fenetre1.chiffre6.Text = chiffre1h
                        fenetre1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            fenetre1.chiffre5.Text = chiffre4b
                            fenetre1.chiffre6.Text = chiffre1h
                        Else
                            fenetre1.chiffre5.Text = chiffre1h
                            fenetre1.chiffre6.Text = chiffre4b
                        End If

                        fenetre1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetre1.chiffre5.Text = chiffre4b
                            fenetre1.chiffre6.Text = chiffre1h
                        Else
                            fenetre1.chiffre5.Text = chiffre1h
                            fenetre1.chiffre6.Text = chiffre4b
                        End If

                        fenetre1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            fenetre1.chiffre5.Text = chiffre4b
                            fenetre1.chiffre6.Text = chiffre1h
                        Else
                            fenetre1.chiffre5.Text = chiffre1h
                            fenetre1.chiffre6.Text = chiffre4b
                        End If

                        fenetre1.signe3.Text = ":"
                    End If
                End If


                ' The same blanking as in the first window, driven by this pass's own d and h
                ' flags.
                If trd2 = 0 Then
                    fenetre1.chiffre3.Text = "/"
                    fenetre1.chiffre4.Text = "/"
                    fenetre1.resultat2.Text = "/"

                    fenetre1.resultat2.Enabled = False


                End If

                If trh2 = 0 Then
                    fenetre1.chiffre5.Text = "/"
                    fenetre1.chiffre6.Text = "/"
                    fenetre1.resultat3.Text = "/"

                    fenetre1.resultat3.Enabled = False


                End If

                If trd2 = 0 And trh2 = 0 Then
                    fenetre1.total.Text = "/"
                    fenetre1.total.Enabled = False
                End If

                ' This pass uses the same prefix rule for chiffremultiple, with m3 to m6 set only
                ' for rows that were filled.
                If chiffremultiple = 1 Then
                    fenetre1.m1.Text = nombrechiffre & " x"
                    fenetre1.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        fenetre1.m3.Text = nombrechiffre & " x"
                        fenetre1.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        fenetre1.m5.Text = nombrechiffre & " x"
                        fenetre1.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Third pass, tried only when neither side snap happened: the piece lands directly below a
        ' placed piece.
        If trg1 = 0 And trg2 = 0 Then
            a = 1
            While a < 62
                b = 1
                While b < 7
                    triangle = "triangle" + ((a)).ToString + "_" + ((b)).ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle7_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                Call couleur_triangle()
                                ' Top - ctrl.Top - 53 within ±10 means the piece is 43 to 63
                                ' pixels below the candidate. For example, a candidate at Top 200,
                                ' Left 100 accepts Top 243 to 263 and Left 90 to 110.
                                If triangle7_4.Top - ctrl.Top - 53 <= 10 And triangle7_4.Top - ctrl.Top - 53 >= -10 And triangle7_4.Left - ctrl.Left <= 10 And triangle7_4.Left - ctrl.Left >= -10 Then
                                    ' The candidate's bottom edge meets this piece's h edge.
                                    ' Colour 1 or 4 matches, and the number chiffre2b is paired
                                    ' with this piece's 2.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece snaps to exactly 53 pixels under the candidate
                                        ' at the same Left, so the side checks below can use exact
                                        ' equality.
                                        triangle7_4.Top = ctrl.Top + 53
                                        triangle7_4.Left = ctrl.Left

                                        triangle7_4.Enabled = False

                                        trg3 = 1
                                    Else
                                        triangle7_4.Top = triangle7_1.Top
                                        triangle7_4.Left = triangle7_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If


                        End If
                    Next
                    b += 2
                End While

                a += 1
            End While

            ' Looks for a left neighbour at exactly Left - 30 and the same Top. Its right (d) edge
            ' needs colour 3 or 4, and its number is paired with this piece's 5.
            If trg3 = 1 Then
                c = 1
                While c < 62
                    d = 1
                    While d < 7
                        triangle2 = "triangle" + ((c)).ToString + "_" + ((d)).ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle7_4.Left - 30 = ctrl2.Left And triangle7_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle7_4.Top = triangle7_1.Top
                                            triangle7_4.Left = triangle7_1.Left
                                            triangle7_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If


                            End If

                        Next
                        d += 2
                    End While

                    c += 1
                End While
            End If

            ' Looks for a right neighbour at exactly Left + 30. Its left (g) edge needs colour 2
            ' or 4, and its number goes to chiffre4g. trh3 records it, so in this pass the third
            ' row holds the right-hand pair, not an upper one.
            If trg3 = 1 Then
                f = 1
                While f < 62
                    g = 1
                    While g < 7
                        triangle3 = "triangle" + ((f)).ToString + "_" + ((g)).ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    Call couleur_triangle()
                                    If triangle7_4.Left + 30 = ctrl3.Left And triangle7_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle7_4.Top = triangle7_1.Top
                                            triangle7_4.Left = triangle7_1.Left
                                            triangle7_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If

                        Next
                        g += 2
                    End While

                    f += 1
                End While
            End If

            ' The overlap scan repeats for the position below the candidate.
            h = 1
            While h < 62
                i = 2
                While i < 7
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle7_4.Top = ctrl4.Top And triangle7_4.Left = ctrl4.Left And ctrl4.Name <> "triangle7_4" Then
                                    triangle7_4.Enabled = True
                                    triangle7_4.Top = triangle7_1.Top
                                    triangle7_4.Left = triangle7_1.Left

                                    triangle7_4.Enabled = True

                                    Exit Sub
                                End If


                            End If

                        End If

                    Next
                    i += 2
                End While
                h += 1
            End While

            ' In the third pass's window, the first row pairs the upper neighbour's bottom number
            ' with 2. The second row pairs the left neighbour with 5, and the third the right
            ' neighbour with 3.
            If trg3 = 1 Then
                fenetre2 = New calculseul
                fenetre2.Show()
                If operation = 1 Then
                    fenetre2.chiffre1.Text = chiffre2b
                    fenetre2.chiffre2.Text = chiffre1h
                    fenetre2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2b = 4 against 2 shows 4 - 2, and chiffre2b = 2 ties and
                    ' shows 2 - 2 from the Else branch.
                    If chiffre2b > chiffre1h Then
                        fenetre2.chiffre1.Text = chiffre2b
                        fenetre2.chiffre2.Text = chiffre1h
                    Else
                        fenetre2.chiffre1.Text = chiffre1h
                        fenetre2.chiffre2.Text = chiffre2b
                    End If

                    fenetre2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetre2.chiffre1.Text = chiffre2b
                        fenetre2.chiffre2.Text = chiffre1h
                    Else
                        fenetre2.chiffre1.Text = chiffre1h
                        fenetre2.chiffre2.Text = chiffre2b
                    End If
                    fenetre2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        fenetre2.chiffre1.Text = chiffre2b
                        fenetre2.chiffre2.Text = chiffre1h
                    Else
                        fenetre2.chiffre1.Text = chiffre1h
                        fenetre2.chiffre2.Text = chiffre2b
                    End If

                    fenetre2.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        fenetre2.chiffre3.Text = chiffre3d
                        fenetre2.chiffre4.Text = chiffre1g
                        fenetre2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If

                        fenetre2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        fenetre2.chiffre5.Text = chiffre4g
                        fenetre2.chiffre6.Text = chiffre1d
                        fenetre2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' For example, chiffre4g = 1 against 3 takes the Else branch and shows 3 -
                        ' 1.
                        If chiffre4g > chiffre1d Then
                            fenetre2.chiffre5.Text = chiffre4g
                            fenetre2.chiffre6.Text = chiffre1d
                        Else
                            fenetre2.chiffre5.Text = chiffre1d
                            fenetre2.chiffre6.Text = chiffre4g
                        End If
                        fenetre2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetre2.chiffre5.Text = chiffre4g
                            fenetre2.chiffre6.Text = chiffre1d
                        Else
                            fenetre2.chiffre5.Text = chiffre1d
                            fenetre2.chiffre6.Text = chiffre4g
                        End If

                        fenetre2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            fenetre2.chiffre5.Text = chiffre4g
                            fenetre2.chiffre6.Text = chiffre1d
                        Else
                            fenetre2.chiffre5.Text = chiffre1d
                            fenetre2.chiffre6.Text = chiffre4g
                        End If

                        fenetre2.signe3.Text = ":"
                    End If
                End If


                ' Rows without a partner are blanked with "/" and their answer boxes disabled,
                ' driven by the third pass's flags.
                If trd3 = 0 Then
                    fenetre2.chiffre3.Text = "/"
                    fenetre2.chiffre4.Text = "/"
                    fenetre2.resultat2.Text = "/"

                    fenetre2.resultat2.Enabled = False


                End If

                If trh3 = 0 Then
                    fenetre2.chiffre5.Text = "/"
                    fenetre2.chiffre6.Text = "/"
                    fenetre2.resultat3.Text = "/"

                    fenetre2.resultat3.Enabled = False


                End If

                If trd3 = 0 And trh3 = 0 Then
                    fenetre2.total.Text = "/"
                    fenetre2.total.Enabled = False
                End If

                ' The same nombrechiffre prefix rule applies, with m3 and m4 tied to the left
                ' neighbour and m5 and m6 to the right neighbour.
                If chiffremultiple = 1 Then
                    fenetre2.m1.Text = nombrechiffre & " x"
                    fenetre2.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        fenetre2.m3.Text = nombrechiffre & " x"
                        fenetre2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        fenetre2.m5.Text = nombrechiffre & " x"
                        fenetre2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle7_4.Top = triangle7_4.Top
            triangle7_4.Left = triangle7_4.Left
        End If

        ' The counter goes up by one per successful drop, since at most one of the three snap
        ' flags can be set. Every rejection path exits before reaching this point; the running
        ' total is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub

End Class
