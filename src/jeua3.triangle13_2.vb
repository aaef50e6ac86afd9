Option Strict Off
Option Explicit On
Partial Public Class jeua3
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Runs once per mouse release over triangle13_2; the flags and numbers it works with live
	''' outside this handler, which is why each release starts by resetting them.
	''' </summary>
	Private Sub triangle13_2_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle13_2.MouseUpEvent

        ' Button 2 is the right button. It swaps this control for triangle13_3 and exits, so the
        ' placement checks below do not run for triangle13_2.
        If eventArgs.button = 2 Then
            triangle13_2.Visible = False
            triangle13_3.Visible = True
            triangle13_3.BringToFront()
            Exit Sub
        End If

        ' Button 1 clears _mouseDown. The placement checks below run for any button but the right
        ' one.
        If eventArgs.button = 1 Then
            _mouseDown = False
        End If


        ' These flags record what matched on this release: trg1, trg2 and trg3 mark the snap of
        ' attempts one to three, and the trd and trh flags mark the second and third rows of that
        ' attempt. They must start at zero because the later blocks test them to decide whether to
        ' run and which form rows to fill.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers on triangle13_2's own three sides, each paired with the number read from a
        ' neighbor's touching side. For example, attempt one pairs the target's d number with 7, a
        ' right-hand neighbor's g number with 9 and the b number of the piece above with 4.
        chiffre1g = 7
        chiffre1d = 9
        chiffre1h = 4
        ' Attempt one builds every name triangleA_B with A from 1 to 61 and B in 1, 3, 5 and looks
        ' it up in Panel1.Controls by name, so only odd-numbered pieces can be snap targets and
        ' names with no control are passed over. The scan does not stop after a snap, so later
        ' controls are tested against the snapped position.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only pieces already fixed in place (disabled) count, and only while
                        ' triangle13_2 sits higher than socle1's top minus one triangle height; a
                        ' piece released lower than that never snaps in any attempt and ends back
                        ' at triangle13_1.
                        If ctrl.Enabled = False And (triangle13_2.Top < (socle1.Top - triangle1_1.Height)) Then
                            ' Mid from character 9 drops the eight-letter prefix "triangle", so
                            ' "triangle5_3" gives "coul5_3d"; the length of 12 only caps the take,
                            ' since every index part here is shorter.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' Called for every named fixed piece before the distance test, so
                            ' couleur is refreshed even for pieces too far away to matter.
                            couleur_triangle()
                            ' Snap window of plus or minus 10 pixels around the spot 30 pixels
                            ' right of ctrl at the same height. Example: ctrl at Left 100, Top 200
                            ' and a release at Left 137, Top 195 give offsets 7 and -5, both
                            ' inside, so the piece snaps to Left 130, Top 200.
                            If ((triangle13_2.Top - ctrl.Top <= 10) And (triangle13_2.Top - ctrl.Top >= -10)) And ((triangle13_2.Left - (ctrl.Left + 30) <= 10) And (triangle13_2.Left - (ctrl.Left + 30) >= -10)) Then
                                ' The d side of ctrl must carry code 2 or 4; any other code inside
                                ' the window rejects the drop outright instead of trying further
                                ' pieces.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage reads the number for the same side name, which
                                    ' comes back in chiffred and is kept as chiffre2d for the
                                    ' form's first row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters: the neighbor and
                                    ' overlap checks after this compare positions with equality
                                    ' rather than a window.
                                    triangle13_2.Top = ctrl.Top
                                    triangle13_2.Left = ctrl.Left + 30
                                    ' Disabled is how this code marks a fixed piece, the same test
                                    ' applied to every candidate above; the overlap scans below
                                    ' therefore have to exclude triangle13_2 by name.
                                    triangle13_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejection returns the piece to triangle13_1's position;
                                    ' the form and the counter are skipped.
                                    triangle13_2.Top = triangle13_1.Top
                                    triangle13_2.Left = triangle13_1.Left
                                    ' Leaving here also skips attempts two and three, so one wrong
                                    ' color inside the window ends the whole release.
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second-row search, run only after a snap: a fixed odd-numbered piece exactly 30 pixels
        ' to the right at the same Top. With the piece at Left 130, Top 200, the neighbor must sit
        ' at Left 160, Top 200, and its g side supplies chiffre3g.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If ((triangle13_2.Left + 30) = ctrl2.Left) And (triangle13_2.Top = ctrl2.Top) Then
                                    ' The neighbor's g side must show 3 or 4; a wrong code undoes
                                    ' the snap, re-enables the piece and leaves, even though the
                                    ' first match was accepted.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle13_2.Top = triangle13_1.Top
                                        triangle13_2.Left = triangle13_1.Left
                                        triangle13_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third-row search: a fixed odd-numbered piece exactly 53 pixels higher at the same Left,
        ' whose b side must show 1 or 4 and whose number goes to chiffre4b. From Top 200 that
        ' neighbor sits at Top 147.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If ((triangle13_2.Top - 53) = ctrl3.Top) And (triangle13_2.Left = ctrl3.Left) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle13_2.Top = triangle13_1.Top
                                        triangle13_2.Left = triangle13_1.Left
                                        triangle13_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap scan over the even-numbered names (_2, _4, _6): if any fixed one has exactly
        ' triangle13_2's Top and Left, the spot is taken, so the piece is re-enabled and sent
        ' back. It runs even when nothing snapped, and the name test stops triangle13_2, itself
        ' even-numbered and disabled after a snap, from matching itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If ((triangle13_2.Top = ctrl4.Top) And (triangle13_2.Left = ctrl4.Left)) And ctrl4.Name <> "triangle13_2" Then
                                triangle13_2.Enabled = True
                                triangle13_2.Top = triangle13_1.Top
                                triangle13_2.Left = triangle13_1.Left
                                triangle13_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' Reached only when no rejection exited above; a new calculseul instance is created and
        ' shown on every completed snap of attempt one, and its labels are filled afterwards.
        If trg1 = 1 Then
            Dim calculseul As New calculseul
            calculseul.Show()
            ' operation chooses the sign and the order of each pair: 1 writes the neighbor's
            ' number then the piece's with "+", 2 and 4 put the larger value first (with 3 and 7
            ' under 2 the row reads 7 then 3), and 3 picks the order at random with "x". Any other
            ' value fills no labels for the row.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Strict greater-than sends ties to the Else branch, which shows the same two
                ' numbers either way.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer before each draw; Rnd lies in [0, 1), so
                ' Int(2 * Rnd() + 1) is 1 or 2 with even odds and only decides which number is
                ' shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If
            ' Second row, filled only when the right-hand neighbor matched; it pairs chiffre3g
            ' with this piece's chiffre1d (9) by the same operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If
            ' Third row, filled only when the upper neighbor matched; it pairs chiffre4b with
            ' chiffre1h (4) by the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbor shows "/" in both number labels and its result box, and that
            ' result box is disabled.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' When only the first row is in use, the total box also shows "/" and is disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels read nombrechiffre followed by " x": m1 and
            ' m2 always, m3 and m4 only if the second row is used, m5 and m6 only if the third is;
            ' labels of unused rows are left as they were.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Attempt two, tried only when attempt one did not snap: the same scan of fixed
        ' odd-numbered pieces, now matched against each one's g side with a target 30 pixels to
        ' its left.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And (triangle13_2.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()
                                ' Window of plus or minus 10 pixels around ctrl.Left - 30 at
                                ' ctrl's height. Example: ctrl at Left 100, Top 200 and a release
                                ' at Left 75, Top 208 give offsets 5 and 8, so the piece snaps to
                                ' Left 70, Top 200.
                                If ((triangle13_2.Top - ctrl.Top <= 10) And (triangle13_2.Top - ctrl.Top >= -10)) And ((triangle13_2.Left - (ctrl.Left - 30) <= 10) And (triangle13_2.Left - (ctrl.Left - 30) >= -10)) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle13_2.Top = ctrl.Top
                                        triangle13_2.Left = ctrl.Left - 30
                                        triangle13_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle13_2.Top = triangle13_1.Top
                                        triangle13_2.Left = triangle13_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second row for attempt two: a fixed piece exactly 30 pixels further left (Left 40
            ' when the piece sits at 70) at the same Top, whose d side must show 2 or 4; its
            ' number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If ((triangle13_2.Left - 30) = ctrl2.Left) And (triangle13_2.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle13_2.Top = triangle13_1.Top
                                            triangle13_2.Left = triangle13_1.Left
                                            triangle13_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third row as in attempt one: the fixed piece 53 pixels above at the same Left, b
            ' side 1 or 4, number into chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If ((triangle13_2.Top - 53) = ctrl3.Top) And (triangle13_2.Left = ctrl3.Left) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle13_2.Top = triangle13_1.Top
                                            triangle13_2.Left = triangle13_1.Left
                                            triangle13_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap rejection as after attempt one, now for the spot chosen by attempt
            ' two.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If ((triangle13_2.Top = ctrl4.Top) And (triangle13_2.Left = ctrl4.Left)) And ctrl4.Name <> "triangle13_2" Then
                                    triangle13_2.Enabled = True
                                    triangle13_2.Top = triangle13_1.Top
                                    triangle13_2.Left = triangle13_1.Left
                                    triangle13_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for attempt two pairs ctrl's g number with this piece's d (9), the left
            ' neighbor's d with this piece's g (7), and the upper neighbor's b with h (4); order
            ' and sign follow operation exactly as in attempt one.
            If trg2 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbor, and the total when both extra rows are missing, are
                ' blanked with "/" and disabled according to trd2 and trh2.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Attempt three, tried only when neither side snap happened: the piece goes directly below
        ' a fixed odd-numbered piece, matched on that piece's b side with code 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And (triangle13_2.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()
                                ' The target is 53 pixels below ctrl at the same Left, again
                                ' within plus or minus 10. Example: ctrl at Left 100, Top 200 and
                                ' a release at Left 104, Top 250 give 250 - 200 - 53 = -3 and 104
                                ' - 100 = 4, so the piece snaps to Left 100, Top 253.
                                If ((triangle13_2.Top - ctrl.Top - 53 <= 10) And (triangle13_2.Top - ctrl.Top - 53 >= -10)) And ((triangle13_2.Left - ctrl.Left <= 10) And (triangle13_2.Left - ctrl.Left >= -10)) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle13_2.Top = ctrl.Top + 53
                                        triangle13_2.Left = ctrl.Left
                                        triangle13_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle13_2.Top = triangle13_1.Top
                                        triangle13_2.Left = triangle13_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second row for attempt three: the fixed piece exactly 30 pixels to the left at the
            ' same Top (Left 70 when the piece sits at 100), d side 2 or 4, number into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If ((triangle13_2.Left - 30) = ctrl2.Left) And (triangle13_2.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle13_2.Top = triangle13_1.Top
                                            triangle13_2.Left = triangle13_1.Left
                                            triangle13_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The third row of attempt three looks to the right rather than upward: the fixed
            ' piece at Left + 30 with the same Top, g side 3 or 4, number into chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If ((triangle13_2.Left + 30) = ctrl3.Left) And (triangle13_2.Top = ctrl3.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle13_2.Top = triangle13_1.Top
                                            triangle13_2.Left = triangle13_1.Left
                                            triangle13_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap rejection for the spot chosen by attempt three.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If ((triangle13_2.Top = ctrl4.Top) And (triangle13_2.Left = ctrl4.Left)) And ctrl4.Name <> "triangle13_2" Then
                                    triangle13_2.Enabled = True
                                    triangle13_2.Top = triangle13_1.Top
                                    triangle13_2.Left = triangle13_1.Left
                                    triangle13_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for attempt three pairs ctrl's b number with this piece's h (4), the left
            ' neighbor's d with g (7) and the right neighbor's g with d (9), using the same
            ' operation rules.
            If trg3 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' Unused rows and the total are blanked and disabled according to trd3 and trh3,
                ' as in the other attempts.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt snapped, because the piece was released too low or no fixed piece was within
        ' reach, so it goes back to triangle13_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle13_2.Top = triangle13_1.Top
            triangle13_2.Left = triangle13_1.Left
        End If
        ' Each completed snap adds one to compteurtriangle and shows it in compteur; rejected
        ' drops never get here because they leave early.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
