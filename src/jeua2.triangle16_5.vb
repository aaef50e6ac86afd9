' Reacts to the release of tile triangle16_5 on the board in Panel1 and turns an accepted
' placement into an arithmetic exercise. It tries three ways to attach the tile, each only if the
' earlier ones found no anchor: to the right of a placed tile, to the left of one, or on top of
' one. Each way snaps the tile into place, then checks the touching edges of neighbours through
' couleur_triangle and reads their numbers through chiffrage, sending the tile back to
' triangle16_2's position on any mismatch or overlap. Only once all checks for that way pass does
' it open a single calculseul window, filled according to operation and chiffremultiple, and add
' one to the counter. Every exchange with the helpers goes through shared variables: couleur1 and
' chiffre are set right before each call, and couleur, chiffred, chiffreg or chiffreh are read
' right after.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Handles the release of tile triangle16_5. A right click swaps it for triangle16_6. Otherwise
    ''' the handler tries to attach the tile beside a placed tile, checks edge colours, opens one
    ''' exercise window per accepted drop and counts it.
    ''' </summary>
    Private Sub triangle16_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle16_5.MouseUpEvent
        ' Button code 2 is the right button. After the swap, the handler ends without running the
        ' placement checks below.
        If e.button = 2 Then
            triangle16_5.Visible = False
            triangle16_6.Visible = True
            ' Raising triangle16_6 in the z-order keeps it drawn over any control that overlaps
            ' the same area of the panel.
            triangle16_6.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; any button code other than 1 or 2 leaves it
        ' unchanged but still runs every placement check below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are shared variables, not locals, so they are reset on every drop.
        ' Otherwise values from the previous drop would open a window or fill rows here. Digit 1,
        ' 2 or 3 names the attachment group; g marks the anchor found, d a side neighbour, h the
        ' neighbour below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are the edge numbers of this tile: 8 on its left edge (g), 5 on its right edge (d)
        ' and 2 on its bottom edge (b). Each exercise row pairs one of them with the number read
        ' from the touching edge of a neighbour.
        chiffre1g = 8
        chiffre1d = 5
        chiffre1b = 2

        'dans les triangles ronds
        For a = 1 To 61
            ' Candidate names run from triangle1_2 to triangle61_6 with even suffixes only. Each
            ' name is looked up by walking all of Panel1.Controls, so a pass makes 183 scans of
            ' the panel, and a name with no control simply matches nothing.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled tile counts as already placed. The height test keeps only
                        ' tiles whose top lies more than one tile height above socle1's top, so
                        ' tiles lower down are never used as anchors; the neighbour loops below do
                        ' not apply this test.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 skips the eight letters of "triangle", so
                            ' triangle7_4 gives coul7_4d. The trailing letter names the edge of
                            ' the anchor being asked about, here its right edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The colour is fetched for every disabled candidate above the height
                            ' limit, even one far from the drop spot; only the position test below
                            ' decides whether it matters.
                            couleur_triangle()
                            ' The drop must lie within 10 pixels, in both directions, of the slot
                            ' just right of the anchor (anchor.Left + 30, same Top). Example:
                            ' anchor at Left 200, Top 100, drop at Left 236, Top 95 gives 236 -
                            ' 230 = 6 and 95 - 100 = -5, both in range, so the tile snaps to Left
                            ' 230, Top 100.
                            If triangle16_5.Top - ctrl.Top <= 10 And triangle16_5.Top - ctrl.Top >= -10 And triangle16_5.Left - (ctrl.Left + 30) <= 10 And triangle16_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 3 and 4 accept a match on the anchor's right
                                ' edge. Any other code sends the tile back and ends the handler,
                                ' so no window opens and nothing is counted.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' The number chiffrage leaves in chiffred is copied at once
                                    ' into chiffre2d, because the later chiffrage calls for
                                    ' neighbours reuse the same shared outputs.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters because the neighbour
                                    ' tests below compare positions with strict equality, with no
                                    ' tolerance.
                                    triangle16_5.Top = ctrl.Top
                                    triangle16_5.Left = ctrl.Left + 30
                                    ' Disabling the tile gives it the same mark the anchor search
                                    ' looks for, so later drops of other tiles can attach to this
                                    ' one.
                                    triangle16_5.Enabled = False
                                    trg1 = 1

                                Else
                                    ' triangle16_2's position serves as the return spot for this
                                    ' tile throughout the handler.
                                    triangle16_5.Top = triangle16_2.Top
                                    triangle16_5.Left = triangle16_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If


                Next


            Next
        Next


        ' With the tile snapped, a right-hand neighbour must sit exactly 30 pixels further right
        ' on the same row; a tile even one pixel off is ignored.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle16_5.Left + 30 = ctrl2.Left And triangle16_5.Top = ctrl2.Top Then
                                    ' The neighbour's left edge must carry colour code 1 or 4. On
                                    ' a mismatch the whole drop is refused, even though the anchor
                                    ' matched: the tile goes back and is re-enabled so it can be
                                    ' dragged again.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g holds the neighbour's left-edge number, which
                                        ' row 2 of the window pairs with this tile's right-edge
                                        ' number 5.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle16_5.Top = triangle16_2.Top
                                        triangle16_5.Left = triangle16_2.Left
                                        triangle16_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next
        End If


        ' The tile below must sit exactly 53 pixels lower in the same column. Its top edge (h)
        ' must be colour 2 or 4, and its number goes into chiffre4h for row 3, against this tile's
        ' bottom number 2.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle16_5.Top + 53 = ctrl3.Top And triangle16_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else

                                        triangle16_5.Top = triangle16_2.Top
                                        triangle16_5.Left = triangle16_2.Left
                                        triangle16_5.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next

                Next

            Next
        End If

        ' Overlap check over odd-suffixed names (_1, _3, _5). If a placed tile has exactly this
        ' Top and Left, the drop is refused. It runs even when trg1 is 0, so an overlap at the raw
        ' drop spot sends the tile back before groups 2 and 3 are tried.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test leaves out this tile itself. Its own name is
                            ' triangle16_5, which lies in the odd range, and once disabled it
                            ' would otherwise always match its own position.
                            If triangle16_5.Top = ctrl4.Top And triangle16_5.Left = ctrl4.Left And ctrl4.Name <> "triangle16_5" Then
                                triangle16_5.Enabled = True
                                triangle16_5.Top = triangle16_2.Top
                                triangle16_5.Left = triangle16_2.Left
                                triangle16_5.Enabled = True
                                Exit Sub

                            End If

                        End If
                    End If

                Next

            Next
        Next


        'ici j'extrais les triangles gauches du grpes 1
        If trg1 = 1 Then
            ' All checks for group 1 finish before this point, so a refusal never leaves a
            ' half-filled window open. The window's three rows hold the anchor pair, the
            ' right-neighbour pair and the lower-neighbour pair.
            Dim calcul As New calculseul
            calcul.Show()
            ' operation 1 is addition: the anchor's right-edge number is written first, then this
            ' tile's left number 8.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the result is never negative.
                ' Example: chiffre2d 3 against chiffre1g 8 shows 8 - 3. On a tie the Else branch
                ' runs and shows the two equal numbers.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Because Rnd returns a value in [0, 1), Int(2 * Rnd() + 1) is either 1 or 2. It
                ' picks at random which factor is written first; the product is the same either
                ' way.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, so the dividend is never smaller
                ' than the divisor.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 is filled only if the right-hand neighbour matched; it pairs that neighbour's
            ' left number with this tile's right number 5.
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
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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
            ' Row 3 is filled only if the tile below matched; it pairs that tile's top number with
            ' this tile's bottom number 2.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If
            ' An unused row shows "/" in both operands and its answer box, and the box is disabled
            ' so no answer can be typed there.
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
            ' With neither extra row there is only one result, so the total box is blanked and
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a filled row gets the nombrechiffre
            ' value followed by " x" in front. Labels of rows marked "/" are left as they are.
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
        'J'extrait les triangles de gauche du grp 2
        If trg1 = 0 Then
            ' Group 2 runs only when group 1 found no anchor. The tile goes 30 pixels left of a
            ' placed anchor, so the anchor's left edge (g) is checked and its number is paired
            ' with this tile's right number 5.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: anchor at Left 200, Top 100, drop at Left 165, Top 104
                                ' gives 165 - 170 = -5 and 104 - 100 = 4, both within 10, so the
                                ' tile snaps to Left 170, Top 100.
                                If triangle16_5.Top - ctrl.Top <= 10 And triangle16_5.Top - ctrl.Top >= -10 And triangle16_5.Left - (ctrl.Left - 30) <= 10 And triangle16_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle16_5.Top = ctrl.Top
                                        triangle16_5.Left = ctrl.Left - 30
                                        triangle16_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch and is not read
                                        ' anywhere in this handler.
                                        gauche = 1

                                    Else

                                        triangle16_5.Top = triangle16_2.Top
                                        triangle16_5.Left = triangle16_2.Left

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If


                    Next


                Next
            Next
            ' The other side is now the left: a tile exactly 30 pixels further left on the same
            ' row must show colour 3 or 4 on its right edge. Its number goes into chiffre3d, which
            ' row 2 pairs with this tile's left number 8.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle16_5.Left - 30 = ctrl2.Left And triangle16_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle16_5.Top = triangle16_2.Top
                                            triangle16_5.Left = triangle16_2.Left
                                            triangle16_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If
            ' The check for the tile below is the same as in group 1; it fills chiffre4h and trh2
            ' for row 3.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle16_5.Top + 53 = ctrl3.Top And triangle16_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle16_5.Top = triangle16_2.Top
                                            triangle16_5.Left = triangle16_2.Left
                                            triangle16_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next

                Next

            End If


            ' The overlap check is repeated here because the tile may have been snapped to a new
            ' spot in this group.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle16_5.Top = ctrl4.Top And triangle16_5.Left = ctrl4.Left And ctrl4.Name <> "triangle16_5" Then
                                    triangle16_5.Enabled = True
                                    triangle16_5.Top = triangle16_2.Top
                                    triangle16_5.Left = triangle16_2.Left
                                    triangle16_5.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If

                    Next

                Next
            Next


            ' This window is opened only after all group 2 checks have passed. Row 1 pairs the
            ' anchor's left number chiffre2g with this tile's right number 5.
            If trg2 = 1 Then
                Dim calcul_rectangle2 As New calculseul
                calcul_rectangle2.Show()
                If operation = 1 Then
                    calcul_rectangle2.chiffre1.Text = chiffre2g
                    calcul_rectangle2.chiffre2.Text = chiffre1d
                    calcul_rectangle2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g 9 against chiffre1d 5 shows 9 - 5 or 9 : 5; with
                    ' chiffre2g 2 the order flips to 5 - 2.
                    If chiffre2g > chiffre1d Then
                        calcul_rectangle2.chiffre1.Text = chiffre2g
                        calcul_rectangle2.chiffre2.Text = chiffre1d
                    Else
                        calcul_rectangle2.chiffre1.Text = chiffre1d
                        calcul_rectangle2.chiffre2.Text = chiffre2g
                    End If
                    calcul_rectangle2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul_rectangle2.chiffre1.Text = chiffre2g
                        calcul_rectangle2.chiffre2.Text = chiffre1d
                    Else
                        calcul_rectangle2.chiffre1.Text = chiffre1d
                        calcul_rectangle2.chiffre2.Text = chiffre2g
                    End If
                    calcul_rectangle2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul_rectangle2.chiffre1.Text = chiffre2g
                        calcul_rectangle2.chiffre2.Text = chiffre1d
                    Else
                        calcul_rectangle2.chiffre1.Text = chiffre1d
                        calcul_rectangle2.chiffre2.Text = chiffre2g
                    End If
                    calcul_rectangle2.signe1.Text = ":"
                End If


                ' Row 2 pairs the left neighbour's right-edge number chiffre3d with this tile's
                ' left number 8.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul_rectangle2.chiffre3.Text = chiffre3d
                        calcul_rectangle2.chiffre4.Text = chiffre1g
                        calcul_rectangle2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_rectangle2.chiffre3.Text = chiffre3d
                            calcul_rectangle2.chiffre4.Text = chiffre1g
                        Else
                            calcul_rectangle2.chiffre3.Text = chiffre1g
                            calcul_rectangle2.chiffre4.Text = chiffre3d
                        End If
                        calcul_rectangle2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul_rectangle2.chiffre3.Text = chiffre3d
                            calcul_rectangle2.chiffre4.Text = chiffre1g
                        Else
                            calcul_rectangle2.chiffre3.Text = chiffre1g
                            calcul_rectangle2.chiffre4.Text = chiffre3d
                        End If
                        calcul_rectangle2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_rectangle2.chiffre3.Text = chiffre3d
                            calcul_rectangle2.chiffre4.Text = chiffre1g
                        Else
                            calcul_rectangle2.chiffre3.Text = chiffre1g
                            calcul_rectangle2.chiffre4.Text = chiffre3d
                        End If
                        calcul_rectangle2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only if the tile below matched, using chiffre4h against the
                ' bottom number 2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul_rectangle2.chiffre5.Text = chiffre4h
                        calcul_rectangle2.chiffre6.Text = chiffre1b
                        calcul_rectangle2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul_rectangle2.chiffre5.Text = chiffre4h
                            calcul_rectangle2.chiffre6.Text = chiffre1b
                        Else
                            calcul_rectangle2.chiffre5.Text = chiffre1b
                            calcul_rectangle2.chiffre6.Text = chiffre4h
                        End If
                        calcul_rectangle2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul_rectangle2.chiffre5.Text = chiffre4h
                            calcul_rectangle2.chiffre6.Text = chiffre1b
                        Else
                            calcul_rectangle2.chiffre5.Text = chiffre1b
                            calcul_rectangle2.chiffre6.Text = chiffre4h
                        End If
                        calcul_rectangle2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul_rectangle2.chiffre5.Text = chiffre4h
                            calcul_rectangle2.chiffre6.Text = chiffre1b
                        Else
                            calcul_rectangle2.chiffre5.Text = chiffre1b
                            calcul_rectangle2.chiffre6.Text = chiffre4h
                        End If
                        calcul_rectangle2.signe3.Text = ":"
                    End If
                End If
                ' Blanking follows the same rule as in group 1: a row whose neighbour was not
                ' matched shows "/" and cannot take an answer.
                If trd2 = 0 Then
                    calcul_rectangle2.chiffre3.Text = "/"
                    calcul_rectangle2.chiffre4.Text = "/"
                    calcul_rectangle2.resultat2.Text = "/"
                    calcul_rectangle2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul_rectangle2.chiffre5.Text = "/"
                    calcul_rectangle2.chiffre6.Text = "/"
                    calcul_rectangle2.resultat3.Text = "/"
                    calcul_rectangle2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul_rectangle2.total.Text = "/"
                    calcul_rectangle2.total.Enabled = False
                End If
                ' The m labels are prefixed only for rows that are actually filled in group 2.
                If chiffremultiple = 1 Then
                    calcul_rectangle2.m1.Text = nombrechiffre & " x"
                    calcul_rectangle2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul_rectangle2.m3.Text = nombrechiffre & " x"
                        calcul_rectangle2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul_rectangle2.m5.Text = nombrechiffre & " x"
                        calcul_rectangle2.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' Group 3 is tried only when neither side attachment worked. The tile is placed on top of
        ' a placed anchor, at anchor.Top - 53 with the same Left, so the anchor's top edge (h) is
        ' checked against colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: anchor at Top 300, Left 200, drop at Top 250, Left 205
                                ' gives 250 - 300 + 53 = 3 and 205 - 200 = 5, both within 10, so
                                ' the tile snaps to Top 247, Left 200.
                                If triangle16_5.Top - ctrl.Top + 53 <= 10 And triangle16_5.Top - ctrl.Top + 53 >= -10 And triangle16_5.Left - ctrl.Left <= 10 And triangle16_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h holds the anchor's number, which row 1 pairs
                                        ' with this tile's bottom number 2.
                                        chiffre2h = chiffreh
                                        triangle16_5.Top = ctrl.Top - 53
                                        triangle16_5.Left = ctrl.Left
                                        triangle16_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle16_5.Top = triangle16_2.Top
                                        triangle16_5.Left = triangle16_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If


                    Next


                Next
            Next
            ' A tile exactly 30 pixels further left on the same row must show colour 3 or 4 on its
            ' right edge. Its number goes into chiffre3d, the operand row 2 uses.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle16_5.Left - 30 = ctrl2.Left And triangle16_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle16_5.Top = triangle16_2.Top
                                            triangle16_5.Left = triangle16_2.Left
                                            triangle16_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If
            ' A tile at Left + 30 on the same row is also checked, on its left edge against codes
            ' 1 or 4. A mismatch refuses the drop; a match sets the same trd3 flag as the left
            ' neighbour.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle16_5.Left + 30 = ctrl3.Left And triangle16_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle16_5.Top = triangle16_2.Top
                                            triangle16_5.Left = triangle16_2.Left
                                            triangle16_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next

                Next

            End If

            ' The overlap check is run once more at the spot chosen by group 3 before the window
            ' can open.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle16_5.Top = ctrl4.Top And triangle16_5.Left = ctrl4.Left And ctrl4.Name <> "triangle16_5" Then
                                    triangle16_5.Enabled = True
                                    triangle16_5.Top = triangle16_2.Top
                                    triangle16_5.Left = triangle16_2.Left
                                    triangle16_5.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If

                    Next

                Next
            Next


            ' Row 1 pairs the anchor's number chiffre2h with this tile's bottom number 2. Row 2
            ' pairs chiffre3d with the left number 8.
            If trg3 = 1 Then
                Dim calcul_rectangle3 As New calculseul
                calcul_rectangle3.Show()
                If operation = 1 Then
                    calcul_rectangle3.chiffre1.Text = chiffre2h
                    calcul_rectangle3.chiffre2.Text = chiffre1b
                    calcul_rectangle3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul_rectangle3.chiffre1.Text = chiffre2h
                        calcul_rectangle3.chiffre2.Text = chiffre1b
                    Else
                        calcul_rectangle3.chiffre1.Text = chiffre1b
                        calcul_rectangle3.chiffre2.Text = chiffre2h
                    End If
                    calcul_rectangle3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul_rectangle3.chiffre1.Text = chiffre2h
                        calcul_rectangle3.chiffre2.Text = chiffre1b
                    Else
                        calcul_rectangle3.chiffre1.Text = chiffre1b
                        calcul_rectangle3.chiffre2.Text = chiffre2h
                    End If
                    calcul_rectangle3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul_rectangle3.chiffre1.Text = chiffre2h
                        calcul_rectangle3.chiffre2.Text = chiffre1b
                    Else
                        calcul_rectangle3.chiffre1.Text = chiffre1b
                        calcul_rectangle3.chiffre2.Text = chiffre2h
                    End If
                    calcul_rectangle3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul_rectangle3.chiffre3.Text = chiffre3d
                        calcul_rectangle3.chiffre4.Text = chiffre1g
                        calcul_rectangle3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_rectangle3.chiffre3.Text = chiffre3d
                            calcul_rectangle3.chiffre4.Text = chiffre1g
                        Else
                            calcul_rectangle3.chiffre3.Text = chiffre1g
                            calcul_rectangle3.chiffre4.Text = chiffre3d
                        End If
                        calcul_rectangle3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul_rectangle3.chiffre3.Text = chiffre3d
                            calcul_rectangle3.chiffre4.Text = chiffre1g
                        Else
                            calcul_rectangle3.chiffre3.Text = chiffre1g
                            calcul_rectangle3.chiffre4.Text = chiffre3d
                        End If
                        calcul_rectangle3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_rectangle3.chiffre3.Text = chiffre3d
                            calcul_rectangle3.chiffre4.Text = chiffre1g
                        Else
                            calcul_rectangle3.chiffre3.Text = chiffre1g
                            calcul_rectangle3.chiffre4.Text = chiffre3d
                        End If
                        calcul_rectangle3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul_rectangle3.chiffre5.Text = chiffre4h
                        calcul_rectangle3.chiffre6.Text = chiffre1b
                        calcul_rectangle3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul_rectangle3.chiffre5.Text = chiffre4h
                            calcul_rectangle3.chiffre6.Text = chiffre1b
                        Else
                            calcul_rectangle3.chiffre5.Text = chiffre1b
                            calcul_rectangle3.chiffre6.Text = chiffre4h
                        End If
                        calcul_rectangle3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul_rectangle3.chiffre5.Text = chiffre4h
                            calcul_rectangle3.chiffre6.Text = chiffre1b
                        Else
                            calcul_rectangle3.chiffre5.Text = chiffre1b
                            calcul_rectangle3.chiffre6.Text = chiffre4h
                        End If
                        calcul_rectangle3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul_rectangle3.chiffre5.Text = chiffre4h
                            calcul_rectangle3.chiffre6.Text = chiffre1b
                        Else
                            calcul_rectangle3.chiffre5.Text = chiffre1b
                            calcul_rectangle3.chiffre6.Text = chiffre4h
                        End If
                        calcul_rectangle3.signe3.Text = ":"

                    End If

                End If
                ' Rows whose flag is still 0 are blanked and their answer boxes disabled, as in
                ' the other groups.
                If trd3 = 0 Then
                    calcul_rectangle3.chiffre3.Text = "/"
                    calcul_rectangle3.chiffre4.Text = "/"
                    calcul_rectangle3.resultat2.Text = "/"
                    calcul_rectangle3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul_rectangle3.chiffre5.Text = "/"
                    calcul_rectangle3.chiffre6.Text = "/"
                    calcul_rectangle3.resultat3.Text = "/"
                    calcul_rectangle3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul_rectangle3.total.Text = "/"
                    calcul_rectangle3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul_rectangle3.m1.Text = nombrechiffre & " x"
                    calcul_rectangle3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul_rectangle3.m3.Text = nombrechiffre & " x"
                        calcul_rectangle3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then

                        calcul_rectangle3.m5.Text = nombrechiffre & " x"
                        calcul_rectangle3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' The three groups exclude each other, so at most one window opens per drop and the
        ' counter rises by at most one. compteur shows the running total kept in compteurtriangle.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' When no group found an anchor, the tile returns to triangle16_2's spot. Enabled is not
        ' touched, since nothing disabled the tile on this path, so it can still be dragged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle16_5.Top = triangle16_2.Top
            triangle16_5.Left = triangle16_2.Left
        End If
    End Sub
End Class
