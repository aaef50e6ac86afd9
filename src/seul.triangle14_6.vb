' Handles the release of the triangle14_6 puzzle piece on the seul form: it tries to attach the
' piece to a piece already placed in Panel1, checks which other edges then touch placed pieces,
' and fills a new calculseul form with arithmetic built from the paired edge values. Three
' attachment cases are tried in order (piece to the right of a placed piece, to its left, then
' below it), and a later case runs only when the earlier ones set no flag. Each edge check writes
' a name into couleur1, calls couleur_triangle and then reads couleur; an accepted edge writes the
' same name into chiffre, calls chiffrage and copies chiffred, chiffreg or chiffreb into a
' class-level chiffre field. A color mismatch on a touching edge, or an overlap with a placed
' piece, sends the piece back to triangle14_1's spot and leaves the handler. A completed
' attachment disables the piece, starts Timer2, sets valide to "1" and raises compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on each mouse button release over triangle14_6. Only e.button values 2 and 1 are
    ''' tested; any other value skips both tests and goes straight into the placement checks.
    ''' </summary>
    Private Sub triangle14_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle14_6.MouseUpEvent

        ' A right click swaps to triangle14_1 and brings it forward. The handler stops there, so the
        ' placement checks below do not run for this piece.
        If e.button = 2 Then
            triangle14_6.Visible = False
            triangle14_1.Visible = True
            triangle14_1.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then

            ' Only a left release clears _mouseDown, but the placement logic below runs for any
            ' button except 2.
            _mouseDown = False
        End If

        ' All nine flags are reset on each release. trg1, trg2 and trg3 record which attachment
        ' case succeeded, and the matching trd and trh flags record whether a second and a third
        ' edge also touch a placed piece. Together they decide which rows of the calculseul form
        ' get numbers and whether the counter moves.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' Fixed values of this piece's own three edges, under the suffixes g, d and h. Each is the
        ' second operand of a row: g is paired with a neighbor's d value, d with a neighbor's g
        ' value, and h with a neighbor's b value, matching how the position checks below line the
        ' pieces up.
        chiffre1g = 6
        chiffre1d = 9
        chiffre1h = 6

        ' Case 1: the piece was dropped to the right of a placed piece. Only names ending in _1,
        ' _3 or _5 are searched, so this piece, whose name ends in _6, is never tested against
        ' itself. Each candidate name is matched by walking all of Panel1.Controls, so a name with
        ' no control behind it simply matches nothing.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece. The Top test lets the piece
                        ' attach only while its Top is above socle1.Top minus the height of
                        ' triangle1_1. Lower than that, this case never attaches.
                        If ctrl.Enabled = False And triangle14_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest, so "triangle3_5" gives "coul3_5d". couleur1 has to be set
                            ' before couleur_triangle is called, and couleur is read only after
                            ' that call returns.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' This is a snap window of plus or minus 10 px on both axes, centered
                            ' on the spot 30 px right of the placed piece. Example: ctrl at Left
                            ' 100, Top 200 and the piece at Left 135, Top 195 give 135 - 130 = 5
                            ' and 195 - 200 = -5. Both are inside the window, so the piece snaps
                            ' to Left 130, Top 200.
                            If triangle14_6.Top - ctrl.Top <= 10 And triangle14_6.Top - ctrl.Top >= -10 And triangle14_6.Left - (ctrl.Left + 30) <= 10 And triangle14_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d-suffixed edge is accepted for codes 1 and 4. The other
                                ' checks accept 2 or 4 for g edges and 3 or 4 for b edges, so code
                                ' 4 fits any edge.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre must name the same edge before chiffrage runs. Its d
                                    ' result becomes chiffre2d, the first operand of row 1.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle14_6.Top = ctrl.Top
                                    triangle14_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the same
                                    ' test other pieces use when they scan for neighbors. The scan
                                    ' keeps going after a match, so a later piece in name order
                                    ' that is also in range of the new position can move the piece
                                    ' again and overwrite chiffre2d.
                                    triangle14_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A touching piece of the wrong color sends this piece back to
                                    ' triangle14_1's spot and ends the handler at once. Neither of
                                    ' the other attachment cases is tried, and the counter is not
                                    ' raised.
                                    triangle14_6.Top = triangle14_1.Top
                                    triangle14_6.Left = triangle14_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next a

        ' Second edge for case 1: a placed piece 30 px further right at the same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Exact equality is used here instead of a window because the snap
                                ' above has already set exact coordinates. Example: with the piece
                                ' at Left 130, Top 200, a placed piece at Left 160, Top 200
                                ' matches.
                                If triangle14_6.Left + 30 = ctrl2.Left And triangle14_6.Top = ctrl2.Top Then
                                    ' The neighbor's g edge faces this piece's d edge, so
                                    ' chiffre3g is later paired with chiffre1d.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap has already disabled the piece, so a rejection
                                        ' here enables it again while returning it to
                                        ' triangle14_1's spot.
                                        triangle14_6.Top = triangle14_1.Top
                                        triangle14_6.Left = triangle14_1.Left
                                        triangle14_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next c
        End If


        ' Third edge for case 1: a placed piece directly above. Its b code must be 3 or 4, and
        ' chiffre4b is later paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' The piece above sits exactly 53 px higher at the same Left.
                                ' Example: with the piece at Left 130, Top 200, a placed piece at
                                ' Left 130, Top 147 passes, because 200 - 53 = 147.
                                If triangle14_6.Top - 53 = ctrl3.Top And triangle14_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()

                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle14_6.Top = triangle14_1.Top
                                        triangle14_6.Left = triangle14_1.Left
                                        triangle14_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next f
        End If

        ' Overlap check, run whether or not case 1 attached. Any placed piece ending in _2, _4 or
        ' _6 at exactly this piece's position cancels the drop. The name test is needed because
        ' triangle14_6 is in this set and is disabled after a snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle14_6.Top = ctrl4.Top And triangle14_6.Left = ctrl4.Left And ctrl4.Name <> "triangle14_6" Then
                                ' This return happens before any calculseul form is built, so an
                                ' overlapping drop shows no exercise and leaves the counter
                                ' unchanged.
                                triangle14_6.Enabled = True
                                triangle14_6.Top = triangle14_1.Top
                                triangle14_6.Left = triangle14_1.Left
                                triangle14_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Builds the exercise for case 1. Each successful drop shows a new calculseul instance,
        ' and its labels are filled after Show, while the form is already visible.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' Row 1 pairs the left neighbor's chiffre2d with this piece's chiffre1g. operation
            ' picks the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":". Any other
            ' value leaves row 1's operands and sign unset here.
            If operation = 1 Then

                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For "-" and ":", the value that compares greater goes first. Example: chiffre2d
                ' 4 and chiffre1g 6 give 6 - 4. Equal values take the Else branch, which puts
                ' chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else : calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) yields 1 or 2, because Rnd returns a value from 0 up to but
                ' not including 1. With 1 the neighbor's value goes first, and with 2 this piece's
                ' value goes first, so the order of a multiplication varies between drops.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else : calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else : calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbor was found. It pairs chiffre3g with
            ' chiffre1d under the same sign and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then

                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else : calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If

                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else : calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If

                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else : calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If

                    calcul1.signe2.Text = ":"
                End If
            End If
            ' Row 3 uses the piece above: chiffre4b paired with chiffre1h, under the same rules.
            If trh1 = 1 Then

                If operation = 1 Then

                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else : calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If

                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else : calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If

                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else : calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If

                    calcul1.signe3.Text = ":"
                End If
            End If
            ' A row with no matching neighbor shows "/" in every box, and its result box is
            ' disabled so nothing can be typed there.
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
            ' When only the attachment edge is paired there is nothing to add up, so the total box
            ' is blanked and disabled the same way.
            If trd1 = 0 And trh1 = 0 Then

                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand gets a label of nombrechiffre
            ' followed by " x". Rows 2 and 3 get these labels only when their flag is set.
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

        ' Case 2: tried only when case 1 did not attach. The piece was dropped to the left of a
        ' placed piece, and that placed piece's g edge is checked.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle14_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' This is the same plus or minus 10 px window, centered on
                                ' ctrl.Left - 30. Example: ctrl at Left 100, Top 200 and the piece
                                ' at Left 75, Top 204 give 75 - 70 = 5 and 4, so the piece snaps
                                ' to Left 70, Top 200.
                                If triangle14_6.Top - ctrl.Top <= 10 And triangle14_6.Top - ctrl.Top >= -10 And triangle14_6.Left - (ctrl.Left - 30) <= 10 And triangle14_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle14_6.Top = ctrl.Top
                                        triangle14_6.Left = ctrl.Left - 30
                                        triangle14_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this case, and this handler
                                        ' never sets it back.
                                        gauche = 1
                                    Else
                                        triangle14_6.Top = triangle14_1.Top
                                        triangle14_6.Left = triangle14_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next a
            ' Second edge for case 2: a placed piece 30 px further left at the same Top. Its d
            ' code must be 1 or 4, and its value chiffre3d is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle14_6.Left - 30 = ctrl2.Left And triangle14_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle14_6.Top = triangle14_1.Top
                                            triangle14_6.Left = triangle14_1.Left
                                            triangle14_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next c
            End If

            ' Third edge for case 2: the piece 53 px above, with the same test and pairing as in
            ' case 1. It writes chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle14_6.Top - 53 = ctrl3.Top And triangle14_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle14_6.Top = triangle14_1.Top
                                            triangle14_6.Left = triangle14_1.Left
                                            triangle14_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next f
            End If
            ' This is the same overlap check as after case 1. It also runs when case 2 did not
            ' attach, so an even-numbered placed piece at exactly the dropped spot still sends the
            ' piece back.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle14_6.Top = ctrl4.Top And triangle14_6.Left = ctrl4.Left And ctrl4.Name <> "triangle14_6" Then
                                    triangle14_6.Enabled = True

                                    triangle14_6.Top = triangle14_1.Top
                                    triangle14_6.Left = triangle14_1.Left
                                    triangle14_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Case 2 exercise: row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4b with chiffre1h. The sign and ordering rules are
            ' the same as in case 1.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then

                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else : calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else : calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else : calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = ":"

                End If

                If trd2 = 1 Then

                    If operation = 1 Then

                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else : calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If

                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else : calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If

                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else : calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If

                        calcul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then

                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else : calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If

                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else : calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If

                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else : calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If

                        calcul2.signe3.Text = ":"
                    End If
                End If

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


        ' Case 3: tried only when neither side attachment worked. The piece was dropped under a
        ' placed piece, whose b code must be 3 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle14_6.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' The window is centered 53 px below the placed piece. Example:
                                ' ctrl at Left 100, Top 147 and the piece at Left 104, Top 198
                                ' give 198 - 147 - 53 = -2 and 104 - 100 = 4, so the piece snaps
                                ' to Left 100, Top 200.
                                If triangle14_6.Top - ctrl.Top - 53 <= 10 And triangle14_6.Top - ctrl.Top - 53 >= -10 And triangle14_6.Left - ctrl.Left <= 10 And triangle14_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle14_6.Top = ctrl.Top + 53
                                        triangle14_6.Left = ctrl.Left
                                        triangle14_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle14_6.Top = triangle14_1.Top
                                        triangle14_6.Left = triangle14_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next a
            ' Case 3 checks no piece above. Its extra edges are a placed piece 30 px to the left,
            ' checked here on its d code and later paired as chiffre3d with chiffre1g, and a
            ' placed piece 30 px to the right.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If triangle14_6.Left - 30 = ctrl2.Left And triangle14_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle14_6.Top = triangle14_1.Top
                                            triangle14_6.Left = triangle14_1.Left
                                            triangle14_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next c
            End If

            ' The right-hand neighbor's g edge must have code 2 or 4. Its value goes to chiffre4g,
            ' and row 3 pairs it with chiffre1d rather than with chiffre1h.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle14_6.Left + 30 = ctrl3.Left And triangle14_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle14_6.Top = triangle14_1.Top
                                            triangle14_6.Left = triangle14_1.Left
                                            triangle14_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next f
            End If
            ' The overlap check runs a third time with the same rule, now against the position
            ' case 3 may have set.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle14_6.Top = ctrl4.Top And triangle14_6.Left = ctrl4.Left And ctrl4.Name <> "triangle14_6" Then
                                    triangle14_6.Enabled = True

                                    triangle14_6.Top = triangle14_1.Top
                                    triangle14_6.Left = triangle14_1.Left
                                    triangle14_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Case 3 exercise: row 1 pairs the upper piece's chiffre2b with chiffre1h, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then

                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else : calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If

                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else : calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If

                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else : calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If

                    calcul3.signe1.Text = ":"

                End If

                If trd3 = 1 Then

                    If operation = 1 Then

                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else : calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If

                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else : calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If

                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else : calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If

                        calcul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then

                    If operation = 1 Then

                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else : calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If

                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else : calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If

                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else : calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If

                        calcul3.signe3.Text = ":"
                    End If
                End If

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

        ' When no case attached, the piece goes back to triangle14_1's spot without leaving the
        ' handler early.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle14_6.Top = triangle14_1.Top
            triangle14_6.Left = triangle14_1.Left
        End If

        ' Only a completed attachment raises compteurtriangle. Every early exit above returns
        ' before this point, so a rejected or overlapping drop leaves the shown count as it was.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
