' When the mouse is released over the triangle59_4 picture control, this handler decides whether
' that piece may stay where it was dropped among the pieces already fixed on Panel1. If it may, it
' opens a calculseul window holding the calculations the contacts produce. Controls with Enabled =
' False count as fixed pieces. Three anchoring attempts run in order: to the right of a fixed
' odd-suffixed triangle, to its left, then below it, and each later attempt runs only if the
' earlier ones found no anchor. The handler sets couleur1 or chiffre just before calling
' couleur_triangle or chiffrage, then reads couleur, chiffreg, chiffred or chiffreb right after.
' Every rejection moves the piece back to the position of triangle59_1.
Imports AxTransPicture
Partial Public Class seul
    Inherits Form

    Private Sub triangle59_4_MouseUpEvent(ByVal sender As Object, ByVal e As __TransPictureCtl_MouseUpEvent) Handles triangle59_4.MouseUpEvent
        ' A release with button 2 (the right button in the VB6 convention) swaps this piece for
        ' triangle59_5 and skips all placement checks. BringToFront raises the newly shown control
        ' above the other pictures in the z-order.
        If e.button = 2 Then
            triangle59_4.Visible = False
            triangle59_5.Visible = True
            triangle59_5.BringToFront()
            Exit Sub
        End If
        ' Only a button 1 release clears _mouseDown. A release with any button other than 2 still
        ' runs all the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Each attempt has its own flags: trg1..3 mark an anchor, trd1..3 a second contact and
        ' trh1..3 a third. These flags are not declared in this handler, so they keep their values
        ' between drops and must be reset to zero here.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own three numbers. In the calculation rows, chiffre1g is paired
        ' with a coul…d value, chiffre1d with a coul…g value and chiffre1h with a coul…b value.
        chiffre1g = 3
        chiffre1d = 1
        chiffre1h = 9
        ' First attempt: place the piece 30 px to the right of a fixed triangle. The loops build
        ' the 183 odd-suffixed names triangle1_1 to triangle61_5. Each name is matched by scanning
        ' every control in Panel1, so the piece itself (suffix 4) can never be its own anchor.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A drop is considered only if the piece's Top is above socle1's Top by
                        ' more than one triangle height. For example, with socle1.Top = 500 and
                        ' triangle1_1.Height = 53, only a Top less than 447 qualifies. A drop
                        ' lower than that matches no anchor here and ends in the reset near the
                        ' end.
                        If ctrl.Enabled = False And triangle59_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the suffix, so triangle12_3 gives coul12_3d. couleur_triangle runs
                            ' for every fixed odd-suffixed triangle, but couleur is only read when
                            ' the distance test below passes.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is ±10 px on Top around the fixed triangle's Top,
                            ' and ±10 px on Left around that triangle's Left plus 30. For example,
                            ' a triangle at Left 200, Top 100 accepts a drop at Left 236, Top 92,
                            ' since 236 - 230 = 6 and 92 - 100 = -8.
                            If (triangle59_4.Top - ctrl.Top <= 10 And triangle59_4.Top - ctrl.Top >= -10) And (triangle59_4.Left - (ctrl.Left + 30) <= 10 And triangle59_4.Left - (ctrl.Left + 30) >= -10) Then
                                ' Inside the window, only couleur 3 or 4 allows contact on this
                                ' side. Any other value rejects the whole drop at once. The piece
                                ' returns to triangle59_1 while still enabled, with no counter
                                ' change and no calculation window.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage gets the same coul key in chiffre, and its
                                    ' chiffred result is kept in chiffre2d for row 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters, because the contact
                                    ' and overlap passes below compare positions with = and no
                                    ' tolerance. Disabling the piece makes it count as fixed. The
                                    ' scan does not stop at this match, so later fixed triangles
                                    ' are tested against the new position.
                                    triangle59_4.Top = ctrl.Top
                                    triangle59_4.Left = ctrl.Left + 30
                                    triangle59_4.Enabled = False
                                    ' trg1 = 1 both enables the contact passes that follow and
                                    ' blocks the second and third attempts.
                                    trg1 = 1
                                Else
                                    triangle59_4.Top = triangle59_1.Top
                                    triangle59_4.Left = triangle59_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second contact for the first attempt: a fixed triangle exactly 30 px to the right of the
        ' snapped piece on the same row. Its coul…g value must be 1, 2, 3 or 4. Any other value
        ' undoes the placement.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is enough here, because the piece already sits at
                                ' coordinates taken from its anchor.
                                If triangle59_4.Left + 30 = ctrl2.Left And (triangle59_4.Top = ctrl2.Top) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg becomes chiffre3g, which row 2 later pairs with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle59_4.Top = triangle59_1.Top
                                        triangle59_4.Left = triangle59_1.Left
                                        ' Setting Enabled back to True undoes the placement, since
                                        ' a disabled piece would count as fixed on later drops.
                                        triangle59_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third contact: a fixed triangle exactly 53 px above the piece at the same Left. Its
        ' coul…b value must be 2 or 4. For example, a piece snapped at Top 153 needs that triangle
        ' at Top 100.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle59_4.Top - 53 = ctrl3.Top And triangle59_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds row 3, where it is paired with
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle59_4.Top = triangle59_1.Top
                                        triangle59_4.Left = triangle59_1.Left
                                        triangle59_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap pass over the even-suffixed names (_2, _4, _6). If any fixed one already sits at
        ' exactly the piece's position, the drop is undone. The name test excludes the piece
        ' itself: after snapping it is disabled and would always match its own position. In this
        ' first path the pass runs even when no anchor was found.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle59_4.Top = ctrl4.Top And triangle59_4.Left = ctrl4.Left And ctrl4.Name <> "triangle59_4" Then
                                ' The piece is re-enabled, moved back, and the handler ends before
                                ' any window opens or compteurtriangle changes.
                                triangle59_4.Enabled = True
                                triangle59_4.Top = triangle59_1.Top
                                triangle59_4.Left = triangle59_1.Left
                                triangle59_4.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A successful first attempt creates and shows a new calculseul window. Row 1 comes from
        ' the anchor, row 2 from the contact on the right and row 3 from the contact above. Timer2
        ' starts and valide shows 1 before any row is filled.
        If trg1 = 1 Then
            Dim fenetreCalcul As calculseul = New calculseul
            fenetreCalcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the sign. For + the anchor's number is written first and the
            ' piece's number second.
            If operation = 1 Then
                fenetreCalcul.chiffre1.Text = chiffre2d
                fenetreCalcul.chiffre2.Text = chiffre1g
                fenetreCalcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction writes the larger number first. For example, chiffre2d = 2 and
                ' chiffre1g = 3 give 3 - 2. Equal values take the Else branch, which shows the
                ' same pair either way.
                If chiffre2d > chiffre1g Then
                    fenetreCalcul.chiffre1.Text = chiffre2d
                    fenetreCalcul.chiffre2.Text = chiffre1g
                Else
                    fenetreCalcul.chiffre1.Text = chiffre1g
                    fenetreCalcul.chiffre2.Text = chiffre2d
                End If
                fenetreCalcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(Rnd() * 2 + 1) is 1
                ' or 2 with equal chance. That result picks the order of the two factors.
                ' Randomize with no argument reseeds from the system timer on each call.
                Randomize()
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    fenetreCalcul.chiffre1.Text = chiffre2d
                    fenetreCalcul.chiffre2.Text = chiffre1g
                Else
                    fenetreCalcul.chiffre1.Text = chiffre1g
                    fenetreCalcul.chiffre2.Text = chiffre2d
                End If
                fenetreCalcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the pair like subtraction, so the larger number is the dividend.
                If chiffre2d > chiffre1g Then
                    fenetreCalcul.chiffre1.Text = chiffre2d
                    fenetreCalcul.chiffre2.Text = chiffre1g
                Else
                    fenetreCalcul.chiffre1.Text = chiffre1g
                    fenetreCalcul.chiffre2.Text = chiffre2d
                End If
                fenetreCalcul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the contact on the right was found. It pairs chiffre3g
            ' with chiffre1d, using the same ordering rules per operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenetreCalcul.chiffre3.Text = chiffre3g
                    fenetreCalcul.chiffre4.Text = chiffre1d
                    fenetreCalcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fenetreCalcul.chiffre3.Text = chiffre3g
                        fenetreCalcul.chiffre4.Text = chiffre1d
                    Else
                        fenetreCalcul.chiffre3.Text = chiffre1d
                        fenetreCalcul.chiffre4.Text = chiffre3g
                    End If
                    fenetreCalcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        fenetreCalcul.chiffre3.Text = chiffre3g
                        fenetreCalcul.chiffre4.Text = chiffre1d
                    Else
                        fenetreCalcul.chiffre3.Text = chiffre1d
                        fenetreCalcul.chiffre4.Text = chiffre3g
                    End If
                    fenetreCalcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenetreCalcul.chiffre3.Text = chiffre3g
                        fenetreCalcul.chiffre4.Text = chiffre1d
                    Else
                        fenetreCalcul.chiffre3.Text = chiffre1d
                        fenetreCalcul.chiffre4.Text = chiffre3g
                    End If
                    fenetreCalcul.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the number from the triangle above (chiffre4b) with the piece's
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    fenetreCalcul.chiffre5.Text = chiffre4b
                    fenetreCalcul.chiffre6.Text = chiffre1h
                    fenetreCalcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        fenetreCalcul.chiffre5.Text = chiffre4b
                        fenetreCalcul.chiffre6.Text = chiffre1h
                    Else
                        fenetreCalcul.chiffre5.Text = chiffre1h
                        fenetreCalcul.chiffre6.Text = chiffre4b
                    End If
                    fenetreCalcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        fenetreCalcul.chiffre5.Text = chiffre4b
                        fenetreCalcul.chiffre6.Text = chiffre1h
                    Else
                        fenetreCalcul.chiffre5.Text = chiffre1h
                        fenetreCalcul.chiffre6.Text = chiffre4b
                    End If
                    fenetreCalcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        fenetreCalcul.chiffre5.Text = chiffre4b
                        fenetreCalcul.chiffre6.Text = chiffre1h
                    Else
                        fenetreCalcul.chiffre5.Text = chiffre1h
                        fenetreCalcul.chiffre6.Text = chiffre4b
                    End If
                    fenetreCalcul.signe3.Text = ":"
                End If
            End If
            ' A row with no contact shows / in both operands and its result box is disabled, so
            ' only the rows that exist need an answer.
            If trd1 = 0 Then
                fenetreCalcul.chiffre3.Text = "/"
                fenetreCalcul.chiffre4.Text = "/"
                fenetreCalcul.resultat2.Text = "/"
                fenetreCalcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                fenetreCalcul.chiffre5.Text = "/"
                fenetreCalcul.chiffre6.Text = "/"
                fenetreCalcul.resultat3.Text = "/"
                fenetreCalcul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are empty, that is when the
            ' window holds a single calculation.
            If trd1 = 0 And trh1 = 0 Then
                fenetreCalcul.total.Text = "/"
                fenetreCalcul.total.Enabled = False
            End If
            ' multiplication
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each operand of an active row gets a label of
                ' nombrechiffre followed by " x". Rows 2 and 3 get their labels only if their
                ' contact exists.
                fenetreCalcul.m1.Text = nombrechiffre & " x"
                fenetreCalcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fenetreCalcul.m3.Text = nombrechiffre & " x"
                    fenetreCalcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fenetreCalcul.m5.Text = nombrechiffre & " x"
                    fenetreCalcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, reached only when the first found no anchor: the piece goes 30 px to the
        ' left of a fixed triangle. That triangle's coul…g value must be 1, 2, 3 or 4, and the
        ' rejection rules match the first attempt.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle59_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Here the target Left is the fixed triangle's Left minus 30. For
                                ' example, a triangle at Left 200 accepts a drop with Left from
                                ' 160 to 180.
                                If (triangle59_4.Top - ctrl.Top <= 10 And triangle59_4.Top - ctrl.Top >= -10) And (triangle59_4.Left - (ctrl.Left - 30) <= 10 And triangle59_4.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle59_4.Top = ctrl.Top
                                        triangle59_4.Left = ctrl.Left - 30
                                        triangle59_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this attempt, and this
                                        ' handler never reads or resets it.
                                        gauche = 1
                                    Else
                                        triangle59_4.Top = triangle59_1.Top
                                        triangle59_4.Left = triangle59_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this attempt, the row 2 contact is a fixed triangle exactly 30 px to the left of
            ' the piece. Its coul…d value must be 3 or 4, and the result goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle59_4.Left - 30 = ctrl2.Left And (triangle59_4.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle59_4.Top = triangle59_1.Top
                                            triangle59_4.Left = triangle59_1.Left
                                            triangle59_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The contact above works as in the first attempt: 53 px higher at the same Left,
            ' coul…b value 2 or 4, result in chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle59_4.Top - 53 = ctrl3.Top And triangle59_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle59_4.Top = triangle59_1.Top
                                            triangle59_4.Left = triangle59_1.Left
                                            triangle59_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same exact-position overlap pass, here reached only on the second attempt's path.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle59_4.Top = ctrl4.Top And triangle59_4.Left = ctrl4.Left And ctrl4.Name <> "triangle59_4" Then
                                    triangle59_4.Enabled = True
                                    triangle59_4.Top = triangle59_1.Top
                                    triangle59_4.Left = triangle59_1.Left
                                    triangle59_4.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second attempt's window: row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim fenetreCalcul As calculseul = New calculseul
                fenetreCalcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    ' For + the anchor's chiffre2g comes first and the piece's chiffre1d second.
                    fenetreCalcul.chiffre1.Text = chiffre2g
                    fenetreCalcul.chiffre2.Text = chiffre1d
                    fenetreCalcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For - the larger of chiffre2g and chiffre1d comes first. On a tie, chiffre1d
                    ' is written first.
                    If chiffre2g > chiffre1d Then
                        fenetreCalcul.chiffre1.Text = chiffre2g
                        fenetreCalcul.chiffre2.Text = chiffre1d
                    Else
                        fenetreCalcul.chiffre1.Text = chiffre1d
                        fenetreCalcul.chiffre2.Text = chiffre2g
                    End If
                    fenetreCalcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The random order works as in the first attempt: mul is 1 or 2.
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        fenetreCalcul.chiffre1.Text = chiffre2g
                        fenetreCalcul.chiffre2.Text = chiffre1d
                    Else
                        fenetreCalcul.chiffre1.Text = chiffre1d
                        fenetreCalcul.chiffre2.Text = chiffre2g
                    End If

                    fenetreCalcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fenetreCalcul.chiffre1.Text = chiffre2g
                        fenetreCalcul.chiffre2.Text = chiffre1d
                    Else
                        fenetreCalcul.chiffre1.Text = chiffre1d
                        fenetreCalcul.chiffre2.Text = chiffre2g
                    End If
                    fenetreCalcul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        ' For + in row 2, the left contact's chiffre3d comes first and the piece's
                        ' chiffre1g second.
                        fenetreCalcul.chiffre3.Text = chiffre3d
                        fenetreCalcul.chiffre4.Text = chiffre1g
                        fenetreCalcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetreCalcul.chiffre3.Text = chiffre3d
                            fenetreCalcul.chiffre4.Text = chiffre1g
                        Else
                            fenetreCalcul.chiffre3.Text = chiffre1g
                            fenetreCalcul.chiffre4.Text = chiffre3d
                        End If
                        fenetreCalcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            fenetreCalcul.chiffre3.Text = chiffre3d
                            fenetreCalcul.chiffre4.Text = chiffre1g
                        Else
                            fenetreCalcul.chiffre3.Text = chiffre1g
                            fenetreCalcul.chiffre4.Text = chiffre3d
                        End If

                        fenetreCalcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetreCalcul.chiffre3.Text = chiffre3d
                            fenetreCalcul.chiffre4.Text = chiffre1g
                        Else
                            fenetreCalcul.chiffre3.Text = chiffre1g
                            fenetreCalcul.chiffre4.Text = chiffre3d
                        End If
                        fenetreCalcul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        fenetreCalcul.chiffre5.Text = chiffre4b
                        fenetreCalcul.chiffre6.Text = chiffre1h
                        fenetreCalcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            fenetreCalcul.chiffre5.Text = chiffre4b
                            fenetreCalcul.chiffre6.Text = chiffre1h
                        Else
                            fenetreCalcul.chiffre5.Text = chiffre1h
                            fenetreCalcul.chiffre6.Text = chiffre4b
                        End If
                        fenetreCalcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            fenetreCalcul.chiffre5.Text = chiffre4b
                            fenetreCalcul.chiffre6.Text = chiffre1h
                        Else
                            fenetreCalcul.chiffre5.Text = chiffre1h
                            fenetreCalcul.chiffre6.Text = chiffre4b
                        End If

                        fenetreCalcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            fenetreCalcul.chiffre5.Text = chiffre4b
                            fenetreCalcul.chiffre6.Text = chiffre1h
                        Else
                            fenetreCalcul.chiffre5.Text = chiffre1h
                            fenetreCalcul.chiffre6.Text = chiffre4b
                        End If
                        fenetreCalcul.signe3.Text = ":"
                    End If
                End If
                ' Empty rows and the total are blanked as in the first attempt, but driven by trd2
                ' and trh2.
                If trd2 = 0 Then
                    fenetreCalcul.chiffre3.Text = "/"
                    fenetreCalcul.chiffre4.Text = "/"
                    fenetreCalcul.resultat2.Text = "/"
                    fenetreCalcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fenetreCalcul.chiffre5.Text = "/"
                    fenetreCalcul.chiffre6.Text = "/"
                    fenetreCalcul.resultat3.Text = "/"
                    fenetreCalcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fenetreCalcul.total.Text = "/"
                    fenetreCalcul.total.Enabled = False
                End If
                ' multiplication
                If chiffremultiple = 1 Then
                    ' The multiplication labels follow trd2 and trh2 here, not the first attempt's
                    ' flags.
                    fenetreCalcul.m1.Text = nombrechiffre & " x"
                    fenetreCalcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fenetreCalcul.m3.Text = nombrechiffre & " x"
                        fenetreCalcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fenetreCalcul.m5.Text = nombrechiffre & " x"
                        fenetreCalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, reached only when neither side anchor matched: the piece must sit 53 px
        ' below a fixed triangle, within 10 px each way. That triangle's coul…b value must be 2 or
        ' 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle59_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Subtracting 53 makes the target Top the fixed triangle's Top
                                ' plus 53. For example, a triangle at Top 100, Left 200 accepts
                                ' Top 143 to 163 with Left 190 to 210.
                                If (triangle59_4.Top - ctrl.Top - 53 <= 10 And triangle59_4.Top - ctrl.Top - 53 >= -10) And (triangle59_4.Left - ctrl.Left <= 10 And triangle59_4.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece snaps directly below its anchor, keeping the
                                        ' same Left.
                                        triangle59_4.Top = ctrl.Top + 53
                                        triangle59_4.Left = ctrl.Left
                                        triangle59_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A wrong coul…b value returns the still-enabled piece and
                                        ' ends the handler.
                                        triangle59_4.Top = triangle59_1.Top
                                        triangle59_4.Left = triangle59_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Here the row 2 contact is on the left (Left - 30) and gives chiffre3d from its
            ' coul…d value, which must be 3 or 4. No contact above is checked in this attempt,
            ' since the anchor itself is above.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle59_4.Left - 30 = ctrl2.Left And (triangle59_4.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle59_4.Top = triangle59_1.Top
                                            triangle59_4.Left = triangle59_1.Left
                                            triangle59_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The row 3 contact in this attempt is exactly 30 px to the right. Its coul…g value
            ' must be 1, 2, 3 or 4, and the result goes to chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle59_4.Left + 30 = ctrl3.Left And (triangle59_4.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle59_4.Top = triangle59_1.Top
                                            triangle59_4.Left = triangle59_1.Left
                                            triangle59_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap pass, run only on the third attempt's path.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle59_4.Top = ctrl4.Top And triangle59_4.Left = ctrl4.Left And ctrl4.Name <> "triangle59_4" Then
                                    triangle59_4.Enabled = True
                                    triangle59_4.Top = triangle59_1.Top
                                    triangle59_4.Left = triangle59_1.Left
                                    triangle59_4.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Third attempt's window: row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim fenetreCalcul As calculseul = New calculseul
                fenetreCalcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    ' For + the anchor's chiffre2b comes first and the piece's chiffre1h second.
                    fenetreCalcul.chiffre1.Text = chiffre2b
                    fenetreCalcul.chiffre2.Text = chiffre1h
                    fenetreCalcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        fenetreCalcul.chiffre1.Text = chiffre2b
                        fenetreCalcul.chiffre2.Text = chiffre1h
                    Else
                        fenetreCalcul.chiffre1.Text = chiffre1h
                        fenetreCalcul.chiffre2.Text = chiffre2b
                    End If
                    fenetreCalcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        fenetreCalcul.chiffre1.Text = chiffre2b
                        fenetreCalcul.chiffre2.Text = chiffre1h
                    Else
                        fenetreCalcul.chiffre1.Text = chiffre1h
                        fenetreCalcul.chiffre2.Text = chiffre2b
                    End If

                    fenetreCalcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        fenetreCalcul.chiffre1.Text = chiffre2b
                        fenetreCalcul.chiffre2.Text = chiffre1h
                    Else
                        fenetreCalcul.chiffre1.Text = chiffre1h
                        fenetreCalcul.chiffre2.Text = chiffre2b
                    End If
                    fenetreCalcul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        fenetreCalcul.chiffre3.Text = chiffre3d
                        fenetreCalcul.chiffre4.Text = chiffre1g
                        fenetreCalcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetreCalcul.chiffre3.Text = chiffre3d
                            fenetreCalcul.chiffre4.Text = chiffre1g
                        Else
                            fenetreCalcul.chiffre3.Text = chiffre1g
                            fenetreCalcul.chiffre4.Text = chiffre3d
                        End If
                        fenetreCalcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            fenetreCalcul.chiffre3.Text = chiffre3d
                            fenetreCalcul.chiffre4.Text = chiffre1g
                        Else
                            fenetreCalcul.chiffre3.Text = chiffre1g
                            fenetreCalcul.chiffre4.Text = chiffre3d
                        End If

                        fenetreCalcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetreCalcul.chiffre3.Text = chiffre3d
                            fenetreCalcul.chiffre4.Text = chiffre1g
                        Else
                            fenetreCalcul.chiffre3.Text = chiffre1g
                            fenetreCalcul.chiffre4.Text = chiffre3d
                        End If
                        fenetreCalcul.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        ' For + in row 3, the right contact's chiffre4g comes first and the
                        ' piece's chiffre1d second.
                        fenetreCalcul.chiffre5.Text = chiffre4g
                        fenetreCalcul.chiffre6.Text = chiffre1d
                        fenetreCalcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            fenetreCalcul.chiffre5.Text = chiffre4g
                            fenetreCalcul.chiffre6.Text = chiffre1d
                        Else
                            fenetreCalcul.chiffre5.Text = chiffre1d
                            fenetreCalcul.chiffre6.Text = chiffre4g
                        End If
                        fenetreCalcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            fenetreCalcul.chiffre5.Text = chiffre4g
                            fenetreCalcul.chiffre6.Text = chiffre1d
                        Else
                            fenetreCalcul.chiffre5.Text = chiffre1d
                            fenetreCalcul.chiffre6.Text = chiffre4g
                        End If

                        fenetreCalcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            fenetreCalcul.chiffre5.Text = chiffre4g
                            fenetreCalcul.chiffre6.Text = chiffre1d
                        Else
                            fenetreCalcul.chiffre5.Text = chiffre1d
                            fenetreCalcul.chiffre6.Text = chiffre4g
                        End If
                        fenetreCalcul.signe3.Text = ":"
                    End If
                End If
                ' Empty rows and the total are blanked by trd3 and trh3, as in the other attempts.
                If trd3 = 0 Then
                    fenetreCalcul.chiffre3.Text = "/"
                    fenetreCalcul.chiffre4.Text = "/"
                    fenetreCalcul.resultat2.Text = "/"
                    fenetreCalcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fenetreCalcul.chiffre5.Text = "/"
                    fenetreCalcul.chiffre6.Text = "/"
                    fenetreCalcul.resultat3.Text = "/"
                    fenetreCalcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fenetreCalcul.total.Text = "/"
                    fenetreCalcul.total.Enabled = False
                End If
                ' multiplication
                If chiffremultiple = 1 Then
                    ' The multiplication labels follow trd3 and trh3.
                    fenetreCalcul.m1.Text = nombrechiffre & " x"
                    fenetreCalcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fenetreCalcul.m3.Text = nombrechiffre & " x"
                        fenetreCalcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fenetreCalcul.m5.Text = nombrechiffre & " x"
                        fenetreCalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No anchor in any attempt sends the piece back to triangle59_1. It was never disabled on
        ' this path, so it can still be moved.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle59_4.Top = triangle59_1.Top
            triangle59_4.Left = triangle59_1.Left
        End If
        ' Each accepted placement adds one to compteurtriangle and shows it in compteur. Rejected
        ' drops exit earlier and never reach this line, and a drop with no anchor reaches it with
        ' all three flags at 0.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
