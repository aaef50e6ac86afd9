' Handles the mouse release on tile triangle8_3 in Panel1. It tries to snap the tile against a
' fixed even-suffixed tile, checks that the touching sides carry accepted colours, and opens a
' calculseul window with one arithmetic row per matched side. Three placement attempts run in
' order, and each later one runs only when the earlier ones did not snap: right of an anchor
' (trg1), left of it (trg2), then above it (trg3). Colours come from couleur_triangle (reads
' couleur1, result read from couleur) and side values from chiffrage (reads chiffre, results read
' from chiffred, chiffreg or chiffreh), so each call must follow its input assignment. A colour
' mismatch or an exact overlap with a fixed odd-suffixed tile sends the tile back onto triangle8_2
' and ends the handler; a successful snap disables the tile and raises compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every mouse release on the tile comes here. The button value decides the path: 2 swaps the
    ''' tile and leaves at once, and every other value runs the placement attempts below.
    ''' </summary>
    Private Sub triangle8_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle8_3.MouseUpEvent
        ' A right-button release hides this tile and shows triangle8_4 in its place. The placement
        ' checks below do not run on triangle8_3.
        If e.button = 2 Then

            triangle8_3.Visible = False
            triangle8_4.Visible = True
            ' BringToFront raises triangle8_4 to the top of its parent's z-order, so the swapped
            ' tile is drawn above any tiles it overlaps.
            triangle8_4.BringToFront()
            Exit Sub

        End If
        If e.button = 1 Then
            ' Only a left-button release (1) clears _mouseDown; a button value other than 1 or 2
            ' still reaches the placement code with _mouseDown unchanged.
            _mouseDown = False
        End If

        ' The nine flags are fields, so they are reset on every release. trg1 to trg3 record which
        ' placement attempt snapped the tile, and trd and trh with the same digit record whether
        ' that attempt's second and third neighbour checks matched. Stale values would open rows
        ' or block later attempts.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own g, d and b values. Each result row pairs one of them with the
        ' value chiffrage reads from a neighbour's touching side; for example, an anchor on the
        ' left pairs its d value with chiffre1g = 7.
        chiffre1g = 7
        chiffre1d = 1
        chiffre1b = 2


        ' First attempt. The loops build the names triangle1_2 to triangle61_6 with suffixes 2, 4
        ' and 6 only, and look for a fixed anchor among them. Each name is found by walking all of
        ' Panel1.Controls, so one scan costs 183 passes over the controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' A name with no matching control is simply skipped, because no control passes the
                ' Name test below.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A tile counts as fixed only when it is disabled. It must also sit higher
                        ' than socle1.Top minus one tile height (triangle1_1.Height), so disabled
                        ' tiles lower down are not used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle".
                            ' triangle12_4 therefore gives couleur1 = "coul12_4d", and
                            ' couleur_triangle turns that into the couleur value tested below.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()


                            ' This is a window of plus or minus 10 pixels around the slot right of
                            ' the anchor (anchor Left + 30, same Top). Example: anchor at Top 100,
                            ' Left 100 and drop at Top 105, Left 138 give 105 - 100 = 5 and 138 -
                            ' 130 = 8, both inside, so the tile snaps to Top 100, Left 130.
                            If triangle8_3.Top - ctrl.Top <= 10 And triangle8_3.Top - ctrl.Top >= -10 And _
                              triangle8_3.Left - (ctrl.Left + 30) <= 10 And triangle8_3.Left - (ctrl.Left + 30) >= -10 _
                              Then
                                ' Colour 1 or 4 accepts the join against the anchor's d side. Any
                                ' other colour inside the window rejects the drop: the tile
                                ' returns onto triangle8_2 and the handler ends before any window
                                ' opens or the counter changes.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre is built from the same name and suffix as couleur1,
                                    ' so chiffrage reads the value of the side whose colour was
                                    ' just accepted.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffred is copied into chiffre2d straight after chiffrage,
                                    ' and chiffre2d feeds the first result row.
                                    chiffre2d = chiffred
                                    triangle8_3.Top = ctrl.Top
                                    triangle8_3.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as fixed, which is the same test
                                    ' the scans use to recognise anchors. The scan continues after
                                    ' a match, so the remaining names are still tested against the
                                    ' new position.
                                    triangle8_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' In the rejection branch the tile is moved back but its
                                    ' Enabled state is not changed.
                                    triangle8_3.Top = triangle8_2.Top
                                    triangle8_3.Left = triangle8_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If

                Next
            Next

        Next a
        ' Second check of the first attempt, which runs only after a snap. It needs an exact
        ' position match rather than a window: a fixed tile whose Left is 30 more than this tile's
        ' and whose Top is equal, read through its g side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                ' The test uses exact equality, so it only matches because the
                                ' snap above set Top and Left to the anchor's grid values.
                                If triangle8_3.Left + 30 = ctrl2.Left And triangle8_3.Top = ctrl2.Top Then

                                    ' Colour 2 or 4 accepts the right-hand join. chiffreg is kept
                                    ' in chiffre3g for the second row, and trd1 turns that row on.
                                    ' A wrong colour undoes the snap, re-enables the tile and ends
                                    ' the handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle8_3.Top = triangle8_2.Top
                                        triangle8_3.Left = triangle8_2.Left
                                        triangle8_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third check of the first attempt: a fixed tile exactly 53 pixels lower at the same Left,
        ' read through its h side.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle8_3.Top + 53 = ctrl3.Top And triangle8_3.Left = ctrl3.Left Then

                                    ' Colour 3 or 4 accepts and stores chiffre4h and trh1 for the
                                    ' third row; a rejection undoes the snap the same way as the
                                    ' side check.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle8_3.Top = triangle8_2.Top
                                        triangle8_3.Left = triangle8_2.Left
                                        triangle8_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard. The loops scan the names with suffixes 1, 3 and 5 for a fixed tile at
        ' exactly this tile's Top and Left. triangle8_3 is excluded because it was just disabled
        ' in place and would otherwise match itself. This guard runs whether or not the tile
        ' snapped.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' A hit undoes the placement and ends the handler, so no calculseul
                            ' window opens and compteurtriangle stays the same even when trg1 is
                            ' 1.
                            If triangle8_3.Top = ctrl4.Top And triangle8_3.Left = ctrl4.Left _
                                And ctrl4.Name <> "triangle8_3" Then
                                triangle8_3.Enabled = True
                                triangle8_3.Top = triangle8_2.Top
                                triangle8_3.Left = triangle8_2.Left
                                triangle8_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul window is created and shown for every accepted drop in this attempt.
        ' Row 1 pairs the anchor's d value with chiffre1g, row 2 pairs the right neighbour's g
        ' value with chiffre1d, and row 3 pairs the lower neighbour's h value with chiffre1b.
        If trg1 = 1 Then
            Dim retour As New calculseul
            retour.Show()
            ' operation chooses the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            ' Any other value leaves row 1's operands and sign as calculseul created them.
            If operation = 1 Then
                ' For addition the anchor's value is always shown first.
                retour.chiffre1.Text = chiffre2d
                retour.chiffre2.Text = chiffre1g
                retour.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger operand goes first, so the shown difference is never
                ' negative. Example: chiffre2d = 3 against chiffre1g = 7 shows 7 - 3.
                If chiffre2d > chiffre1g Then
                    retour.chiffre1.Text = chiffre2d
                    retour.chiffre2.Text = chiffre1g
                Else
                    retour.chiffre1.Text = chiffre1g
                    retour.chiffre2.Text = chiffre2d
                End If
                retour.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2 with equal chance, and the operand order for
                ' multiplication is random.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    retour.chiffre1.Text = chiffre2d
                    retour.chiffre2.Text = chiffre1g
                Else
                    retour.chiffre1.Text = chiffre1g
                    retour.chiffre2.Text = chiffre2d
                End If
                retour.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands like subtraction, with the larger value before ":".
                If chiffre2d > chiffre1g Then
                    retour.chiffre1.Text = chiffre2d
                    retour.chiffre2.Text = chiffre1g
                Else
                    retour.chiffre1.Text = chiffre1g
                    retour.chiffre2.Text = chiffre2d
                End If
                retour.signe1.Text = ":"
            End If


            ' Row 2 follows the same per-operation rules, using the right neighbour's value
            ' chiffre3g and the tile's own chiffre1d.
            If trd1 = 1 Then


                If operation = 1 Then
                    retour.chiffre3.Text = chiffre3g
                    retour.chiffre4.Text = chiffre1d
                    retour.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        retour.chiffre3.Text = chiffre3g
                        retour.chiffre4.Text = chiffre1d
                    Else
                        retour.chiffre3.Text = chiffre1d
                        retour.chiffre4.Text = chiffre3g
                    End If
                    retour.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        retour.chiffre3.Text = chiffre3g
                        retour.chiffre4.Text = chiffre1d
                    Else
                        retour.chiffre3.Text = chiffre1d
                        retour.chiffre4.Text = chiffre3g
                    End If
                    retour.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        retour.chiffre3.Text = chiffre3g
                        retour.chiffre4.Text = chiffre1d
                    Else
                        retour.chiffre3.Text = chiffre1d
                        retour.chiffre4.Text = chiffre3g
                    End If
                    retour.signe2.Text = ":"
                End If
            End If

            ' Row 3 follows the same rules with chiffre4h from the lower neighbour and chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then
                    retour.chiffre5.Text = chiffre4h
                    retour.chiffre6.Text = chiffre1b
                    retour.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        retour.chiffre5.Text = chiffre4h
                        retour.chiffre6.Text = chiffre1b
                    Else
                        retour.chiffre5.Text = chiffre1b
                        retour.chiffre6.Text = chiffre4h
                    End If
                    retour.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        retour.chiffre5.Text = chiffre4h
                        retour.chiffre6.Text = chiffre1b
                    Else
                        retour.chiffre5.Text = chiffre1b
                        retour.chiffre6.Text = chiffre4h
                    End If
                    retour.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        retour.chiffre5.Text = chiffre4h
                        retour.chiffre6.Text = chiffre1b
                    Else
                        retour.chiffre5.Text = chiffre1b
                        retour.chiffre6.Text = chiffre4h
                    End If
                    retour.signe3.Text = ":"
                End If
            End If


            ' A row whose neighbour did not match shows "/" as both operands and as its result,
            ' and the result box is disabled so it cannot take an answer.
            If trd1 = 0 Then
                retour.chiffre3.Text = "/"
                retour.chiffre4.Text = "/"
                retour.resultat2.Text = "/"
                retour.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                retour.chiffre5.Text = "/"
                retour.chiffre6.Text = "/"
                retour.resultat3.Text = "/"
                retour.resultat3.Enabled = False
            End If
            ' When neither extra row matched, the total box is closed too, leaving row 1 as the
            ' only row to answer.
            If trd1 = 0 And trh1 = 0 Then
                retour.total.Text = "/"
                retour.total.Enabled = False
            End If

            ' With chiffremultiple = 1, each operand label that is shown gets the prefix
            ' nombrechiffre followed by " x" in its m label. The m labels of rows left as "/" are
            ' not touched.
            If chiffremultiple = 1 Then
                retour.m1.Text = nombrechiffre & " x"
                retour.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    retour.m3.Text = nombrechiffre & " x"
                    retour.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    retour.m5.Text = nombrechiffre & " x"
                    retour.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second attempt, which runs only when the first did not snap. It repeats the even-suffix
        ' scan, this time for the slot left of an anchor (anchor Left - 30).
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' Example: anchor at Left 100, Top 100 and drop at Left 75, Top 96
                                ' give 75 - 70 = 5 and 96 - 100 = -4, both inside the 10-pixel
                                ' window, so the tile snaps to Left 70, Top 100.
                                If triangle8_3.Top - ctrl.Top <= 10 And triangle8_3.Top - ctrl.Top >= -10 And _
                                  triangle8_3.Left - (ctrl.Left - 30) <= 10 And triangle8_3.Left - (ctrl.Left - 30) >= -10 _
                                  Then

                                    ' Here the anchor's g side must be colour 2 or 4. Its value is
                                    ' stored in chiffre2g for row 1, which pairs it with
                                    ' chiffre1d.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle8_3.Top = ctrl.Top
                                        triangle8_3.Left = ctrl.Left - 30
                                        triangle8_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle8_3.Top = triangle8_2.Top
                                        triangle8_3.Left = triangle8_2.Left
                                        Exit Sub
                                    End If


                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Second check of this attempt: a fixed tile exactly 30 pixels to the left at the same
            ' Top, read through its d side.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle8_3.Left - 30 = ctrl2.Left And triangle8_3.Top = ctrl2.Top Then
                                        ' Colour 1 or 4 accepts and stores chiffre3d and trd2. Any
                                        ' other colour undoes the snap, re-enables the tile and
                                        ' ends the handler.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle8_3.Top = triangle8_2.Top
                                            triangle8_3.Left = triangle8_2.Left
                                            triangle8_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third check: the tile exactly 53 pixels lower at the same Left, read through its h
            ' side as in the first attempt, with the result recorded in trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle8_3.Top + 53 = ctrl3.Top And triangle8_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle8_3.Top = triangle8_2.Top
                                            triangle8_3.Left = triangle8_2.Left
                                            triangle8_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap guard as in the first attempt. It also runs when trg2 is 0;
            ' in that case the tile has not moved, and a hit only returns it to triangle8_2 early.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle8_3.Top = ctrl4.Top And triangle8_3.Left = ctrl4.Left _
                                    And ctrl4.Name <> "triangle8_3" Then
                                    triangle8_3.Enabled = True
                                    triangle8_3.Top = triangle8_2.Top
                                    triangle8_3.Left = triangle8_2.Left
                                    triangle8_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The window for this attempt pairs the anchor's g value (chiffre2g) with chiffre1d in
            ' row 1, the left neighbour's d value (chiffre3d) with chiffre1g in row 2, and the
            ' lower neighbour's h value with chiffre1b in row 3.
            If trg2 = 1 Then

                Dim retour As New calculseul
                retour.Show()
                If operation = 1 Then
                    retour.chiffre1.Text = chiffre2g
                    retour.chiffre2.Text = chiffre1d
                    retour.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' As in the first attempt, subtraction and division put the larger value
                    ' first; for example, chiffre2g = 9 against chiffre1d = 1 shows 9 - 1.
                    If chiffre2g > chiffre1d Then
                        retour.chiffre1.Text = chiffre2g
                        retour.chiffre2.Text = chiffre1d
                    Else
                        retour.chiffre1.Text = chiffre1d
                        retour.chiffre2.Text = chiffre2g
                    End If
                    retour.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        retour.chiffre1.Text = chiffre2g
                        retour.chiffre2.Text = chiffre1d
                    Else
                        retour.chiffre1.Text = chiffre1d
                        retour.chiffre2.Text = chiffre2g
                    End If
                    retour.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        retour.chiffre1.Text = chiffre2g
                        retour.chiffre2.Text = chiffre1d
                    Else
                        retour.chiffre1.Text = chiffre1d
                        retour.chiffre2.Text = chiffre2g
                    End If

                    retour.signe1.Text = ":"
                End If
                ' Row 2 appears only when the left-neighbour check set trd2.
                If trd2 = 1 Then

                    If operation = 1 Then
                        retour.chiffre3.Text = chiffre3d
                        retour.chiffre4.Text = chiffre1g
                        retour.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            retour.chiffre3.Text = chiffre3d
                            retour.chiffre4.Text = chiffre1g
                        Else
                            retour.chiffre3.Text = chiffre1g
                            retour.chiffre4.Text = chiffre3d
                        End If
                        retour.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            retour.chiffre3.Text = chiffre3d
                            retour.chiffre4.Text = chiffre1g
                        Else
                            retour.chiffre3.Text = chiffre1g
                            retour.chiffre4.Text = chiffre3d
                        End If
                        retour.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            retour.chiffre3.Text = chiffre3d
                            retour.chiffre4.Text = chiffre1g
                        Else
                            retour.chiffre3.Text = chiffre1g
                            retour.chiffre4.Text = chiffre3d
                        End If
                        retour.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        retour.chiffre5.Text = chiffre4h
                        retour.chiffre6.Text = chiffre1b
                        retour.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            retour.chiffre5.Text = chiffre4h
                            retour.chiffre6.Text = chiffre1b
                        Else
                            retour.chiffre5.Text = chiffre1b
                            retour.chiffre6.Text = chiffre4h
                        End If
                        retour.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            retour.chiffre5.Text = chiffre4h
                            retour.chiffre6.Text = chiffre1b
                        Else
                            retour.chiffre5.Text = chiffre1b
                            retour.chiffre6.Text = chiffre4h
                        End If
                        retour.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            retour.chiffre5.Text = chiffre4h
                            retour.chiffre6.Text = chiffre1b
                        Else
                            retour.chiffre5.Text = chiffre1b
                            retour.chiffre6.Text = chiffre4h
                        End If
                        retour.signe3.Text = ":"
                    End If
                End If
                ' Rows that did not match are closed with "/" exactly as in the first attempt, and
                ' the total is closed when both are missing.
                If trd2 = 0 Then
                    retour.chiffre3.Text = "/"
                    retour.chiffre4.Text = "/"
                    retour.resultat2.Text = "/"
                    retour.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    retour.chiffre5.Text = "/"
                    retour.chiffre6.Text = "/"
                    retour.resultat3.Text = "/"
                    retour.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    retour.total.Text = "/"
                    retour.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    retour.m1.Text = nombrechiffre & " x"
                    retour.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        retour.m3.Text = nombrechiffre & " x"
                        retour.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        retour.m5.Text = nombrechiffre & " x"
                        retour.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        ' Third attempt, which runs only when neither side attempt snapped. The tile is tried
        ' directly above an anchor (anchor Top - 53, same Left).
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Example: anchor at Top 200, Left 100 and drop at Top 150, Left
                                ' 104 give 150 - 200 + 53 = 3 and 4, both inside the window, so
                                ' the tile snaps to Top 147, Left 100.
                                If triangle8_3.Top - ctrl.Top + 53 <= 10 And triangle8_3.Top - ctrl.Top + 53 >= -10 And _
                                  triangle8_3.Left - ctrl.Left <= 10 And triangle8_3.Left - ctrl.Left >= -10 Then

                                    ' The anchor's h side must be colour 3 or 4. Its value goes to
                                    ' chiffre2h, which row 1 pairs with chiffre1b.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle8_3.Top = ctrl.Top - 53
                                        triangle8_3.Left = ctrl.Left
                                        triangle8_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle8_3.Top = triangle8_2.Top
                                        triangle8_3.Left = triangle8_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' In this attempt the extra neighbour checks look sideways. A fixed tile exactly 30
            ' pixels to the left is read through its d side into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle8_3.Left - 30 = ctrl2.Left And triangle8_3.Top = ctrl2.Top Then

                                        ' The left neighbour accepts colour 1 or 4; any other
                                        ' colour undoes the snap, re-enables the tile and ends the
                                        ' handler.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle8_3.Top = triangle8_2.Top
                                            triangle8_3.Left = triangle8_2.Left
                                            triangle8_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A fixed tile exactly 30 pixels to the right is read through its g side into
            ' chiffre3g. This check sets the same trd3 flag as the left-side check.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle8_3.Left + 30 = ctrl3.Left And triangle8_3.Top = ctrl3.Top Then

                                        ' The right neighbour accepts colour 2 or 4, and a
                                        ' rejection has the same effect as on the left side.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle8_3.Top = triangle8_2.Top
                                            triangle8_3.Left = triangle8_2.Left
                                            triangle8_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Final overlap guard for the third attempt. A fixed odd-suffixed tile at exactly this
            ' position cancels the placement before any window is shown.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle8_3.Top = ctrl4.Top And triangle8_3.Left = ctrl4.Left _
                                    And ctrl4.Name <> "triangle8_3" Then
                                    triangle8_3.Enabled = True
                                    triangle8_3.Top = triangle8_2.Top
                                    triangle8_3.Left = triangle8_2.Left
                                    triangle8_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the anchor's h value (chiffre2h) with chiffre1b and follows the same
            ' sign and ordering rules as the other attempts.
            If trg3 = 1 Then

                Dim retour As New calculseul
                retour.Show()
                If operation = 1 Then
                    retour.chiffre1.Text = chiffre2h
                    retour.chiffre2.Text = chiffre1b
                    retour.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        retour.chiffre1.Text = chiffre2h
                        retour.chiffre2.Text = chiffre1b
                    Else
                        retour.chiffre1.Text = chiffre1b
                        retour.chiffre2.Text = chiffre2h
                    End If
                    retour.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        retour.chiffre1.Text = chiffre2h
                        retour.chiffre2.Text = chiffre1b
                    Else
                        retour.chiffre1.Text = chiffre1b
                        retour.chiffre2.Text = chiffre2h
                    End If
                    retour.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        retour.chiffre1.Text = chiffre2h
                        retour.chiffre2.Text = chiffre1b
                    Else
                        retour.chiffre1.Text = chiffre1b
                        retour.chiffre2.Text = chiffre2h
                    End If

                    retour.signe1.Text = ":"
                End If
                ' Row 2 is filled when trd3 is 1, from chiffre3d and chiffre1g.
                If trd3 = 1 Then


                    If operation = 1 Then
                        retour.chiffre3.Text = chiffre3d
                        retour.chiffre4.Text = chiffre1g
                        retour.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            retour.chiffre3.Text = chiffre3d
                            retour.chiffre4.Text = chiffre1g
                        Else
                            retour.chiffre3.Text = chiffre1g
                            retour.chiffre4.Text = chiffre3d
                        End If
                        retour.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            retour.chiffre3.Text = chiffre3d
                            retour.chiffre4.Text = chiffre1g
                        Else
                            retour.chiffre3.Text = chiffre1g
                            retour.chiffre4.Text = chiffre3d
                        End If
                        retour.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            retour.chiffre3.Text = chiffre3d
                            retour.chiffre4.Text = chiffre1g
                        Else
                            retour.chiffre3.Text = chiffre1g
                            retour.chiffre4.Text = chiffre3d
                        End If
                        retour.signe2.Text = ":"
                    End If
                End If

                ' The checks in this attempt set trd3 but not trh3, so row 3 depends on the value
                ' trh3 kept after the reset at the top of the handler.
                If trh3 = 1 Then
                    If operation = 1 Then
                        retour.chiffre5.Text = chiffre4h
                        retour.chiffre6.Text = chiffre1b
                        retour.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            retour.chiffre5.Text = chiffre4h
                            retour.chiffre6.Text = chiffre1b
                        Else
                            retour.chiffre5.Text = chiffre1b
                            retour.chiffre6.Text = chiffre4h
                        End If
                        retour.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            retour.chiffre5.Text = chiffre4h
                            retour.chiffre6.Text = chiffre1b
                        Else
                            retour.chiffre5.Text = chiffre1b
                            retour.chiffre6.Text = chiffre4h
                        End If
                        retour.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            retour.chiffre5.Text = chiffre4h
                            retour.chiffre6.Text = chiffre1b
                        Else
                            retour.chiffre5.Text = chiffre1b
                            retour.chiffre6.Text = chiffre4h
                        End If
                        retour.signe3.Text = ":"
                    End If
                End If
                ' Rows that did not match are closed with "/" and a disabled result box, and the
                ' total is closed when both extra rows are missing.
                If trd3 = 0 Then
                    retour.chiffre3.Text = "/"
                    retour.chiffre4.Text = "/"
                    retour.resultat2.Text = "/"
                    retour.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    retour.chiffre5.Text = "/"
                    retour.chiffre6.Text = "/"
                    retour.resultat3.Text = "/"
                    retour.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    retour.total.Text = "/"
                    retour.total.Enabled = False
                End If

                ' The multiplier prefix goes only on rows that were filled, as in the other
                ' attempts.
                If chiffremultiple = 1 Then
                    retour.m1.Text = nombrechiffre & " x"
                    retour.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        retour.m3.Text = nombrechiffre & " x"
                        retour.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        retour.m5.Text = nombrechiffre & " x"
                        retour.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Any successful snap counts as one more placed tile, and the new count is shown in
        ' compteur. Drops rejected through Exit Sub never reach this point, so they are not
        ' counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        ' When no attempt snapped, the tile returns onto triangle8_2's position. This is also the
        ' only outcome for a drop that lies outside every snap window.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle8_3.Top = triangle8_2.Top
            triangle8_3.Left = triangle8_2.Left

        End If

    End Sub

End Class
