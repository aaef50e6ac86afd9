' Handles the release of one draggable triangle piece: it tries to snap the piece next to a piece
' already placed on Panel1, checks the edges that then touch, and opens a calculseul form with one
' arithmetic row per matching edge. Three placements are tried in order, each only when the
' earlier ones did not snap: to the right of a placed piece, to its left, and below it. Edge
' values are read by setting couleur1 or chiffre to a key, calling couleur_triangle or chiffrage,
' and then reading couleur or chiffreg, chiffred or chiffreb. A rejected edge, a clash with a
' placed even-suffix piece, or no match at all sends the piece back to triangle53_1's position. A
' successful placement adds one to compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The Top and Left of triangle53_2 at the moment of release are the drop point that every test
    ''' below compares against. Results are not returned: they go into shared fields, into the
    ''' compteur label and into a newly opened calculseul form.
    ''' </summary>
    Private Sub triangle53_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle53_2.MouseUpEvent
        ' Right button swaps this piece for triangle53_3 and brings that one to the front. The
        ' release is not processed for triangle53_2 below.
        If e.button = 2 Then
            triangle53_2.Visible = False
            triangle53_3.Visible = True
            triangle53_3.BringToFront()
            ' Leaving here skips the flag reset below, so trg1 to trh3 keep their values from the
            ' previous release, and _mouseDown is not cleared on a right release.
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A release with any other button value except 2
        ' still runs the whole placement check below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared before any scan. trg1, trg2 and trg3 mark which placement
        ' snapped, and the matching trd and trh flags mark a second and third touching neighbour
        ' for that placement. The later If tests depend on unset flags reading 0.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the values this piece carries on its three edges and the second operand of
        ' each exercise row. chiffre1g pairs with a neighbour's d value, chiffre1d with a g value,
        ' and chiffre1h with a b value. For example, a neighbour whose d value is 7 gives a first
        ' row of 7 and 4.
        chiffre1g = 4
        chiffre1d = 1
        chiffre1h = 1
        ' Placement 1 scans the names triangle1_1 to triangle61_5 with odd suffixes only, which is
        ' 183 names. Each name is matched by a full pass over Panel1.Controls, and a matching
        ' control with Enabled False is treated as a piece already placed.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Snapping is allowed only while the drop point's Top is above socle1.Top
                        ' minus one triangle1_1 height. A lower drop skips every candidate here
                        ' and in the two later placements, so the method ends by sending the piece
                        ' home.
                        If ctrl.Enabled = False And triangle53_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives the key coul12_3d, which refers to that placed
                            ' piece's d edge. couleur_triangle runs with that key in couleur1, and
                            ' the value it leaves in couleur is what the test below checks.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is the spot 30 pixels right of the placed piece at
                            ' the same Top, with up to 10 pixels of slack each way, inclusive.
                            ' Example: a placed piece at Left 200, Top 100 and a drop at Left 237,
                            ' Top 95 give offsets 7 and -5, both inside the window, so the piece
                            ' snaps to Left 230, Top 100.
                            If triangle53_2.Top - ctrl.Top <= 10 And triangle53_2.Top - ctrl.Top >= -10 _
                                And triangle53_2.Left - (ctrl.Left + 30) <= 10 And triangle53_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 1 or 4 accepts this edge. Any other value for a
                                ' candidate inside the window rejects the whole drop at once; the
                                ' scan does not go on to try other candidates.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage runs with the same key in chiffre, and its
                                    ' chiffred result becomes the neighbour's operand for the
                                    ' first exercise row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps to the exact spot and is disabled. Enabled
                                    ' False is how every scan in this method recognises a placed
                                    ' piece. The scan keeps going after a snap, so later
                                    ' candidates are compared with the snapped position.
                                    triangle53_2.Top = ctrl.Top
                                    triangle53_2.Left = ctrl.Left + 30
                                    triangle53_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' This rejection does not touch Enabled. The piece goes back
                                    ' to triangle53_1's position, no flag is set and no form
                                    ' opens.
                                    triangle53_2.Top = triangle53_1.Top
                                    triangle53_2.Left = triangle53_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The second neighbour for placement 1 must sit exactly 30 pixels right of the now-fixed
        ' piece, at the same Top, with no slack. Its g edge is read.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    ' The pass ignores pieces that are not placed. A placed piece at the tested
                    ' spot must either match or undo the snap.
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle53_2.Left + 30 = ctrl2.Left And triangle53_2.Top = ctrl2.Top Then
                                    ' couleur 3 or 4 accepts this edge. Any other value re-enables
                                    ' the piece and sends it home, which undoes the snap, and the
                                    ' method returns before any form is opened.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The value is kept as chiffre3g, the operand of the
                                        ' second exercise row, paired with this piece's chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle53_2.Top = triangle53_1.Top
                                        triangle53_2.Left = triangle53_1.Left
                                        triangle53_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The third neighbour for placement 1 is a placed piece exactly 53 pixels above at the
        ' same Left, read through its b edge. couleur values 1 to 4 all accept; any other value
        ' undoes the snap.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle53_2.Top - 53 = ctrl3.Top And triangle53_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is also written by placement 2, which only
                                        ' runs when this placement did not snap, so the two uses
                                        ' never overlap within one release.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle53_2.Top = triangle53_1.Top
                                        triangle53_2.Left = triangle53_1.Left
                                        triangle53_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This clash check covers triangle1_2 to triangle61_6 with even suffixes. A placed one at
        ' exactly this piece's Top and Left undoes the drop. The check runs whether or not
        ' placement 1 snapped. The name test skips this piece itself, which is disabled after a
        ' snap and would otherwise always match its own position.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle53_2.Top = ctrl4.Top And triangle53_2.Left = ctrl4.Left And ctrl4.Name <> "triangle53_2" Then
                                triangle53_2.Enabled = True
                                triangle53_2.Top = triangle53_1.Top
                                triangle53_2.Left = triangle53_1.Left
                                triangle53_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' One calculseul form is opened for each successful placement. Each time, Timer2 is
        ' started and valide is set to "1".
        If trg1 = 1 Then
            Dim calc As calculseul = New calculseul
            calc.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' Row 1 pairs the neighbour's d value with chiffre1g. An operation of 1, 2, 3 or 4
            ' chooses +, -, x or : as the sign. Any other value leaves row 1's operands and sign
            ' as the new form already has them.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For subtraction, the operand that compares greater is shown first. With
                    ' chiffre2d 3 and chiffre1g 4, the row reads 4 - 3. A tie takes the Else
                    ' branch, which shows the same two values.
                    If chiffre2d > chiffre1g Then
                        calc.chiffre1.Text = chiffre2d
                        calc.chiffre2.Text = chiffre1g
                    Else
                        calc.chiffre1.Text = chiffre1g
                        calc.chiffre2.Text = chiffre2d
                    End If
                    calc.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds Rnd from the system timer. Rnd lies in [0, 1), so
                        ' Int(2 * Rnd + 1) is 1 or 2, and it picks which operand is shown first.
                        ' For example, Rnd 0.73 gives Int(2.46), which is 2, so chiffre1g is shown
                        ' first.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre1.Text = chiffre2d
                            calc.chiffre2.Text = chiffre1g
                        Else
                            calc.chiffre1.Text = chiffre1g
                            calc.chiffre2.Text = chiffre2d
                        End If
                        calc.signe1.Text = "x"
                    Else
                        ' Division uses the same ordering as subtraction, so the greater value is
                        ' shown as the dividend. For example, 2 and 8 read 8 : 2.
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                calc.chiffre1.Text = chiffre2d
                                calc.chiffre2.Text = chiffre1g
                            Else
                                calc.chiffre1.Text = chiffre1g
                                calc.chiffre2.Text = chiffre2d
                            End If
                            calc.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row 2 is filled only when a right-hand neighbour was accepted. It pairs chiffre3g
            ' with this piece's chiffre1d, using the same sign and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calc.chiffre3.Text = chiffre3g
                            calc.chiffre4.Text = chiffre1d
                        Else
                            calc.chiffre3.Text = chiffre1d
                            calc.chiffre4.Text = chiffre3g
                        End If
                        calc.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            ' Each row reseeds and draws again, so the operand order for
                            ' multiplication is chosen independently for every row.
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calc.chiffre3.Text = chiffre3g
                                calc.chiffre4.Text = chiffre1d
                            Else
                                calc.chiffre3.Text = chiffre1d
                                calc.chiffre4.Text = chiffre3g
                            End If
                            calc.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calc.chiffre3.Text = chiffre3g
                                    calc.chiffre4.Text = chiffre1d
                                Else
                                    calc.chiffre3.Text = chiffre1d
                                    calc.chiffre4.Text = chiffre3g
                                End If
                                calc.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' Row 3 is filled only when a neighbour above was accepted. It pairs chiffre4b with
            ' this piece's chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4b
                    calc.chiffre6.Text = chiffre1h
                    calc.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calc.chiffre5.Text = chiffre4b
                                calc.chiffre6.Text = chiffre1h
                            Else
                                calc.chiffre5.Text = chiffre1h
                                calc.chiffre6.Text = chiffre4b
                            End If
                            calc.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    calc.chiffre5.Text = chiffre4b
                                    calc.chiffre6.Text = chiffre1h
                                Else
                                    calc.chiffre5.Text = chiffre1h
                                    calc.chiffre6.Text = chiffre4b
                                End If
                                calc.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' A missing neighbour blanks its row with "/" and disables its result box, so only the
            ' rows that exist can be answered.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            ' When both extra neighbours are missing, the total box is also blanked and disabled,
            ' leaving row 1 as the only exercise.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each filled row show nombrechiffre
            ' followed by " x"; for example, 3 gives "3 x". The m labels of rows blanked above are
            ' not changed.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Placement 2 is tried only when placement 1 did not snap. The drop point is matched
        ' against the spot 30 pixels left of a placed piece, and that piece's g edge is read.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle53_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a placed piece at Left 200, Top 100 and a drop at Left
                                ' 165, Top 108 give offsets -5 and 8 from the spot at Left 170, so
                                ' the piece snaps to Left 170, Top 100.
                                If triangle53_2.Top - ctrl.Top <= 10 And triangle53_2.Top - ctrl.Top >= -10 _
                                     And triangle53_2.Left - (ctrl.Left - 30) <= 10 And triangle53_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' couleur 3 or 4 accepts this edge. Any other value for a
                                    ' candidate in the window sends the piece home without
                                    ' touching Enabled.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle53_2.Top = ctrl.Top
                                        triangle53_2.Left = ctrl.Left - 30
                                        triangle53_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path, and this method never
                                        ' sets it back to 0.
                                        gauche = 1
                                    Else
                                        triangle53_2.Top = triangle53_1.Top
                                        triangle53_2.Left = triangle53_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second neighbour for placement 2 must sit exactly 30 pixels to the left at the
            ' same Top. It is read through its d edge with couleur 1 or 4, and its value goes into
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle53_2.Left - 30 = ctrl2.Left And triangle53_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle53_2.Top = triangle53_1.Top
                                            triangle53_2.Left = triangle53_1.Left
                                            triangle53_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third neighbour uses the same test as placement 1: a placed piece exactly 53
            ' pixels above, read through its b edge, accepting couleur 1 to 4.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle53_2.Top - 53 = ctrl3.Top And triangle53_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle53_2.Top = triangle53_1.Top
                                            triangle53_2.Left = triangle53_1.Left
                                            triangle53_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This clash check runs even when placement 2 did not snap. In that case it compares
            ' the unmoved drop point, and an exact overlap with a placed even-suffix piece still
            ' sends the piece home.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_2.Top = ctrl4.Top And triangle53_2.Left = ctrl4.Left And ctrl4.Name <> "triangle53_2" Then
                                    triangle53_2.Enabled = True
                                    triangle53_2.Top = triangle53_1.Top
                                    triangle53_2.Left = triangle53_1.Left
                                    triangle53_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form for placement 2 pairs chiffre2g with chiffre1d in row 1, chiffre3d with
            ' chiffre1g in row 2, and chiffre4b with chiffre1h in row 3. Each row uses the same
            ' operation rules as the first form.
            If trg2 = 1 Then
                Dim calc2 As calculseul = New calculseul
                calc2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calc2.chiffre1.Text = chiffre2g
                            calc2.chiffre2.Text = chiffre1d
                        Else
                            calc2.chiffre1.Text = chiffre1d
                            calc2.chiffre2.Text = chiffre2g
                        End If
                        calc2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calc2.chiffre1.Text = chiffre2g
                                calc2.chiffre2.Text = chiffre1d
                            Else
                                calc2.chiffre1.Text = chiffre1d
                                calc2.chiffre2.Text = chiffre2g
                            End If
                            calc2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calc2.chiffre1.Text = chiffre2g
                                    calc2.chiffre2.Text = chiffre1d
                                Else
                                    calc2.chiffre1.Text = chiffre1d
                                    calc2.chiffre2.Text = chiffre2g
                                End If
                                calc2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 exists only if the left-hand neighbour was accepted. It pairs that
                ' neighbour's d value with this piece's chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calc2.chiffre3.Text = chiffre3d
                                calc2.chiffre4.Text = chiffre1g
                            Else
                                calc2.chiffre3.Text = chiffre1g
                                calc2.chiffre4.Text = chiffre3d
                            End If
                            calc2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calc2.chiffre3.Text = chiffre3d
                                    calc2.chiffre4.Text = chiffre1g
                                Else
                                    calc2.chiffre3.Text = chiffre1g
                                    calc2.chiffre4.Text = chiffre3d
                                End If
                                calc2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calc2.chiffre3.Text = chiffre3d
                                        calc2.chiffre4.Text = chiffre1g
                                    Else
                                        calc2.chiffre3.Text = chiffre1g
                                        calc2.chiffre4.Text = chiffre3d
                                    End If
                                    calc2.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 exists only if the neighbour above was accepted. It pairs chiffre4b with
                ' chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4b
                        calc2.chiffre6.Text = chiffre1h
                        calc2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calc2.chiffre5.Text = chiffre4b
                                calc2.chiffre6.Text = chiffre1h
                            Else
                                calc2.chiffre5.Text = chiffre1h
                                calc2.chiffre6.Text = chiffre4b
                            End If
                            calc2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calc2.chiffre5.Text = chiffre4b
                                    calc2.chiffre6.Text = chiffre1h
                                Else
                                    calc2.chiffre5.Text = chiffre1h
                                    calc2.chiffre6.Text = chiffre4b
                                End If
                                calc2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        calc2.chiffre5.Text = chiffre4b
                                        calc2.chiffre6.Text = chiffre1h
                                    Else
                                        calc2.chiffre5.Text = chiffre1h
                                        calc2.chiffre6.Text = chiffre4b
                                    End If
                                    calc2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Rows with no neighbour are blanked and their result boxes disabled, as in the
                ' first form. The total is blanked only when both are missing.
                If trd2 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False
                End If
                ' The m labels follow the same rule as the first form, using trd2 and trh2 to
                ' decide which rows get them.
                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Placement 3 is tried only when neither side placement snapped. The drop point must be
        ' within 10 pixels of the spot 53 pixels below a placed piece at the same Left, and that
        ' piece's b edge is read.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle53_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: a placed piece at Top 100, Left 200 and a drop at Top
                                ' 160, Left 195 give offsets 160 - 100 - 53 = 7 and -5, so the
                                ' piece snaps to Top 153, Left 200.
                                If triangle53_2.Top - ctrl.Top - 53 <= 10 And triangle53_2.Top - ctrl.Top - 53 >= -10 _
                                    And triangle53_2.Left - ctrl.Left <= 10 And triangle53_2.Left - ctrl.Left >= -10 Then
                                    ' Any couleur from 1 to 4 accepts the b edge. Any other value
                                    ' for a candidate in the window sends the piece home.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle53_2.Top = ctrl.Top + 53
                                        triangle53_2.Left = ctrl.Left
                                        triangle53_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle53_2.Top = triangle53_1.Top
                                        triangle53_2.Left = triangle53_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The second neighbour for placement 3 must sit exactly 30 pixels to the left, read
            ' through its d edge with couleur 1 or 4. It reuses chiffre3d, which placement 2 also
            ' writes, but the two placements never both run in one release.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle53_2.Left - 30 = ctrl2.Left And triangle53_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle53_2.Top = triangle53_1.Top
                                            triangle53_2.Left = triangle53_1.Left
                                            triangle53_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third neighbour for placement 3 must sit exactly 30 pixels to the right, read
            ' through its g edge with couleur 3 or 4, and its value goes into chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle53_2.Left + 30 = ctrl3.Left And triangle53_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle53_2.Top = triangle53_1.Top
                                            triangle53_2.Left = triangle53_1.Left
                                            triangle53_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same exact-overlap clash check against placed even-suffix pieces, run
            ' after placement 3 whether or not it snapped.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_2.Top = ctrl4.Top And triangle53_2.Left = ctrl4.Left And ctrl4.Name <> "triangle53_2" Then
                                    triangle53_2.Enabled = True
                                    triangle53_2.Top = triangle53_1.Top
                                    triangle53_2.Left = triangle53_1.Left
                                    triangle53_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form for placement 3 pairs chiffre2b with chiffre1h in row 1, chiffre3d with
            ' chiffre1g in row 2, and chiffre4g with chiffre1d in row 3.
            If trg3 = 1 Then
                Dim calc3 As calculseul = New calculseul
                calc3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calc3.chiffre1.Text = chiffre2b
                    calc3.chiffre2.Text = chiffre1h
                    calc3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calc3.chiffre1.Text = chiffre2b
                            calc3.chiffre2.Text = chiffre1h
                        Else
                            calc3.chiffre1.Text = chiffre1h
                            calc3.chiffre2.Text = chiffre2b
                        End If
                        calc3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calc3.chiffre1.Text = chiffre2b
                                calc3.chiffre2.Text = chiffre1h
                            Else
                                calc3.chiffre1.Text = chiffre1h
                                calc3.chiffre2.Text = chiffre2b
                            End If
                            calc3.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calc3.chiffre1.Text = chiffre2b
                                    calc3.chiffre2.Text = chiffre1h
                                Else
                                    calc3.chiffre1.Text = chiffre1h
                                    calc3.chiffre2.Text = chiffre2b
                                End If
                                calc3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calc3.chiffre3.Text = chiffre3d
                                calc3.chiffre4.Text = chiffre1g
                            Else
                                calc3.chiffre3.Text = chiffre1g
                                calc3.chiffre4.Text = chiffre3d
                            End If
                            calc3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calc3.chiffre3.Text = chiffre3d
                                    calc3.chiffre4.Text = chiffre1g
                                Else
                                    calc3.chiffre3.Text = chiffre1g
                                    calc3.chiffre4.Text = chiffre3d
                                End If
                                calc3.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calc3.chiffre3.Text = chiffre3d
                                        calc3.chiffre4.Text = chiffre1g
                                    Else
                                        calc3.chiffre3.Text = chiffre1g
                                        calc3.chiffre4.Text = chiffre3d
                                    End If
                                    calc3.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 here comes from the right-hand neighbour, not from a piece above as in the
                ' other two forms. It pairs chiffre4g with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4g
                        calc3.chiffre6.Text = chiffre1d
                        calc3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calc3.chiffre5.Text = chiffre4g
                                calc3.chiffre6.Text = chiffre1d
                            Else
                                calc3.chiffre5.Text = chiffre1d
                                calc3.chiffre6.Text = chiffre4g
                            End If
                            calc3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calc3.chiffre5.Text = chiffre4g
                                    calc3.chiffre6.Text = chiffre1d
                                Else
                                    calc3.chiffre5.Text = chiffre1d
                                    calc3.chiffre6.Text = chiffre4g
                                End If
                                calc3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calc3.chiffre5.Text = chiffre4g
                                        calc3.chiffre6.Text = chiffre1d
                                    Else
                                        calc3.chiffre5.Text = chiffre1d
                                        calc3.chiffre6.Text = chiffre4g
                                    End If
                                    calc3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Missing neighbours blank their rows and disable their result boxes, and the
                ' total is blanked only when both are missing, as in the other forms.
                If trd3 = 0 Then
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc3.total.Text = "/"
                    calc3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc3.m1.Text = nombrechiffre & " x"
                    calc3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc3.m3.Text = nombrechiffre & " x"
                        calc3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"
                        calc3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' A release that reached this point with no snap sends the piece home. Enabled is not
        ' touched on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle53_2.Top = triangle53_1.Top
            triangle53_2.Left = triangle53_1.Left
            Exit Sub
        End If
        ' Only one of the three placement flags can be 1, because each placement runs only after
        ' the earlier ones failed. So a successful drop adds exactly 1 to compteurtriangle. Drops
        ' that ended in an earlier Exit Sub never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
