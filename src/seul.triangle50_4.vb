' Handles the release of the draggable tile triangle50_4 on Panel1. It tries to snap the tile
' against an already placed odd-suffixed tile, checks the couleur value of each touching side, and
' opens a calculseul window whose rows show one operand pair and operator sign per touching pair.
' Three placements are tried in a fixed order, each only when the previous one found no candidate
' in range: right of a placed tile, left of it, then 53 pixels below it. Once anchored, the tile
' looks for two more neighbours at exact offsets and rejects the move if a placed even-suffixed
' tile already occupies its spot. Data passes through shared form fields: couleur1 and chiffre are
' the keys handed to couleur_triangle and chiffrage, and the couleur, chiffred, chiffreg and
' chiffreb read after those calls are copied into the chiffre2x, chiffre3x and chiffre4x slots
' before the window is filled.
Imports System.Timers
Imports System.Data.OleDb
Imports System
Imports System.ValueType

Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over the tile. The e.button codes tested are 2 for the right
    ''' button and 1 for the left. A release with any other code goes through the same placement
    ''' logic as a left release, only without clearing _mouseDown.
    ''' </summary>
    Private Sub triangle50_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle50_4.MouseUpEvent
        ' The right button swaps this tile for triangle50_5. No placement check below runs after a
        ' right release.
        If (e.button = 2) Then
            triangle50_4.Visible = False
            triangle50_5.Visible = True
            ' BringToFront keeps the swapped-in control above overlapping tiles in the container's
            ' z-order.
            triangle50_5.BringToFront()
            Exit Sub
        End If

        If (e.button = 1) Then
            _mouseDown = False
        End If

        ' All nine result flags are reset on each release because the later branches test them to
        ' decide which placement succeeded and which calculseul rows to fill; values left over
        ' from an earlier drop would otherwise feed into this drop's decisions.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The tile's own side values are constants: 6 for g, 2 for d and 5 for h. Each is paired
        ' with the touching neighbour's value when the calculseul rows are filled.
        chiffre1g = 6
        chiffre1d = 2
        chiffre1h = 5

        ' First placement attempt: the tile is anchored immediately to the right of a placed tile.
        ' Only odd-suffixed names from triangle1_1 to triangle61_5 (suffixes 1, 3, 5) are
        ' candidates, and a name with no matching control simply finds nothing in Panel1.Controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' The name is rebuilt for each pair, e.g. a = 12 and b = 3 give "triangle12_3",
                ' and every control in Panel1 is compared against it, so each attempt walks the
                ' panel 61 × 3 = 183 times.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A candidate must be disabled, which is how this handler marks a tile as
                        ' placed when it snaps. The dragged tile must also be higher than the
                        ' base: with socle1.Top = 400 and triangle1_1.Height = 53, its Top must be
                        ' under 347.
                        If ((ctrl.Enabled = False) And triangle50_4.Top < socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle12_3" yields the key "coul12_3d". The length 12 simply
                            ' covers the rest of any name of this form.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs before the position test, so couleur is
                            ' refreshed for every placed candidate, and the value tested below
                            ' belongs to the candidate whose position matched.
                            couleur_triangle()
                            ' The snap window is 10 pixels each way around the point 30 pixels
                            ' right of the candidate, at the same Top. For example, a candidate at
                            ' Left 200, Top 100 accepts a drop with Left 220 to 240 and Top 90 to
                            ' 110.
                            If (triangle50_4.Top - ctrl.Top <= 10 And triangle50_4.Top - ctrl.Top >= -10 And (triangle50_4.Left - (ctrl.Left + 30) <= 10) And triangle50_4.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only couleur 3 or 4 on the candidate's d side is accepted. Any
                                ' other value within snap range rejects the whole drop at once, so
                                ' the left and below placements are never tried.
                                If couleur = 3 Or couleur = 4 Then
                                    ' The chiffre key names the same side as couleur1. After
                                    ' chiffrage, the code reads chiffred for a d-suffixed key, and
                                    ' that value becomes the first operand of the first calculseul
                                    ' row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is moved onto the exact grid point and disabled.
                                    ' This marks it as placed, and it lets the neighbour tests
                                    ' that follow use exact pixel equality.
                                    triangle50_4.Top = ctrl.Top
                                    triangle50_4.Left = ctrl.Left + 30
                                    triangle50_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On this reject path the tile returns to triangle50_1's
                                    ' position. Enabled is not reset here, unlike the later reject
                                    ' paths, which run only after a snap has disabled the tile.
                                    triangle50_4.Top = triangle50_1.Top
                                    triangle50_4.Left = triangle50_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second neighbour for the first placement: a placed odd-suffixed tile exactly 30 pixels
        ' to the right, at the same Top. These tests use exact equality, not the 10-pixel window.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g-suffixed key is looked up because its value is
                                ' paired with this tile's d constant (2) in the second row.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle50_4.Left + 30 = ctrl2.Left And triangle50_4.Top = ctrl2.Top Then
                                    ' Any couleur from 1 to 4 is accepted here. Any other value
                                    ' sends the tile back and re-enables it, since the snap
                                    ' disabled it, then exits without opening a window or counting
                                    ' the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle50_4.Top = triangle50_1.Top
                                        triangle50_4.Left = triangle50_1.Left
                                        triangle50_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third neighbour for the first placement. Its b-suffixed key is paired with this tile's h
        ' constant (5).
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Top - 53 = ctrl3.Top picks a tile 53 pixels higher at the same
                                ' Left. For example, with this tile at Top 153, only a placed tile
                                ' at Top 100 matches.
                                If triangle50_4.Top - 53 = ctrl3.Top And triangle50_4.Left = ctrl3.Left Then
                                    ' This side accepts only couleur 1 or 4, which is narrower
                                    ' than the d-side test (3 or 4) and the g-side test (1 to 4).
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle50_4.Top = triangle50_1.Top
                                        triangle50_4.Left = triangle50_1.Left
                                        triangle50_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard, run after the snap attempt whether or not it anchored. If a placed
        ' even-suffixed tile has exactly the same Top and Left, the drop is undone. The name test
        ' stops the tile matching itself, since triangle50_4 is inside the scanned even range and
        ' is disabled after a snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle50_4.Top = ctrl4.Top And triangle50_4.Left = ctrl4.Left And ctrl4.Name <> "triangle50_4" Then
                                ' Exiting here skips the window, the counter and the later
                                ' placement attempts. The chiffre slots already written stay set
                                ' until the next drop overwrites them.
                                triangle50_4.Enabled = True
                                triangle50_4.Top = triangle50_1.Top
                                triangle50_4.Left = triangle50_1.Left
                                triangle50_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A calculseul window opens only when the first placement anchored. The rows for the
        ' optional neighbours are filled or blanked according to trd1 and trh1.
        If trg1 = 1 Then

            ' Every successful drop creates a new calculseul instance. The reference is a local
            ' variable, so this handler keeps nothing of it after returning.
            Dim calculdr2 As New calculseul()
            calculdr2.Show()
            ' Timer2 is started and valide is set to "1" for each opened window. This handler does
            ' not read either of them afterwards.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the operator for every row: 1 gives +, 2 gives -, 3 gives x and 4
            ' gives :. For any other value, no operand or sign is written, while the "/" blanking
            ' below still applies to missing neighbours.
            If operation = 1 Then
                ' Addition keeps a fixed order: the anchor's value first, then this tile's
                ' constant.
                calculdr2.chiffre1.Text = chiffre2d
                calculdr2.chiffre2.Text = chiffre1g
                calculdr2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction and division put first whichever value compares greater with >. For
                ' example, chiffre2d = 3 against chiffre1g = 6 shows 6 then 3. Ties fall to the
                ' Else branch, which puts this tile's constant first.
                If chiffre2d > chiffre1g Then
                    calculdr2.chiffre1.Text = chiffre2d
                    calculdr2.chiffre2.Text = chiffre1g
                Else
                    calculdr2.chiffre1.Text = chiffre1g
                    calculdr2.chiffre2.Text = chiffre2d
                End If
                calculdr2.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal odds. For example, Rnd 0.73 gives 2.46, so mul is 2 and the
                ' constant goes first. Randomize reseeds from the system timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculdr2.chiffre1.Text = chiffre2d
                    calculdr2.chiffre2.Text = chiffre1g
                Else
                    calculdr2.chiffre1.Text = chiffre1g
                    calculdr2.chiffre2.Text = chiffre2d
                End If
                calculdr2.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculdr2.chiffre1.Text = chiffre2d
                    calculdr2.chiffre2.Text = chiffre1g
                Else
                    calculdr2.chiffre1.Text = chiffre1g
                    calculdr2.chiffre2.Text = chiffre2d
                End If
                calculdr2.signe1.Text = ":"
            End If
            ' The second row exists only when a right-hand neighbour matched. It pairs that
            ' neighbour's chiffre3g with this tile's chiffre1d, using the same per-operation
            ' ordering as the first row.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculdr2.chiffre3.Text = chiffre3g
                    calculdr2.chiffre4.Text = chiffre1d
                    calculdr2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculdr2.chiffre3.Text = chiffre3g
                        calculdr2.chiffre4.Text = chiffre1d
                    Else
                        calculdr2.chiffre3.Text = chiffre1d
                        calculdr2.chiffre4.Text = chiffre3g
                    End If
                    calculdr2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculdr2.chiffre3.Text = chiffre3g
                        calculdr2.chiffre4.Text = chiffre1d
                    Else
                        calculdr2.chiffre3.Text = chiffre1d
                        calculdr2.chiffre4.Text = chiffre3g
                    End If
                    calculdr2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculdr2.chiffre3.Text = chiffre3g
                        calculdr2.chiffre4.Text = chiffre1d
                    Else
                        calculdr2.chiffre3.Text = chiffre1d
                        calculdr2.chiffre4.Text = chiffre3g
                    End If
                    calculdr2.signe2.Text = ":"
                End If

            End If


            ' The third row pairs the tile above (chiffre4b) with this tile's chiffre1h, again
            ' ordered by operation.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculdr2.chiffre5.Text = chiffre4b
                    calculdr2.chiffre6.Text = chiffre1h
                    calculdr2.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculdr2.chiffre5.Text = chiffre4b
                        calculdr2.chiffre6.Text = chiffre1h
                    Else
                        calculdr2.chiffre5.Text = chiffre1h
                        calculdr2.chiffre6.Text = chiffre4b
                    End If
                    calculdr2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculdr2.chiffre5.Text = chiffre4b
                        calculdr2.chiffre6.Text = chiffre1h
                    Else
                        calculdr2.chiffre5.Text = chiffre1h
                        calculdr2.chiffre6.Text = chiffre4b
                    End If
                    calculdr2.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculdr2.chiffre5.Text = chiffre4b
                        calculdr2.chiffre6.Text = chiffre1h
                    Else
                        calculdr2.chiffre5.Text = chiffre1h
                        calculdr2.chiffre6.Text = chiffre4b
                    End If
                    calculdr2.signe3.Text = ":"
                End If
            End If

            ' A missing neighbour shows "/" in both operand boxes and in the result box, and that
            ' result box is disabled.
            If trd1 = 0 Then
                calculdr2.chiffre3.Text = "/"
                calculdr2.chiffre4.Text = "/"
                calculdr2.resultat2.Text = "/"
                calculdr2.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculdr2.chiffre5.Text = "/"
                calculdr2.chiffre6.Text = "/"
                calculdr2.resultat3.Text = "/"
                calculdr2.resultat3.Enabled = False
            End If
            ' The total box is blanked only when both optional rows are missing. With one or two
            ' extra rows it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculdr2.total.Text = "/"
                calculdr2.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each shown operand's m label receives nombrechiffre
            ' followed by " x", e.g. "10 x" for a nombrechiffre of 10. m3 to m6 are set only for
            ' rows that exist, so blanked rows keep their initial text.
            If chiffremultiple = 1 Then
                calculdr2.m1.Text = nombrechiffre & " x"
                calculdr2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then

                    calculdr2.m3.Text = nombrechiffre & " x"
                    calculdr2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then

                    calculdr2.m5.Text = nombrechiffre & " x"
                    calculdr2.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ' Second placement attempt, tried only when no candidate was within range for the first.
        ' The tile is anchored immediately to the left of a placed tile, so its d constant (2)
        ' touches the anchor, and the extra neighbours are looked for on the left and above.
        If trg1 = 0 Then


            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ((ctrl.Enabled = False) And triangle50_4.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10-pixel window, now centred 30 pixels left of the
                                ' candidate: a candidate at Left 200 accepts Left 160 to 180.
                                If (triangle50_4.Top - ctrl.Top <= 10 And triangle50_4.Top - ctrl.Top >= -10 And (triangle50_4.Left - (ctrl.Left - 30) <= 10) And triangle50_4.Left - (ctrl.Left - 30) >= -10) Then
                                    ' The anchor's g side accepts couleur 1 to 4, and its value
                                    ' goes to chiffre2g.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle50_4.Top = ctrl.Top
                                        triangle50_4.Left = ctrl.Left - 30
                                        triangle50_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this placement, and this
                                        ' handler never clears it.
                                        gauche = 1
                                    Else
                                        triangle50_4.Top = triangle50_1.Top
                                        triangle50_4.Left = triangle50_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The second neighbour here sits exactly 30 pixels to the left. Its d key must have
            ' couleur 3 or 4, and its value is paired with this tile's g constant (6).
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle50_4.Left - 30 = ctrl2.Left And triangle50_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle50_4.Top = triangle50_1.Top
                                            triangle50_4.Left = triangle50_1.Left
                                            triangle50_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The tile above is checked exactly as in the first placement and writes the same
            ' chiffre4b slot, which is paired with chiffre1h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle50_4.Top - 53 = ctrl3.Top And triangle50_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle50_4.Top = triangle50_1.Top
                                            triangle50_4.Left = triangle50_1.Left
                                            triangle50_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard as after the first attempt. It runs even when this attempt found
            ' no anchor, and in that case the tile is still at its drop position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle50_4.Top = ctrl4.Top And triangle50_4.Left = ctrl4.Left And ctrl4.Name <> "triangle50_4" Then
                                    triangle50_4.Enabled = True
                                    triangle50_4.Top = triangle50_1.Top
                                    triangle50_4.Left = triangle50_1.Left
                                    triangle50_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for the second placement. The first row pairs chiffre2g with chiffre1d, the
            ' second row chiffre3d with chiffre1g, and the third row chiffre4b with chiffre1h.
            If trg2 = 1 Then

                Dim calculdr2 As New calculseul()
                calculdr2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculdr2.chiffre1.Text = chiffre2g
                    calculdr2.chiffre2.Text = chiffre1d
                    calculdr2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2g 5 against chiffre1d 2 shows 5 first, then 2.
                    If chiffre2g > chiffre1d Then
                        calculdr2.chiffre1.Text = chiffre2g
                        calculdr2.chiffre2.Text = chiffre1d
                    Else
                        calculdr2.chiffre1.Text = chiffre1d
                        calculdr2.chiffre2.Text = chiffre2g
                    End If
                    calculdr2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculdr2.chiffre1.Text = chiffre2g
                        calculdr2.chiffre2.Text = chiffre1d
                    Else
                        calculdr2.chiffre1.Text = chiffre1d
                        calculdr2.chiffre2.Text = chiffre2g
                    End If
                    calculdr2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculdr2.chiffre1.Text = chiffre2g
                        calculdr2.chiffre2.Text = chiffre1d
                    Else
                        calculdr2.chiffre1.Text = chiffre1d
                        calculdr2.chiffre2.Text = chiffre2g
                    End If
                    calculdr2.signe1.Text = ":"
                End If


                If trd2 = 1 Then

                    If operation = 1 Then
                        calculdr2.chiffre3.Text = chiffre3d
                        calculdr2.chiffre4.Text = chiffre1g
                        calculdr2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculdr2.chiffre3.Text = chiffre3d
                            calculdr2.chiffre4.Text = chiffre1g
                        Else
                            calculdr2.chiffre3.Text = chiffre1g
                            calculdr2.chiffre4.Text = chiffre3d
                        End If
                        calculdr2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculdr2.chiffre3.Text = chiffre3d
                            calculdr2.chiffre4.Text = chiffre1g
                        Else
                            calculdr2.chiffre3.Text = chiffre1g
                            calculdr2.chiffre4.Text = chiffre3d
                        End If
                        calculdr2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculdr2.chiffre3.Text = chiffre3d
                            calculdr2.chiffre4.Text = chiffre1g
                        Else
                            calculdr2.chiffre3.Text = chiffre1g
                            calculdr2.chiffre4.Text = chiffre3d
                        End If
                        calculdr2.signe2.Text = ":"
                    End If

                End If


                If trh2 = 1 Then
                    If operation = 1 Then
                        calculdr2.chiffre5.Text = chiffre4b
                        calculdr2.chiffre6.Text = chiffre1h
                        calculdr2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculdr2.chiffre5.Text = chiffre4b
                            calculdr2.chiffre6.Text = chiffre1h
                        Else
                            calculdr2.chiffre5.Text = chiffre1h
                            calculdr2.chiffre6.Text = chiffre4b
                        End If
                        calculdr2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculdr2.chiffre5.Text = chiffre4b
                            calculdr2.chiffre6.Text = chiffre1h
                        Else
                            calculdr2.chiffre5.Text = chiffre1h
                            calculdr2.chiffre6.Text = chiffre4b
                        End If
                        calculdr2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculdr2.chiffre5.Text = chiffre4b
                            calculdr2.chiffre6.Text = chiffre1h
                        Else
                            calculdr2.chiffre5.Text = chiffre1h
                            calculdr2.chiffre6.Text = chiffre4b
                        End If
                        calculdr2.signe3.Text = ":"
                    End If
                End If

                ' Blanking and the total rule follow trd2 and trh2 in the same way as the first
                ' window uses trd1 and trh1.
                If trd2 = 0 Then
                    calculdr2.chiffre3.Text = "/"
                    calculdr2.chiffre4.Text = "/"
                    calculdr2.resultat2.Text = "/"
                    calculdr2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculdr2.chiffre5.Text = "/"
                    calculdr2.chiffre6.Text = "/"
                    calculdr2.resultat3.Text = "/"
                    calculdr2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculdr2.total.Text = "/"
                    calculdr2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculdr2.m1.Text = nombrechiffre & " x"
                    calculdr2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculdr2.m3.Text = nombrechiffre & " x"
                        calculdr2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculdr2.m5.Text = nombrechiffre & " x"
                        calculdr2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Third placement attempt, run only when neither side placement anchored. The tile sits 53
        ' pixels below a placed tile, pairing the anchor's b key with this tile's h constant (5),
        ' and its extra neighbours are looked for 30 pixels to the left and right.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ((ctrl.Enabled = False) And triangle50_4.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred 53 pixels below the candidate's Top, at
                                ' the same Left. A candidate at Top 100, Left 200 accepts Top 143
                                ' to 163 and Left 190 to 210.
                                If triangle50_4.Top - ctrl.Top - 53 <= 10 And triangle50_4.Top - ctrl.Top - 53 >= -10 And (triangle50_4.Left - ctrl.Left <= 10) And triangle50_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snapping to Top + 53 uses the same row offset that the
                                        ' above-neighbour tests of the other two placements use.
                                        triangle50_4.Top = ctrl.Top + 53
                                        triangle50_4.Left = ctrl.Left
                                        triangle50_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle50_4.Top = triangle50_1.Top
                                        triangle50_4.Left = triangle50_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left neighbour: exactly 30 pixels to the left, d key with couleur 3 or 4. Its value
            ' is stored as chiffre3d and paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle50_4.Left - 30 = ctrl2.Left And triangle50_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle50_4.Top = triangle50_1.Top
                                            triangle50_4.Left = triangle50_1.Left
                                            triangle50_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right neighbour: exactly 30 pixels to the right, g key with couleur 1 to 4. Unlike
            ' the other placements, its value goes into chiffre4g and is flagged by trh3, so the
            ' third row here pairs it with chiffre1d rather than chiffre1h.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle50_4.Left + 30 = ctrl3.Left And triangle50_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle50_4.Top = triangle50_1.Top
                                            triangle50_4.Left = triangle50_1.Left
                                            triangle50_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap guard for the third placement, with the same exact-position rule as before.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle50_4.Top = ctrl4.Top And triangle50_4.Left = ctrl4.Left And ctrl4.Name <> "triangle50_4" Then
                                    triangle50_4.Enabled = True
                                    triangle50_4.Top = triangle50_1.Top
                                    triangle50_4.Left = triangle50_1.Left
                                    triangle50_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for the third placement. The first row pairs chiffre2b with chiffre1h, the
            ' second row chiffre3d with chiffre1g, and the third row chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim calculdr2 As New calculseul()
                calculdr2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculdr2.chiffre1.Text = chiffre2b
                    calculdr2.chiffre2.Text = chiffre1h
                    calculdr2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2b 7 against chiffre1h 5 shows 7 - 5.
                    If chiffre2b > chiffre1h Then
                        calculdr2.chiffre1.Text = chiffre2b
                        calculdr2.chiffre2.Text = chiffre1h
                    Else
                        calculdr2.chiffre1.Text = chiffre1h
                        calculdr2.chiffre2.Text = chiffre2b
                    End If
                    calculdr2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculdr2.chiffre1.Text = chiffre2b
                        calculdr2.chiffre2.Text = chiffre1h
                    Else
                        calculdr2.chiffre1.Text = chiffre1h
                        calculdr2.chiffre2.Text = chiffre2b
                    End If
                    calculdr2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculdr2.chiffre1.Text = chiffre2b
                        calculdr2.chiffre2.Text = chiffre1h
                    Else
                        calculdr2.chiffre1.Text = chiffre1h
                        calculdr2.chiffre2.Text = chiffre2b
                    End If
                    calculdr2.signe1.Text = ":"
                End If

                If trd3 = 1 Then

                    If operation = 1 Then
                        calculdr2.chiffre3.Text = chiffre3d
                        calculdr2.chiffre4.Text = chiffre1g
                        calculdr2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculdr2.chiffre3.Text = chiffre3d
                            calculdr2.chiffre4.Text = chiffre1g
                        Else
                            calculdr2.chiffre3.Text = chiffre1g
                            calculdr2.chiffre4.Text = chiffre3d
                        End If
                        calculdr2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculdr2.chiffre3.Text = chiffre3d
                            calculdr2.chiffre4.Text = chiffre1g
                        Else
                            calculdr2.chiffre3.Text = chiffre1g
                            calculdr2.chiffre4.Text = chiffre3d
                        End If
                        calculdr2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculdr2.chiffre3.Text = chiffre3d
                            calculdr2.chiffre4.Text = chiffre1g
                        Else
                            calculdr2.chiffre3.Text = chiffre1g
                            calculdr2.chiffre4.Text = chiffre3d
                        End If
                        calculdr2.signe2.Text = ":"
                    End If
                End If


                If trh3 = 1 Then


                    If operation = 1 Then
                        calculdr2.chiffre5.Text = chiffre4g
                        calculdr2.chiffre6.Text = chiffre1d
                        calculdr2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            calculdr2.chiffre5.Text = chiffre4g
                            calculdr2.chiffre6.Text = chiffre1d
                        Else
                            calculdr2.chiffre5.Text = chiffre1d
                            calculdr2.chiffre6.Text = chiffre4g
                        End If
                        calculdr2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculdr2.chiffre5.Text = chiffre4g
                            calculdr2.chiffre6.Text = chiffre1d
                        Else
                            calculdr2.chiffre5.Text = chiffre1d
                            calculdr2.chiffre6.Text = chiffre4g
                        End If
                        calculdr2.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            calculdr2.chiffre5.Text = chiffre4g
                            calculdr2.chiffre6.Text = chiffre1d
                        Else
                            calculdr2.chiffre5.Text = chiffre1d
                            calculdr2.chiffre6.Text = chiffre4g
                        End If
                        calculdr2.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then
                    calculdr2.chiffre3.Text = "/"
                    calculdr2.chiffre4.Text = "/"
                    calculdr2.resultat2.Text = "/"
                    calculdr2.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculdr2.chiffre5.Text = "/"
                    calculdr2.chiffre6.Text = "/"
                    calculdr2.resultat3.Text = "/"
                    calculdr2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculdr2.total.Text = "/"
                    calculdr2.total.Enabled = False
                End If
                ' The label rule is the same as in the other windows, here keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    calculdr2.m1.Text = nombrechiffre & " x"
                    calculdr2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculdr2.m3.Text = nombrechiffre & " x"
                        calculdr2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculdr2.m5.Text = nombrechiffre & " x"
                        calculdr2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If


        ' When no attempt anchored, the tile returns to triangle50_1's position. Rejections and
        ' overlaps have already exited, so this runs only when no candidate was within snap range
        ' or the height condition failed.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle50_4.Top = triangle50_1.Top
            triangle50_4.Left = triangle50_1.Left
        End If
        ' Each successful placement adds one to compteurtriangle and shows the new count in
        ' compteur. Rejected drops exit before reaching this, so they are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
