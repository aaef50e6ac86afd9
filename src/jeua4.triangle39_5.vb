' Handles the mouse release of the draggable piece triangle39_5 on panel1. It tries to snap the
' piece against a piece already placed there and then opens a calculseul form with the sums to
' solve. Three placements are tried in order: the anchor on the left, then on the right, then
' below the piece. Each later placement runs only if the earlier ones did not snap. After an
' anchor snap, the handler looks for placed pieces touching the other sides, checks that the cell
' is not already taken, and fills one form row per touching side. It passes keys through the
' shared fields couleur1 and chiffre before calling couleur_triangle or chiffrage, then reads
' couleur, chiffred, chiffreg or chiffreh, so those fields carry the results between the calls. A
' colour mismatch or an overlap sends the piece back to triangle39_2's position.
Partial Public Class jeua4
    Inherits Form

    Private Sub triangle39_5_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle39_5.MouseUpEvent
        ' A right-button release swaps this piece for triangle39_6. The rest of the handler does not
        ' run.
        If e.button = 2 Then triangle39_5.Visible = False : triangle39_6.Visible = True : triangle39_6.BringToFront() : Exit Sub
        ' Only a left-button release clears _mouseDown. Other buttons fall through with it
        ' unchanged and still run the placement logic below.
        If e.button = 1 Then _mouseDown = False
        ' All nine flags are shared state declared outside this handler, so they are cleared on
        ' every release. Otherwise a previous drop would leak into this one. Set 1 belongs to the
        ' left-anchor mode, set 2 to the right-anchor mode and set 3 to the lower-anchor mode. In
        ' each set, g marks the anchor snap, d the second side and h the lower side.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        ' These are this piece's own side numbers: 9 on its left (g), 3 on its right (d) and 6 on
        ' its bottom (b). Each one is paired in the form with the number on the facing side of a
        ' neighbour.
        chiffre1g = 9 : chiffre1d = 3 : chiffre1b = 6




        'cherche triangle gauche
        For a = 1 To 61 Step 1
            ' The scan covers the names triangle1_2 to triangle61_6 with even suffixes only, and
            ' walks every control on panel1 for each name. A name that matches no control is
            ' simply skipped, and the loop keeps going after a snap.
            For b = 2 To 6 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed pieces can be anchors, and a piece counts as placed when its
                        ' Enabled is False, as this handler sets for triangle39_5 when it snaps.
                        ' The Top test also rules out any piece lying less than one triangle1_1
                        ' height above socle1's Top.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid$ from character 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives the key coul12_4d for that piece's right side.
                            ' couleur_triangle is called for every placed candidate, before the
                            ' distance test below.
                            couleur1 = "coul" + Mid$(triangle, 9, 12) + "d" : couleur_triangle()
                            ' The piece qualifies when it lies within 10 pixels, in both
                            ' directions, of the cell just right of the anchor: anchor Left + 30
                            ' at the same Top. Example: anchor at Left 200, Top 100 and the piece
                            ' dropped at Left 236, Top 95 give differences 6 and -5, so both are
                            ' inside the window.
                            If triangle39_5.Top - ctrl.Top <= 10 And triangle39_5.Top - ctrl.Top >= -10 And triangle39_5.Left - (ctrl.Left + 30) <= 10 And triangle39_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour 3 or colour 4 on the anchor's right side accepts the
                                ' match. Any other value rejects the drop outright.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid$(triangle, 9, 12) + "d" : chiffrage()
                                    ' chiffrage leaves the anchor's right-side number in chiffred.
                                    ' It is kept as chiffre2d for row 1 of the form.
                                    chiffre2d = chiffred
                                    ' Snapping copies the exact cell coordinates, which the
                                    ' exact-position neighbour checks below rely on. Disabling the
                                    ' piece marks it as placed for scans like those in this
                                    ' handler.
                                    triangle39_5.Top = ctrl.Top : triangle39_5.Left = ctrl.Left + 30 : triangle39_5.Enabled = False : trg1 = 1
                                Else
                                    ' A colour clash puts the piece back at triangle39_2's
                                    ' position and leaves the handler before any counting or form.
                                    ' Enabled is not touched on this path.
                                    triangle39_5.Top = triangle39_2.Top : triangle39_5.Left = triangle39_2.Left : Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' The right and lower neighbour checks run only after a left anchor snap, because they
        ' compare against the exact snapped position.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor scan, neighbours have no height condition. Any
                            ' placed even-suffixed piece can match.
                            If ctrl2.Enabled = False Then
                                ' This builds the key for the candidate's left side, e.g.
                                ' coul40_2g. The colour is fetched before the position test, as in
                                ' the anchor scan.
                                couleur1 = "coul" + Mid$(triangle2, 9, 12) + "g" : couleur_triangle()
                                ' A neighbour must sit exactly one cell away, with no tolerance:
                                ' 30 pixels to the right at the same Top.
                                If triangle39_5.Left + 30 = ctrl2.Left And triangle39_5.Top = ctrl2.Top Then
                                    ' Colour 2 or 4 on the neighbour's left side fits. Anything
                                    ' else undoes the snap, re-enables the piece so it can be
                                    ' dragged again, and exits.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid$(triangle2, 9, 12) + "g" : chiffrage()
                                        ' The neighbour's left number becomes chiffre3g, and trd1
                                        ' turns on row 2 of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else : triangle39_5.Top = triangle39_2.Top : triangle39_5.Left = triangle39_2.Left : triangle39_5.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The same pattern applies to the piece directly below: exactly 53 pixels lower at the
        ' same Left. Its top side (h) must be colour 1 or 4.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid$(triangle3, 9, 12) + "h" : couleur_triangle()
                                If triangle39_5.Top + 53 = ctrl3.Top And triangle39_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid$(triangle3, 9, 12) + "h" : chiffrage()
                                        ' chiffre4h holds the lower neighbour's number in all
                                        ' three modes, and row 3 of every form reads it.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else : triangle39_5.Top = triangle39_2.Top : triangle39_5.Left = triangle39_2.Left : triangle39_5.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' This overlap check covers the odd-suffixed names (1, 3, 5), the family that includes
        ' triangle39_5 itself. It runs before the trg1 test, so a piece dropped exactly onto a
        ' placed odd-suffixed piece is sent back before the other modes are tried.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle39_5 is disabled once
                            ' snapped and always shares its own position. Without it, every snap
                            ' would count as an overlap.
                            If triangle39_5.Top = ctrl4.Top And triangle39_5.Left = ctrl4.Left And ctrl4.Name <> "triangle39_5" Then
                                ' Enabled is restored so the returned piece can be picked up
                                ' again.
                                triangle39_5.Enabled = True : triangle39_5.Top = triangle39_2.Top : triangle39_5.Left = triangle39_2.Left : triangle39_5.Enabled = True : Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        'cherche triangle gauche et droit__________________________________________________________

        If trg1 = 1 Then
            ' A new calculseul form is created and shown for each successful placement. Its boxes
            ' are filled after it is already visible.
            Dim jeual1 As New calculseul
            jeual1.Show()
            ' Row 1 pairs the anchor's right number with this piece's left number (9). The value
            ' of operation picks the sign: 1 is addition in a fixed order, 2 subtraction and 4
            ' division with the larger value first, and 3 multiplication in a random order. A
            ' value outside 1 to 4 leaves row 1 blank.
            If operation = 1 Then
                jeual1.chiffre1.Text = chiffre2d
                jeual1.chiffre2.Text = chiffre1g
                jeual1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Putting the larger value first keeps the difference non-negative. For example,
                ' anchor 4 against 9 shows 9 - 4. On a tie, the Else branch puts this piece's
                ' number first, which reads the same.
                If chiffre2d > chiffre1g Then
                    jeual1.chiffre1.Text = chiffre2d
                    jeual1.chiffre2.Text = chiffre1g
                Else
                    jeual1.chiffre1.Text = chiffre1g
                    jeual1.chiffre2.Text = chiffre2d
                End If
                jeual1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize seeds from the system timer, and Rnd returns a value in [0, 1). Int(2
                ' * Rnd + 1) is therefore 1 or 2, about equally often, and it decides which factor
                ' is written first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    jeual1.chiffre1.Text = chiffre2d
                    jeual1.chiffre2.Text = chiffre1g
                Else
                    jeual1.chiffre1.Text = chiffre1g
                    jeual1.chiffre2.Text = chiffre2d
                End If
                jeual1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order: for example, values 3 and 9 show 9 :
                ' 3.
                If chiffre2d > chiffre1g Then
                    jeual1.chiffre1.Text = chiffre2d
                    jeual1.chiffre2.Text = chiffre1g
                Else
                    jeual1.chiffre1.Text = chiffre1g
                    jeual1.chiffre2.Text = chiffre2d
                End If
                jeual1.signe1.Text = ":"
            End If


            ' Row 2 is filled only when a right-hand neighbour matched. It pairs that neighbour's
            ' left number chiffre3g with this piece's right number (3) under the same four
            ' operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    jeual1.chiffre3.Text = chiffre3g
                    jeual1.chiffre4.Text = chiffre1d
                    jeual1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Example with subtraction: a neighbour number of 7 against 3 shows 7 - 3, and
                    ' 1 against 3 shows 3 - 1.
                    If chiffre3g > chiffre1d Then
                        jeual1.chiffre3.Text = chiffre3g
                        jeual1.chiffre4.Text = chiffre1d
                    Else
                        jeual1.chiffre3.Text = chiffre1d
                        jeual1.chiffre4.Text = chiffre3g
                    End If
                    jeual1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' This draw is independent of the one for row 1, so two rows of the same form
                    ' can list their factors in different orders.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        jeual1.chiffre3.Text = chiffre3g
                        jeual1.chiffre4.Text = chiffre1d
                    Else
                        jeual1.chiffre3.Text = chiffre1d
                        jeual1.chiffre4.Text = chiffre3g
                    End If
                    jeual1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        jeual1.chiffre3.Text = chiffre3g
                        jeual1.chiffre4.Text = chiffre1d
                    Else
                        jeual1.chiffre3.Text = chiffre1d
                        jeual1.chiffre4.Text = chiffre3g
                    End If
                    jeual1.signe2.Text = ":"
                End If
            End If


            ' Row 3 pairs the lower neighbour's number chiffre4h with this piece's bottom number
            ' (6).
            If trh1 = 1 Then
                If operation = 1 Then
                    jeual1.chiffre5.Text = chiffre4h
                    jeual1.chiffre6.Text = chiffre1b
                    jeual1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, a lower neighbour number of 2 against 6 shows 6 - 2.
                    If chiffre4h > chiffre1b Then
                        jeual1.chiffre5.Text = chiffre4h
                        jeual1.chiffre6.Text = chiffre1b
                    Else
                        jeual1.chiffre5.Text = chiffre1b
                        jeual1.chiffre6.Text = chiffre4h
                    End If
                    jeual1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        jeual1.chiffre5.Text = chiffre4h
                        jeual1.chiffre6.Text = chiffre1b
                    Else
                        jeual1.chiffre5.Text = chiffre1b
                        jeual1.chiffre6.Text = chiffre4h
                    End If
                    jeual1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        jeual1.chiffre5.Text = chiffre4h
                        jeual1.chiffre6.Text = chiffre1b
                    Else
                        jeual1.chiffre5.Text = chiffre1b
                        jeual1.chiffre6.Text = chiffre4h
                    End If
                    jeual1.signe3.Text = ":"
                End If
            End If


            ' A side with no neighbour gets "/" in its operands and result, and its result box is
            ' disabled, so the form asks only for rows that exist.
            If trd1 = 0 Then
                jeual1.chiffre3.Text = "/"
                jeual1.chiffre4.Text = "/"
                jeual1.resultat2.Text = "/"
                jeual1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                jeual1.chiffre5.Text = "/"
                jeual1.chiffre6.Text = "/"
                jeual1.resultat3.Text = "/"
                jeual1.resultat3.Enabled = False
            End If
            ' With row 1 alone there is nothing to add up, so the total box is closed as well.
            If trd1 = 0 And trh1 = 0 Then
                jeual1.total.Text = "/"
                jeual1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's m labels get nombrechiffre followed by
            ' " x". Rows 2 and 3 get these labels only when their side matched.
            If chiffremultiple = 1 Then
                jeual1.m1.Text = nombrechiffre & " x"
                jeual1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    jeual1.m3.Text = nombrechiffre & " x"
                    jeual1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    jeual1.m5.Text = nombrechiffre & " x"
                    jeual1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The second mode is tried only when no left anchor snapped. Here the anchor lies right of
        ' the piece, so this piece's right side (3) meets the anchor's left side (g).
        If trg1 = 0 Then
            'cherche triangle gauche
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid$(triangle, 9, 12) + "g" : couleur_triangle()
                                ' The 10-pixel window now centres on anchor Left - 30 at the
                                ' anchor's Top. Example: an anchor at Left 300 and the piece at
                                ' Left 265 give 265 - 270 = -5, which is inside the window.
                                If triangle39_5.Top - ctrl.Top <= 10 And triangle39_5.Top - ctrl.Top >= -10 And triangle39_5.Left - (ctrl.Left - 30) <= 10 And triangle39_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Colour 2 or 4 on the anchor's left side fits. As in the
                                    ' first mode, the mismatch path returns the piece without
                                    ' touching Enabled.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid$(triangle, 9, 12) + "g" : chiffrage()
                                        chiffre2g = chiffreg
                                        ' gauche is set to 1 only in this mode. It is shared state
                                        ' that this handler does not read.
                                        triangle39_5.Top = ctrl.Top : triangle39_5.Left = ctrl.Left - 30 : triangle39_5.Enabled = False : trg2 = 1 : gauche = 1
                                    Else : triangle39_5.Top = triangle39_2.Top : triangle39_5.Left = triangle39_2.Left : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The second side in this mode is the neighbour on the left.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid$(triangle2, 9, 12) + "d" : couleur_triangle()
                                    ' That neighbour must sit exactly 30 pixels left at the same
                                    ' Top, and its right side (d) must be colour 3 or 4. Its
                                    ' number goes into chiffre3d.
                                    If triangle39_5.Left - 30 = ctrl2.Left And triangle39_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid$(triangle2, 9, 12) + "d" : chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else : triangle39_5.Top = triangle39_2.Top : triangle39_5.Left = triangle39_2.Left : triangle39_5.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The lower-neighbour check is the same as in the first mode and writes the same
            ' chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid$(triangle3, 9, 12) + "h" : couleur_triangle()
                                    If triangle39_5.Top + 53 = ctrl3.Top And triangle39_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid$(triangle3, 9, 12) + "h" : chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else : triangle39_5.Top = triangle39_2.Top : triangle39_5.Left = triangle39_2.Left : triangle39_5.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap check runs again after this mode's snap, with the same exclusion of
            ' triangle39_5's own name.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_5.Top = ctrl4.Top And triangle39_5.Left = ctrl4.Left And ctrl4.Name <> "triangle39_5" Then
                                    triangle39_5.Enabled = True : triangle39_5.Top = triangle39_2.Top : triangle39_5.Left = triangle39_2.Left : triangle39_5.Enabled = True : Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The form for the second mode pairs the anchor's left number chiffre2g with this
            ' piece's right number (3). The left neighbour's chiffre3d goes with the left number
            ' (9), and the lower neighbour with the bottom number (6).
            If trg2 = 1 Then
                Dim jeual2 As New calculseul
                jeual2.Show()
                If operation = 1 Then
                    jeual2.chiffre1.Text = chiffre2g
                    jeual2.chiffre2.Text = chiffre1d
                    jeual2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: anchor 8 against 3 shows 8 - 3, while anchor 2 against 3 shows 3 -
                    ' 2.
                    If chiffre2g > chiffre1d Then
                        jeual2.chiffre1.Text = chiffre2g
                        jeual2.chiffre2.Text = chiffre1d
                    Else
                        jeual2.chiffre1.Text = chiffre1d
                        jeual2.chiffre2.Text = chiffre2g
                    End If
                    jeual2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        jeual2.chiffre1.Text = chiffre2g
                        jeual2.chiffre2.Text = chiffre1d
                    Else
                        jeual2.chiffre1.Text = chiffre1d
                        jeual2.chiffre2.Text = chiffre2g
                    End If
                    jeual2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        jeual2.chiffre1.Text = chiffre2g
                        jeual2.chiffre2.Text = chiffre1d
                    Else
                        jeual2.chiffre1.Text = chiffre1d
                        jeual2.chiffre2.Text = chiffre2g
                    End If
                    jeual2.signe1.Text = ":"
                End If

                ' Row 2 in this mode reads chiffre3d against chiffre1g. For operations 2 and 4 the
                ' pair is swapped so the larger value leads.
                If trd2 = 1 Then
                    If operation = 1 Then
                        jeual2.chiffre3.Text = chiffre3d
                        jeual2.chiffre4.Text = chiffre1g
                        jeual2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            jeual2.chiffre3.Text = chiffre3d
                            jeual2.chiffre4.Text = chiffre1g
                        Else
                            jeual2.chiffre3.Text = chiffre1g
                            jeual2.chiffre4.Text = chiffre3d
                        End If
                        jeual2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            jeual2.chiffre3.Text = chiffre3d
                            jeual2.chiffre4.Text = chiffre1g
                        Else
                            jeual2.chiffre3.Text = chiffre1g
                            jeual2.chiffre4.Text = chiffre3d
                        End If
                        jeual2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            jeual2.chiffre3.Text = chiffre3d
                            jeual2.chiffre4.Text = chiffre1g
                        Else
                            jeual2.chiffre3.Text = chiffre1g
                            jeual2.chiffre4.Text = chiffre3d
                        End If
                        jeual2.signe2.Text = ":"
                    End If
                End If


                ' Row 3 is filled the same way as in the first mode, from chiffre4h and the bottom
                ' number 6.
                If trh2 = 1 Then
                    If operation = 1 Then
                        jeual2.chiffre5.Text = chiffre4h
                        jeual2.chiffre6.Text = chiffre1b
                        jeual2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            jeual2.chiffre5.Text = chiffre4h
                            jeual2.chiffre6.Text = chiffre1b
                        Else
                            jeual2.chiffre5.Text = chiffre1b
                            jeual2.chiffre6.Text = chiffre4h
                        End If
                        jeual2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            jeual2.chiffre5.Text = chiffre4h
                            jeual2.chiffre6.Text = chiffre1b
                        Else
                            jeual2.chiffre5.Text = chiffre1b
                            jeual2.chiffre6.Text = chiffre4h
                        End If
                        jeual2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            jeual2.chiffre5.Text = chiffre4h
                            jeual2.chiffre6.Text = chiffre1b
                        Else
                            jeual2.chiffre5.Text = chiffre1b
                            jeual2.chiffre6.Text = chiffre4h
                        End If
                        jeual2.signe3.Text = ":"
                    End If
                End If

                ' These are the same "/" placeholders and disabled boxes as in the first mode,
                ' driven by this mode's flags.
                If trd2 = 0 Then
                    jeual2.chiffre3.Text = "/"
                    jeual2.chiffre4.Text = "/"
                    jeual2.resultat2.Text = "/"
                    jeual2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    jeual2.chiffre5.Text = "/"
                    jeual2.chiffre6.Text = "/"
                    jeual2.resultat3.Text = "/"
                    jeual2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    jeual2.total.Text = "/"
                    jeual2.total.Enabled = False
                End If


                ' The multiplier labels follow the same rule as in the first mode, using trd2 and
                ' trh2.
                If chiffremultiple = 1 Then
                    jeual2.m1.Text = nombrechiffre & " x"
                    jeual2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        jeual2.m3.Text = nombrechiffre & " x"
                        jeual2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        jeual2.m5.Text = nombrechiffre & " x"
                        jeual2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'cherche triangle gauche et droit_______________________________________________________________________________

        If trg1 = 0 And trg2 = 0 Then
            'cherche triangle gauche
            For a = 1 To 61 Step 1
                ' The third mode is tried only when neither side anchor snapped. The anchor lies
                ' below the piece, so its top side (h) is read.
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' This is the key for the candidate's top side. Colour 1 or 4
                                ' accepts the match.
                                couleur1 = "coul" + Mid$(triangle, 9, 12) + "h" : couleur_triangle()
                                ' The window centres on anchor Top - 53 at the anchor's Left.
                                ' Example: an anchor at Top 200 and the piece at Top 150 give 150
                                ' - 200 + 53 = 3, which is inside ±10.
                                If triangle39_5.Top - ctrl.Top + 53 <= 10 And triangle39_5.Top - ctrl.Top + 53 >= -10 And triangle39_5.Left - ctrl.Left <= 10 And triangle39_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid$(triangle, 9, 12) + "h" : chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece snaps exactly 53 pixels above the anchor and
                                        ' is marked as placed.
                                        triangle39_5.Top = ctrl.Top - 53 : triangle39_5.Left = ctrl.Left : triangle39_5.Enabled = False : trg3 = 1
                                    Else : triangle39_5.Top = triangle39_2.Top : triangle39_5.Left = triangle39_2.Left : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The neighbour on the left, at Left - 30, must show colour 3 or 4 on its right side.
            ' Its number goes into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid$(triangle2, 9, 12) + "d" : couleur_triangle()
                                    If triangle39_5.Left - 30 = ctrl2.Left And triangle39_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid$(triangle2, 9, 12) + "d" : chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else : triangle39_5.Top = triangle39_2.Top : triangle39_5.Left = triangle39_2.Left : triangle39_5.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This scan sets the same trd3 flag for a neighbour on the right, at Left + 30 with
            ' colour 2 or 4 on its left side. It stores that number in chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid$(triangle3, 9, 12) + "g" : couleur_triangle()
                                    If triangle39_5.Left + 30 = ctrl3.Left And triangle39_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid$(triangle3, 9, 12) + "g" : chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else : triangle39_5.Top = triangle39_2.Top : triangle39_5.Left = triangle39_2.Left : triangle39_5.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated for the third mode, after the snap above.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_5.Top = ctrl4.Top And triangle39_5.Left = ctrl4.Left And ctrl4.Name <> "triangle39_5" Then
                                    triangle39_5.Enabled = True : triangle39_5.Top = triangle39_2.Top : triangle39_5.Left = triangle39_2.Left : triangle39_5.Enabled = True : Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Row 1 for the third mode pairs the lower anchor's number chiffre2h with this piece's
            ' bottom number (6).
            If trg3 = 1 Then
                Dim jeual3 As New calculseul
                jeual3.Show()
                If operation = 1 Then
                    jeual3.chiffre1.Text = chiffre2h
                    jeual3.chiffre2.Text = chiffre1b
                    jeual3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: anchor 8 against 6 shows 8 - 6, and anchor 4 against 6 shows 6 - 4.
                    If chiffre2h > chiffre1b Then
                        jeual3.chiffre1.Text = chiffre2h
                        jeual3.chiffre2.Text = chiffre1b
                    Else
                        jeual3.chiffre1.Text = chiffre1b
                        jeual3.chiffre2.Text = chiffre2h
                    End If
                    jeual3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        jeual3.chiffre1.Text = chiffre2h
                        jeual3.chiffre2.Text = chiffre1b
                    Else
                        jeual3.chiffre1.Text = chiffre1b
                        jeual3.chiffre2.Text = chiffre2h
                    End If
                    jeual3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        jeual3.chiffre1.Text = chiffre2h
                        jeual3.chiffre2.Text = chiffre1b
                    Else
                        jeual3.chiffre1.Text = chiffre1b
                        jeual3.chiffre2.Text = chiffre2h
                    End If
                    jeual3.signe1.Text = ":"
                End If

                ' Row 2 here reads chiffre3d and pairs it with this piece's left number (9).
                If trd3 = 1 Then
                    If operation = 1 Then
                        jeual3.chiffre3.Text = chiffre3d
                        jeual3.chiffre4.Text = chiffre1g
                        jeual3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            jeual3.chiffre3.Text = chiffre3d
                            jeual3.chiffre4.Text = chiffre1g
                        Else
                            jeual3.chiffre3.Text = chiffre1g
                            jeual3.chiffre4.Text = chiffre3d
                        End If
                        jeual3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            jeual3.chiffre3.Text = chiffre3d
                            jeual3.chiffre4.Text = chiffre1g
                        Else
                            jeual3.chiffre3.Text = chiffre1g
                            jeual3.chiffre4.Text = chiffre3d
                        End If
                        jeual3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            jeual3.chiffre3.Text = chiffre3d
                            jeual3.chiffre4.Text = chiffre1g
                        Else
                            jeual3.chiffre3.Text = chiffre1g
                            jeual3.chiffre4.Text = chiffre3d
                        End If
                        jeual3.signe2.Text = ":"
                    End If
                End If


                ' Row 3 depends on trh3, which none of this mode's scans set after the reset at
                ' the top of the handler. The placeholders below therefore fill it.
                If trh3 = 1 Then
                    If operation = 1 Then
                        jeual3.chiffre5.Text = chiffre4h
                        jeual3.chiffre6.Text = chiffre1b
                        jeual3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            jeual3.chiffre5.Text = chiffre4h
                            jeual3.chiffre6.Text = chiffre1b
                        Else
                            jeual3.chiffre5.Text = chiffre1b
                            jeual3.chiffre6.Text = chiffre4h
                        End If
                        jeual3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            jeual3.chiffre5.Text = chiffre4h
                            jeual3.chiffre6.Text = chiffre1b
                        Else
                            jeual3.chiffre5.Text = chiffre1b
                            jeual3.chiffre6.Text = chiffre4h
                        End If
                        jeual3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            jeual3.chiffre5.Text = chiffre4h
                            jeual3.chiffre6.Text = chiffre1b
                        Else
                            jeual3.chiffre5.Text = chiffre1b
                            jeual3.chiffre6.Text = chiffre4h
                        End If
                        jeual3.signe3.Text = ":"
                    End If
                End If

                ' When neither side scan matched, row 2 is closed with "/".
                If trd3 = 0 Then
                    jeual3.chiffre3.Text = "/"
                    jeual3.chiffre4.Text = "/"
                    jeual3.resultat2.Text = "/"
                    jeual3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    jeual3.chiffre5.Text = "/"
                    jeual3.chiffre6.Text = "/"
                    jeual3.resultat3.Text = "/"
                    jeual3.resultat3.Enabled = False
                End If
                ' With rows 2 and 3 both closed, the total box is disabled too.
                If trd3 = 0 And trh3 = 0 Then
                    jeual3.total.Text = "/"
                    jeual3.total.Enabled = False
                End If


                ' This follows the multiplier-label rule of the other modes, using trd3 and trh3.
                If chiffremultiple = 1 Then
                    jeual3.m1.Text = nombrechiffre & " x"
                    jeual3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        jeual3.m3.Text = nombrechiffre & " x"
                        jeual3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        jeual3.m5.Text = nombrechiffre & " x"
                        jeual3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Any snap in one of the three modes counts one more placed triangle and refreshes the
        ' counter label. Every colon-joined statement belongs to the single-line If.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then compteurtriangle = compteurtriangle + 1 : compteur.Text = compteurtriangle
        ' With no snap at all, the piece goes back to triangle39_2's position. It was never
        ' disabled on this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then triangle39_5.Top = triangle39_2.Top : triangle39_5.Left = triangle39_2.Left 'remt triaqngle
    End Sub

End Class
