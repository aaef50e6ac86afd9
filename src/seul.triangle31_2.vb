' Handles the release of the triangle31_2 piece on Panel1 and decides whether the piece may stay
' where it was dropped. A right click swaps it for triangle31_3. A left release tries three
' anchors in turn: a placed piece on its left, one on its right, then one above it. The piece
' snaps to the first anchor whose facing side has a matching colour, and the other sides are then
' checked against any exact neighbours. A mismatch, no anchor, or a spot already taken sends the
' piece back to triangle31_1's position; an accepted drop opens a calculseul form with one sum per
' matched side and raises the placement counter.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Form-level fields carry the data between steps. The key of a side is written to couleur1 or
    ''' chiffre, then couleur_triangle or chiffrage is called, and the answer is read back from
    ''' couleur or from chiffred, chiffreg or chiffreb. Every rejection leaves through Exit Sub
    ''' before the counter at the end. Anchors are tried in a fixed order: left (trg1), then right
    ''' (trg2), then above (trg3). A later attempt runs only when every earlier anchor flag is still
    ''' 0.
    ''' </summary>
    Private Sub triangle31_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle31_2.MouseUpEvent
        ' A right release doesn't place the piece. It hides triangle31_2 and brings triangle31_3
        ' forward in its place. All flags, positions and the counter stay as they were.
        If e.button = 2 Then
            triangle31_2.Visible = False
            triangle31_3.Visible = True
            triangle31_3.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A button other than 1 or 2 still runs the
        ' placement logic below, with the drag flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags are reset on every release. For each of the three attempts, trg* records
        ' whether the anchor matched, and trd* and trh* record whether the second and third
        ' neighbours matched. Later blocks test them for exactly 0 or 1.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        ' These are the fixed numbers on this piece's three sides. Each is paired with a
        ' neighbour's number from chiffrage when the sums are built. Example: with operation 1 and
        ' a left neighbour worth 5, row one reads 5 + 8.
        chiffre1g = 8 : chiffre1d = 2 : chiffre1h = 2
        ' First attempt: look for a placed piece whose right side touches this piece's left side.
        ' Names are generated for pieces 1 to 61, and each name is looked up by scanning all of
        ' Panel1's controls, so a generated name with no control is skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Only suffixes 1, 3 and 5 are candidate neighbours here. Even suffixes take part
                ' only in the overlap guard further down.
                triangle = "triangle" & a & "_" & b
                ' The scan doesn't stop at the first match. A second placed piece inside the
                ' window is compared against the position the first snap already set.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled controls are the placed pieces. Snapping is considered only
                        ' while this piece's top is higher than socle1's top by more than
                        ' triangle1_1's height, so a drop lower than that never anchors in this
                        ' pass.
                        If ctrl.Enabled = False And triangle31_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle" and keeps
                            ' the rest of the name. For triangle12_3 the key becomes coul12_3d,
                            ' the right-side colour of that piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle works from couleur1, and the tests below read its
                            ' answer from couleur.
                            couleur_triangle()
                            ' The window is ±10 pixels around the slot 30 pixels right of the
                            ' candidate. Example: a candidate at Left 100, Top 200 and a drop at
                            ' Left 135, Top 205 give offsets of 5 and 5, so the piece snaps to
                            ' Left 130, Top 200. A drop at Left 145 (offset 15) is ignored.
                            If triangle31_2.Top - ctrl.Top <= 10 And triangle31_2.Top - ctrl.Top >= -10 And triangle31_2.Left - (ctrl.Left + 30) <= 10 And triangle31_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour 4 is accepted on every side in every check of this
                                ' handler. Colours 1, 3 and 2 are accepted only on d, g and b
                                ' sides respectively.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage reads chiffre and returns a d-side number in
                                    ' chiffred. It is copied to chiffre2d at once, because later
                                    ' chiffrage calls overwrite the shared result fields.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping copies the candidate's Top and puts this piece
                                    ' exactly 30 pixels to its right. The exact-equality neighbour
                                    ' tests below rely on that offset.
                                    triangle31_2.Top = ctrl.Top
                                    triangle31_2.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, the same state the
                                    ' scans test to find neighbours. The rejection paths in the
                                    ' next two checks re-enable it.
                                    triangle31_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch on the anchor sends the piece back to
                                    ' triangle31_1's position and abandons the drop, with no form
                                    ' and no counter change.
                                    triangle31_2.Top = triangle31_1.Top
                                    triangle31_2.Left = triangle31_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second check after a left anchor: a piece exactly 30 pixels to the right at the same Top
        ' must show colour 3 or 4 on its left (g) side. Exact equality is used here, not the ±10
        ' window, so only a piece sitting precisely in that slot counts.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Left + 30 = ctrl2.Left pairs, for example, this piece at Left
                                ' 130 with a neighbour at Left 160 and the same Top.
                                If triangle31_2.Left + 30 = ctrl2.Left And triangle31_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g keeps the right neighbour's number for row two
                                        ' of the form, and trd1 turns that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejection here must also undo the Enabled = False set by
                                        ' the snap. Otherwise the returned piece would still look
                                        ' placed to later scans.
                                        triangle31_2.Top = triangle31_1.Top
                                        triangle31_2.Left = triangle31_1.Left
                                        triangle31_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third check: a piece at the same Left whose Top is 53 pixels smaller must show colour 2
        ' or 4 on its b side. Its number goes to chiffre4b, and trh1 enables row three.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Top - 53 = ctrl3.Top finds the piece directly above. With this
                                ' piece at Top 253, that piece must be at Top 200.
                                If triangle31_2.Top - 53 = ctrl3.Top And triangle31_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle31_2.Top = triangle31_1.Top
                                        triangle31_2.Left = triangle31_1.Left
                                        triangle31_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard, run whether or not an anchor was found. If a placed even-numbered piece
        ' has exactly the same Top and Left, the spot is taken: the piece is re-enabled, sent back
        ' to triangle31_1's position, and the drop is abandoned before any form opens.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle31_2 itself. It has an even suffix
                            ' and has just been disabled by the snap, so without this test every
                            ' accepted drop would collide with itself.
                            If triangle31_2.Top = ctrl4.Top And triangle31_2.Left = ctrl4.Left And ctrl4.Name <> "triangle31_2" Then
                                triangle31_2.Enabled = True
                                triangle31_2.Top = triangle31_1.Top
                                triangle31_2.Left = triangle31_1.Left
                                triangle31_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The drop is accepted with a left anchor. A new calculseul form is opened, and row one
        ' pairs the anchor's number chiffre2d with this piece's chiffre1g.
        If trg1 = 1 Then
            Dim calculseul1 As calculseul = New calculseul
            calculseul1.Show()
            ' Timer2 starts and valide is set to 1 on an accepted drop in each of the three
            ' attempts. The calculseul instance is held only in this local variable.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division, as the signe text in each branch shows. Any other value leaves the number
            ' and sign boxes of row one as the new form has them.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number is written first so the difference isn't
                ' negative. With chiffre2d 5 and chiffre1g 8, the row reads 8 - 5.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal odds.
                ' It only chooses which factor is shown first; the product is the same either way.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first as the dividend. Example: chiffre2d 2
                ' and chiffre1g 8 give 8 : 2.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' Row two appears only when the right neighbour matched. It pairs chiffre3g with this
            ' piece's chiffre1d, using the same sign and ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If

            ' Row three pairs the upper neighbour's chiffre4b with this piece's chiffre1h in the
            ' same way.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If
            ' Rows without a matching neighbour are filled with / and their result boxes are
            ' disabled, so the form asks only for sums that exist.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/" : calculseul1.chiffre4.Text = "/" : calculseul1.resultat2.Text = "/" : calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/" : calculseul1.chiffre6.Text = "/" : calculseul1.resultat3.Text = "/" : calculseul1.resultat3.Enabled = False
            End If
            ' With only row one active, the total box is closed too. With at least one extra row
            ' it stays open.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/" : calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active row gets multiplier labels built from
            ' nombrechiffre; for example, 3 gives "3 x". Labels of inactive rows stay as the form
            ' created them.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        ' Second attempt, reached only without a left anchor: look for a placed piece about 30
        ' pixels to the right, so this piece takes the slot on that piece's left.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle31_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same ±10 window, mirrored. A candidate at Left 100, Top 200
                                ' catches drops with Left 60 to 80 and Top 190 to 210, and the
                                ' piece snaps to Left 70, Top 200.
                                If triangle31_2.Top - ctrl.Top <= 10 And triangle31_2.Top - ctrl.Top >= -10 And triangle31_2.Left - (ctrl.Left - 30) <= 10 And triangle31_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The candidate's left (g) side must be colour 3 or 4, and its
                                    ' number becomes chiffre2g for row one.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle31_2.Top = ctrl.Top
                                        triangle31_2.Left = ctrl.Left - 30
                                        triangle31_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and is never
                                        ' cleared in this handler.
                                        gauche = 1
                                    Else
                                        triangle31_2.Top = triangle31_1.Top
                                        triangle31_2.Left = triangle31_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With a right-hand anchor, the remaining checks look left (d side, colour 1 or 4,
            ' into chiffre3d and trd2) and up (b side, colour 2 or 4, into chiffre4b and trh2).
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' This mirrors the right-hand check: the neighbour must sit
                                    ' exactly 30 pixels to the left at the same Top and offer its
                                    ' right (d) side.
                                    If triangle31_2.Left - 30 = ctrl2.Left And triangle31_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle31_2.Top = triangle31_1.Top
                                            triangle31_2.Left = triangle31_1.Left
                                            triangle31_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle31_2.Top - 53 = ctrl3.Top And triangle31_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle31_2.Top = triangle31_1.Top
                                            triangle31_2.Left = triangle31_1.Left
                                            triangle31_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap guard repeats for this attempt. It runs even if no right-hand anchor was
            ' found, and it applies the same self-exclusion by name.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle31_2.Top = ctrl4.Top And triangle31_2.Left = ctrl4.Left And ctrl4.Name <> "triangle31_2" Then
                                    triangle31_2.Enabled = True
                                    triangle31_2.Top = triangle31_1.Top
                                    triangle31_2.Left = triangle31_1.Left
                                    triangle31_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs the right-hand anchor's chiffre2g with chiffre1d. Rows two and three
            ' pair chiffre3d with chiffre1g and chiffre4b with chiffre1h, using the same sign and
            ' ordering rules as the first attempt.
            If trg2 = 1 Then
                Dim calculseul1 As calculseul = New calculseul
                calculseul1.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2g
                    calculseul1.chiffre2.Text = chiffre1d
                    calculseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                        calculseul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul1.chiffre5.Text = chiffre4b
                            calculseul1.chiffre6.Text = chiffre1h
                        Else
                            calculseul1.chiffre5.Text = chiffre1h
                            calculseul1.chiffre6.Text = chiffre4b
                        End If
                        calculseul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre5.Text = chiffre4b
                            calculseul1.chiffre6.Text = chiffre1h
                        Else
                            calculseul1.chiffre5.Text = chiffre1h
                            calculseul1.chiffre6.Text = chiffre4b
                        End If
                        calculseul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul1.chiffre5.Text = chiffre4b
                            calculseul1.chiffre6.Text = chiffre1h
                        Else
                            calculseul1.chiffre5.Text = chiffre1h
                            calculseul1.chiffre6.Text = chiffre4b
                        End If
                        calculseul1.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    calculseul1.chiffre3.Text = "/" : calculseul1.chiffre4.Text = "/" : calculseul1.resultat2.Text = "/" : calculseul1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul1.chiffre5.Text = "/" : calculseul1.chiffre6.Text = "/" : calculseul1.resultat3.Text = "/" : calculseul1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul1.total.Text = "/" : calculseul1.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, reached only if neither side anchored: look for a placed piece roughly 53
        ' pixels above, so that this piece sits under its b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle31_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Window example: a candidate at Left 100, Top 200 catches drops
                                ' with Top 243 to 263 and Left 90 to 110. The piece snaps to Top
                                ' 253, Left 100.
                                If triangle31_2.Top - ctrl.Top - 53 <= 10 And triangle31_2.Top - ctrl.Top - 53 >= -10 And triangle31_2.Left - ctrl.Left <= 10 And triangle31_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' This piece is placed 53 pixels below the anchor at the
                                        ' same Left, the same vertical step the other attempts use
                                        ' when they look upward.
                                        triangle31_2.Top = ctrl.Top + 53
                                        triangle31_2.Left = ctrl.Left
                                        triangle31_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle31_2.Top = triangle31_1.Top
                                        triangle31_2.Left = triangle31_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Under an upper anchor, the other sides are checked to the left (d side into
            ' chiffre3d and trd3) and to the right (g side into chiffre4g and trh3). So rows two
            ' and three use chiffre1g and chiffre1d respectively.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle31_2.Left - 30 = ctrl2.Left And triangle31_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle31_2.Top = triangle31_1.Top
                                            triangle31_2.Left = triangle31_1.Left
                                            triangle31_2.Enabled = True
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
                                    ' The right-hand neighbour of an upper-anchored piece must
                                    ' show colour 3 or 4 on its g side, and its number feeds row
                                    ' three.
                                    If triangle31_2.Left + 30 = ctrl3.Left And triangle31_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle31_2.Top = triangle31_1.Top
                                            triangle31_2.Left = triangle31_1.Left
                                            triangle31_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle31_2.Top = ctrl4.Top And triangle31_2.Left = ctrl4.Left And ctrl4.Name <> "triangle31_2" Then
                                    triangle31_2.Enabled = True
                                    triangle31_2.Top = triangle31_1.Top
                                    triangle31_2.Left = triangle31_1.Left
                                    triangle31_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs the upper anchor's chiffre2b with this piece's chiffre1h, and rows two
            ' and three follow the flags trd3 and trh3.
            If trg3 = 1 Then
                Dim calculseul1 As calculseul = New calculseul
                calculseul1.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2b
                    calculseul1.chiffre2.Text = chiffre1h
                    calculseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul1.chiffre1.Text = chiffre2b
                        calculseul1.chiffre2.Text = chiffre1h
                    Else
                        calculseul1.chiffre1.Text = chiffre1h
                        calculseul1.chiffre2.Text = chiffre2b
                    End If
                    calculseul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre1.Text = chiffre2b
                        calculseul1.chiffre2.Text = chiffre1h
                    Else
                        calculseul1.chiffre1.Text = chiffre1h
                        calculseul1.chiffre2.Text = chiffre2b
                    End If
                    calculseul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul1.chiffre1.Text = chiffre2b
                        calculseul1.chiffre2.Text = chiffre1h
                    Else
                        calculseul1.chiffre1.Text = chiffre1h
                        calculseul1.chiffre2.Text = chiffre2b
                    End If
                    calculseul1.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre5.Text = chiffre4g
                        calculseul1.chiffre6.Text = chiffre1d
                        calculseul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul1.chiffre5.Text = chiffre4g
                            calculseul1.chiffre6.Text = chiffre1d
                        Else
                            calculseul1.chiffre5.Text = chiffre1d
                            calculseul1.chiffre6.Text = chiffre4g
                        End If
                        calculseul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre5.Text = chiffre4g
                            calculseul1.chiffre6.Text = chiffre1d
                        Else
                            calculseul1.chiffre5.Text = chiffre1d
                            calculseul1.chiffre6.Text = chiffre4g
                        End If
                        calculseul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul1.chiffre5.Text = chiffre4g
                            calculseul1.chiffre6.Text = chiffre1d
                        Else
                            calculseul1.chiffre5.Text = chiffre1d
                            calculseul1.chiffre6.Text = chiffre4g
                        End If
                        calculseul1.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    calculseul1.chiffre3.Text = "/" : calculseul1.chiffre4.Text = "/" : calculseul1.resultat2.Text = "/" : calculseul1.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul1.chiffre5.Text = "/" : calculseul1.chiffre6.Text = "/" : calculseul1.resultat3.Text = "/" : calculseul1.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul1.total.Text = "/" : calculseul1.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' With no anchor in any attempt, the piece returns to triangle31_1's position. It stays
        ' enabled, because only an anchor match disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle31_2.Top = triangle31_1.Top
            triangle31_2.Left = triangle31_1.Left
        End If
        ' compteurtriangle counts accepted placements and is shown in compteur. Rejected drops
        ' left through Exit Sub earlier and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
