' Handles the release of the draggable piece triangle3_2 on Panel1. It tries to snap the piece
' beside or below a piece that is already placed, checks that the colours of the touching edges
' are compatible, and then opens a calculseul form with one arithmetic pair for each touching
' edge. Placement is tried in a fixed order: first to the right of an anchor, then to its left,
' then below it. Each later attempt runs only when the earlier ones found no anchor. Colours and
' edge numbers come from couleur_triangle and chiffrage, which are fed a key through couleur1 or
' chiffre; their results are read back from couleur and from chiffred, chiffreg or chiffreb. A
' rejected drop sends the piece back to triangle3_1's position, and an accepted drop leaves it
' disabled and raises the compteur count.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' On a left release the drag ends and the placement logic runs. The tr flags record which
    ''' anchor and which extra neighbours this call found. The chiffre1 values are this piece's own
    ''' edge numbers on its g, d and h sides.
    ''' </summary>
    Private Sub triangle3_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle3_2.MouseUpEvent
        ' A right release swaps this piece for triangle3_3 by visibility. The placement checks below
        ' do not run afterwards for triangle3_2.
        If e.button = 2 Then
            triangle3_2.Visible = False
            triangle3_3.Visible = True
            triangle3_3.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for button 1. Any button value other than 1 or 2 still runs
        ' the placement below without touching the drag state.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are reset on every release because they live outside this handler.
        ' Without the reset, stale values from an earlier drop could open a calculation or raise
        ' the counter for this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed edge numbers of this piece: 1 on the g side, 6 on the d side and 7
        ' on the h side. Each is paired with the neighbour's number on whichever edge touches it.
        chiffre1g = 1
        chiffre1d = 6
        chiffre1h = 7
        ' First attempt: find a placed anchor whose d edge this piece touches, meaning the piece
        ' was dropped about 30 px to the anchor's right. Only names with the odd suffixes 1, 3 and
        ' 5 for pieces 1 to 61 are tried.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each candidate name costs a full pass over Panel1.Controls, so one attempt makes
                ' 183 passes (61 pieces × 3 suffixes).
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is treated as a placed piece. The drop must also lie
                        ' above socle1's top by at least one piece height, so a release near the
                        ' base never snaps.
                        If ctrl.Enabled = False And triangle3_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 removes the 8-letter prefix "triangle", so
                            ' "triangle12_3" gives "12_3" and the key "coul12_3d".
                            ' couleur_triangle is called for every disabled candidate, so couleur
                            ' always holds the colour of the edge being tested.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a tolerance window of ±10 px on both axes around the slot to
                            ' the anchor's right. Example: anchor at Left 100, Top 200 and a drop
                            ' at Left 135, Top 195 give 135 - 130 = 5 and 195 - 200 = -5, so the
                            ' piece snaps to Left 130, Top 200.
                            If triangle3_2.Top - ctrl.Top <= 10 And triangle3_2.Top - ctrl.Top >= -10 And triangle3_2.Left - (ctrl.Left + 30) <= 10 And triangle3_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' A d edge accepts colour 1, and colour 4 is accepted on every
                                ' edge these checks test. Any other colour rejects the whole drop
                                ' at once, so the left and below attempts are never tried.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is given the same key through chiffre, and its
                                    ' d-edge number is kept in chiffre2d for the first calculation
                                    ' line.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Top and Left are set exactly from the anchor plus 30. The
                                    ' neighbour tests that follow rely on exact equality, so they
                                    ' depend on this exact snap.
                                    triangle3_2.Top = ctrl.Top
                                    triangle3_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The loops keep running
                                    ' after a match, so another anchor still within range later in
                                    ' the scan would snap the piece again and overwrite chiffre2d.
                                    triangle3_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece returns to triangle3_1's
                                    ' position and the handler ends. No calculation opens and the
                                    ' counter is unchanged.
                                    triangle3_2.Top = triangle3_1.Top
                                    triangle3_2.Left = triangle3_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next

        Next
        ' Once the piece has snapped, look for a second placed neighbour exactly 30 px further
        ' right at the same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' That neighbour's g edge faces this piece's d edge, so its g
                                ' colour is read.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle3_2.Left + 30 = ctrl2.Left And triangle3_2.Top = ctrl2.Top Then
                                    ' A touching neighbour with the wrong colour undoes the whole
                                    ' placement, including the anchor snap. Setting Enabled back
                                    ' to True means the piece no longer counts as placed.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Stored for the second calculation line, where it is
                                        ' paired with this piece's d number 6.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle3_2.Top = triangle3_1.Top
                                        triangle3_2.Left = triangle3_1.Left
                                        triangle3_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next


                Next
            Next
        End If
        ' Third check: a placed neighbour whose Top is exactly 53 px above this piece at the same
        ' Left, with its b edge facing this piece's h edge.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle3_2.Top - 53 = ctrl3.Top And triangle3_2.Left = ctrl3.Left Then
                                    ' A b edge needs colour 3 or the colour 4. The number goes to
                                    ' chiffre4b for the third calculation line.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle3_2.Top = triangle3_1.Top
                                        triangle3_2.Left = triangle3_1.Left
                                        triangle3_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap test: if a placed piece with an even suffix (2, 4 or 6) has exactly the same Top
        ' and Left, the drop is undone. The piece's own name is excluded because it has an even
        ' suffix too and may already have been disabled by the snap above.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle3_2.Top = ctrl4.Top And triangle3_2.Left = ctrl4.Left And ctrl4.Name <> "triangle3_2" Then
                                triangle3_2.Enabled = True
                                triangle3_2.Top = triangle3_1.Top
                                triangle3_2.Left = triangle3_1.Left
                                triangle3_2.Enabled = True
                                ' Leaving here skips the calculation form and the counter, even
                                ' when some tr flags are already set.
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next
        ' Accepted right-side placement: one calculseul window is built per drop, with up to three
        ' number pairs, one per touching edge.
        If trg1 = 1 Then

            ' The window is shown before its labels are filled, so the fields change while it is
            ' already visible.
            Dim calcul As New calculseul
            calcul.Show()
            ' Timer2 starts and valide becomes "1" on every accepted drop, before any field of the
            ' form is written.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign: 1 addition, 2 subtraction, 3 multiplication, 4 division.
            ' Any other value leaves chiffre1, chiffre2 and signe1 as the new form created them.
            If operation = 1 Then

                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first. For example, chiffre2d = 3 and
                ' chiffre1g = 1 give 3 - 1. On a tie the else branch shows the same two values.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd lies in [0, 1), so Int(2 * Rnd + 1) yields 1 or 2 and the order of the
                ' factors is chosen at random. Randomize without an argument reseeds from the
                ' system timer.
                Randomize()
                mul = Int(2 * Rnd + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' The second line pairs the right neighbour's g number with this piece's d number 6.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each multiplication line draws its own random order, so the lines of one
                    ' form can be ordered differently.
                    Randomize()
                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If


            ' The third line pairs the upper neighbour's b number with this piece's h number 7.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If
            ' A line with no touching neighbour shows "/" in its numbers and result, and its
            ' result box is disabled, so only lines with a real pair can be answered.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' When only the anchor pair exists, the total box is also blanked and disabled. A
            ' total is asked for only when at least two lines are filled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled line gets a nombrechiffre label on both
            ' operands. m3 to m6 are set only for lines that have a neighbour.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        ' Second attempt, run only when no right-side anchor was found: the piece may sit about 30
        ' px to the left of a placed anchor, touching that anchor's g edge with its own d edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle3_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 px window, now around ctrl.Left - 30. Example: anchor
                                ' Left 100 and a drop at Left 66 give 66 - 70 = -4, so the piece
                                ' snaps to Left 70.
                                If triangle3_2.Top - ctrl.Top <= 10 And triangle3_2.Top - ctrl.Top >= -10 And triangle3_2.Left - (ctrl.Left - 30) <= 10 And triangle3_2.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle3_2.Top = ctrl.Top
                                        triangle3_2.Left = ctrl.Left - 30
                                        triangle3_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this left-of-anchor path.
                                        gauche = 1
                                    Else
                                        triangle3_2.Top = triangle3_1.Top
                                        triangle3_2.Left = triangle3_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
            ' A second neighbour must sit exactly 30 px further left. Its d edge faces this
            ' piece's g edge and feeds the second line.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The snap set Left to ctrl.Left - 30, so this test finds the
                                    ' slot 30 px left of the snapped piece.
                                    If triangle3_2.Left - 30 = ctrl2.Left And triangle3_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle3_2.Top = triangle3_1.Top
                                            triangle3_2.Left = triangle3_1.Left
                                            triangle3_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next
                Next
            End If
            ' The upper neighbour check is the same as in the first attempt, again storing into
            ' chiffre4b and setting the third-line flag.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle3_2.Top - 53 = ctrl3.Top And triangle3_2.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle3_2.Top = triangle3_1.Top
                                            triangle3_2.Left = triangle3_1.Left
                                            triangle3_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap test is repeated for the position found in this attempt, with the same
            ' self-exclusion.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle3_2.Top = ctrl4.Top And triangle3_2.Left = ctrl4.Left And ctrl4.Name <> "triangle3_2" Then
                                    triangle3_2.Enabled = True
                                    triangle3_2.Top = triangle3_1.Top
                                    triangle3_2.Left = triangle3_1.Left
                                    triangle3_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next


            ' The form is filled as in the first attempt, but the anchor line pairs chiffre2g with
            ' d number 6 and the second line pairs chiffre3d with g number 1.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' Unused lines and the total are blanked by the same rules as in the first
                ' attempt.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Third attempt, run only when neither side anchor was found: the piece may sit 53 px
        ' below a placed anchor, touching the anchor's b edge with its own h edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle3_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' This is a ±10 px window around ctrl.Top + 53 and the anchor's
                                ' Left. Example: anchor Top 200 and a drop at Top 258 give 258 -
                                ' 200 - 53 = 5, so the piece snaps to Top 253.
                                If triangle3_2.Top - ctrl.Top - 53 <= 10 And triangle3_2.Top - ctrl.Top - 53 >= -10 And triangle3_2.Left - ctrl.Left <= 10 And triangle3_2.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap keeps the anchor's Left and adds 53 to its Top.
                                        ' The exact side-neighbour tests below are measured from
                                        ' these values.
                                        triangle3_2.Top = ctrl.Top + 53
                                        triangle3_2.Left = ctrl.Left
                                        triangle3_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle3_2.Top = triangle3_1.Top
                                        triangle3_2.Left = triangle3_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' A left neighbour exactly 30 px left has its d edge meeting this piece's g edge, and
            ' fills the second line.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle3_2.Left - 30 = ctrl2.Left And triangle3_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle3_2.Top = triangle3_1.Top
                                            triangle3_2.Left = triangle3_1.Left
                                            triangle3_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next


                    Next
                Next
            End If
            ' A right neighbour exactly 30 px right has its g edge meeting this piece's d edge,
            ' and fills the third line. In this attempt trh3 therefore marks a side neighbour, not
            ' one above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle3_2.Left + 30 = ctrl3.Left And triangle3_2.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle3_2.Top = triangle3_1.Top
                                            triangle3_2.Left = triangle3_1.Left
                                            triangle3_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap test is run again for the below-anchor position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle3_2.Top = ctrl4.Top And triangle3_2.Left = ctrl4.Left And ctrl4.Name <> "triangle3_2" Then
                                    triangle3_2.Enabled = True
                                    triangle3_2.Top = triangle3_1.Top
                                    triangle3_2.Left = triangle3_1.Left
                                    triangle3_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Here the anchor line pairs chiffre2b with h number 7, the second line pairs
            ' chiffre3d with g number 1, and the third line pairs chiffre4g with d number 6.
            If trg3 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If


                ' The third line uses the right neighbour's g number against this piece's d
                ' number, with the same per-operation ordering as the other lines.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d


                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g

                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' Blanking of missing lines and of the total follows the same rules as in the
                ' other attempts.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then

                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' No anchor was found in any attempt, so the piece goes back to triangle3_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle3_2.Top = triangle3_1.Top
            triangle3_2.Left = triangle3_1.Left
        End If
        ' Only accepted drops are counted. Every rejection exits earlier, and a drop with no
        ' anchor leaves all three flags at 0.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub
End Class
