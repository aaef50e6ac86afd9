' Handles the release of one draggable triangle piece on the jeua2 form. It snaps the piece beside
' an already placed piece, checks every side it then touches, and on success opens a calculseul
' exercise window with up to three rows. Placed pieces are found by rebuilding names of the form
' "triangle<n>_<k>" and matching them against Panel1.Controls, and a disabled control counts as
' placed. Form-level fields carry data in and out of helpers: couleur1 must be set before
' couleur_triangle and couleur read after it, and chiffre must be set before chiffrage and
' chiffred, chiffreg or chiffreb read after it. Three anchor attempts run in a fixed order, and
' each has its own flag set (trg/trd/trh 1, 2 and 3) and its own window.
Imports AxTransPicture

Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs when the mouse is released over triangle45_6. The right button swaps it for
    ''' triangle45_1. On any other release the piece tries to anchor beside a placed piece: first to
    ''' its right, then to its left, then below it. Once anchored, every other side touching a
    ''' placed piece is checked too. A colour mismatch or an occupied cell sends the piece back to
    ''' triangle45_1's position. A successful drop opens one exercise window and adds one to the
    ''' counter.
    ''' </summary>
    Private Sub triangle45_6_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle45_6.MouseUpEvent
        ' Button codes follow the ActiveX convention: 2 is the right button and 1 is the left. The
        ' snap logic below does not run after this swap.
        If e.button = 2 Then
            ' BringToFront raises triangle45_1 above any panel control that overlaps its spot, so
            ' the swap is visible. Leaving with Exit Sub keeps the counter and the flags as they
            ' were.
            triangle45_6.Visible = False
            triangle45_1.Visible = True
            triangle45_1.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A release with any button other than 1 or 2 still
        ' runs all the snap logic below, and leaves _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are cleared on every release. Each chiffre value below is shown only
        ' when its flag is 1, and that flag is set in the same step as the value, so stale numbers
        ' from an earlier drop never reach the exercise window.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own numbers. chiffre1g is paired with the piece at Left - 30,
        ' chiffre1d with the piece at Left + 30, and chiffre1h with the piece 53 pixels higher
        ' (Top - 53), whichever side turns out to be the anchor.
        chiffre1g = 2
        chiffre1d = 2
        chiffre1h = 8

        ' Candidate anchors are only the odd-suffixed names triangle1_1 to triangle61_5 (suffix 1,
        ' 3 or 5), 183 names in all. Each name is found by walking the whole Panel1.Controls
        ' collection, and a name with no control is skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A placed piece has Enabled = 0 (False), which is the same mark this
                        ' handler sets when it snaps. The piece must also be at least one
                        ' triangle1_1 height above socle1's top. A drop lower than that matches no
                        ' anchor here, and it ends up back at triangle45_1's spot at the end of
                        ' the handler.
                        If ctrl.Enabled = 0 And triangle45_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the eight letters of "triangle", and the
                            ' length 12 just takes the rest. For example, "triangle12_3" gives
                            ' "12_3", so couleur1 becomes "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The colour is looked up for every placed candidate, before the
                            ' position test. couleur is read only after this call, so couleur1 has
                            ' to be set first.
                            couleur_triangle()
                            ' The drop must fall within 10 pixels, both ways, of the cell 30
                            ' pixels to the right of the candidate. Example: candidate at Left
                            ' 100, Top 200 and piece at Left 137, Top 195 gives 137 - 130 = 7 and
                            ' 195 - 200 = -5, so it snaps.
                            If ((triangle45_6.Top - ctrl.Top <= 10) And (triangle45_6.Top - ctrl.Top >= -10)) And ((triangle45_6.Left - (ctrl.Left + 30) <= 10) And (triangle45_6.Left - (ctrl.Left + 30) >= -10)) Then
                                ' This anchor side accepts colour codes 1, 2, 3 and 4. Any other
                                ' code for a piece in snapping range is a mismatch.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage works from chiffre, and its "d" result is read as
                                    ' chiffred straight after. chiffre2d keeps it for row 1 of the
                                    ' exercise.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece moves exactly onto the grid cell. The scan keeps
                                    ' going, so any later candidate is tested against this snapped
                                    ' position rather than the original drop point.
                                    triangle45_6.Top = ctrl.Top
                                    triangle45_6.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, both for the
                                    ' occupied-cell scan further down and for the scans of any
                                    ' other piece handler that checks Enabled = 0.
                                    triangle45_6.Enabled = 0
                                    trg1 = 1
                                Else
                                    ' A mismatch leaves before any window opens and before the
                                    ' counter changes. Enabled is not restored on this path.
                                    triangle45_6.Top = triangle45_1.Top
                                    triangle45_6.Left = triangle45_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece anchored, its right-hand neighbour is checked. The match must be exact,
        ' with no tolerance, so only a control sitting exactly on the next cell counts.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a piece snapped to Left 130, Top 200 needs a placed
                                ' control at exactly Left 160, Top 200. That neighbour's "g"
                                ' colour key is the one tested.
                                If ((triangle45_6.Left + 30) = ctrl2.Left And triangle45_6.Top = ctrl2.Top) Then
                                    ' This side accepts only codes 1 and 4, which is narrower than
                                    ' the 1 to 4 accepted when anchoring.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle45_6.Top = triangle45_1.Top
                                        triangle45_6.Left = triangle45_1.Left
                                        ' The piece was disabled when it snapped. Enabling it
                                        ' again stops it from counting as placed while it sits at
                                        ' triangle45_1's spot.
                                        triangle45_6.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The neighbour checked here sits 53 pixels higher. Its "b" colour key is tested, and only
        ' codes 2 and 4 are accepted.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: a piece at Top 200, Left 130 needs a placed control at
                                ' Top 147, Left 130 exactly.
                                If ((triangle45_6.Top - 53) = ctrl3.Top And triangle45_6.Left = ctrl3.Left) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle45_6.Top = triangle45_1.Top
                                        triangle45_6.Left = triangle45_1.Left
                                        triangle45_6.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The occupied-cell check scans only even-suffixed names (2, 4 and 6). It runs whether or
        ' not the piece anchored, so an unanchored piece dropped exactly onto a placed one is also
        ' sent back.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = 0 Then
                            ' triangle45_6 is itself even-suffixed and was disabled when it
                            ' snapped, so without the name exclusion it would always find itself
                            ' and be rejected.
                            If triangle45_6.Top = ctrl4.Top And triangle45_6.Left = ctrl4.Left And ctrl4.Name <> "triangle45_6" Then
                                triangle45_6.Enabled = 1
                                triangle45_6.Top = triangle45_1.Top
                                triangle45_6.Left = triangle45_1.Left
                                triangle45_6.Enabled = 1
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' One window opens per successful anchor. It is shown before its fields are filled, so the
        ' texts are written into a window that is already visible.
        If trg1 = 1 Then
            Dim frmcalculseul1 As calculseul = New calculseul
            frmcalculseul1.Show()
            ' Row 1 pairs the anchor's number (chiffre2d) with this piece's chiffre1g. If
            ' operation holds any value other than 1 to 4, no numbers and no sign are written to
            ' the row.
            If operation = 1 Then
                frmcalculseul1.chiffre1.Text = chiffre2d
                frmcalculseul1.chiffre2.Text = chiffre1g
                frmcalculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the row never asks for a
                ' negative result. Example: with chiffre2d = 1 and chiffre1g = 2, the row shows 2
                ' - 1. On a tie the Else branch runs, but the two numbers are the same anyway.
                If chiffre2d > chiffre1g Then
                    frmcalculseul1.chiffre1.Text = chiffre2d
                    frmcalculseul1.chiffre2.Text = chiffre1g
                Else
                    frmcalculseul1.chiffre1.Text = chiffre1g
                    frmcalculseul1.chiffre2.Text = chiffre2d
                End If
                frmcalculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the clock, and Rnd is in [0, 1). So 2 * Rnd() + 1 lies in
                ' [1, 3), and Int gives 1 or 2, each about half the time. This picks the order of
                ' the two factors.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    frmcalculseul1.chiffre1.Text = chiffre2d
                    frmcalculseul1.chiffre2.Text = chiffre1g
                Else
                    frmcalculseul1.chiffre1.Text = chiffre1g
                    frmcalculseul1.chiffre2.Text = chiffre2d
                End If
                frmcalculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its numbers the same way as subtraction, with the larger one as
                ' the dividend.
                If chiffre2d > chiffre1g Then
                    frmcalculseul1.chiffre1.Text = chiffre2d
                    frmcalculseul1.chiffre2.Text = chiffre1g
                Else
                    frmcalculseul1.chiffre1.Text = chiffre1g
                    frmcalculseul1.chiffre2.Text = chiffre2d
                End If
                frmcalculseul1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour was accepted. It pairs that
            ' neighbour's chiffre3g with this piece's chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    frmcalculseul1.chiffre3.Text = chiffre3g
                    frmcalculseul1.chiffre4.Text = chiffre1d
                    frmcalculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        frmcalculseul1.chiffre3.Text = chiffre3g
                        frmcalculseul1.chiffre4.Text = chiffre1d
                    Else
                        frmcalculseul1.chiffre3.Text = chiffre1d
                        frmcalculseul1.chiffre4.Text = chiffre3g
                    End If
                    frmcalculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frmcalculseul1.chiffre3.Text = chiffre3g
                        frmcalculseul1.chiffre4.Text = chiffre1d
                    Else
                        frmcalculseul1.chiffre3.Text = chiffre1d
                        frmcalculseul1.chiffre4.Text = chiffre3g
                    End If
                    frmcalculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        frmcalculseul1.chiffre3.Text = chiffre3g
                        frmcalculseul1.chiffre4.Text = chiffre1d
                    Else
                        frmcalculseul1.chiffre3.Text = chiffre1d
                        frmcalculseul1.chiffre4.Text = chiffre3g
                    End If
                    frmcalculseul1.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when the neighbour above was accepted. It pairs that
            ' neighbour's chiffre4b with this piece's chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    frmcalculseul1.chiffre5.Text = chiffre4b
                    frmcalculseul1.chiffre6.Text = chiffre1h
                    frmcalculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        frmcalculseul1.chiffre5.Text = chiffre4b
                        frmcalculseul1.chiffre6.Text = chiffre1h
                    Else
                        frmcalculseul1.chiffre5.Text = chiffre1h
                        frmcalculseul1.chiffre6.Text = chiffre4b
                    End If
                    frmcalculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frmcalculseul1.chiffre5.Text = chiffre4b
                        frmcalculseul1.chiffre6.Text = chiffre1h
                    Else
                        frmcalculseul1.chiffre5.Text = chiffre1h
                        frmcalculseul1.chiffre6.Text = chiffre4b
                    End If
                    frmcalculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        frmcalculseul1.chiffre5.Text = chiffre4b
                        frmcalculseul1.chiffre6.Text = chiffre1h
                    Else
                        frmcalculseul1.chiffre5.Text = chiffre1h
                        frmcalculseul1.chiffre6.Text = chiffre4b
                    End If
                    frmcalculseul1.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour shows "/" in place of its numbers, and its answer box is
            ' disabled, so only the real pairs can be answered.
            If trd1 = 0 Then
                frmcalculseul1.chiffre3.Text = "/"
                frmcalculseul1.chiffre4.Text = "/"
                frmcalculseul1.resultat2.Text = "/"
                frmcalculseul1.resultat2.Enabled = 0
            End If
            If trh1 = 0 Then
                frmcalculseul1.chiffre5.Text = "/"
                frmcalculseul1.chiffre6.Text = "/"
                frmcalculseul1.resultat3.Text = "/"
                frmcalculseul1.resultat3.Enabled = 0
            End If
            ' total is blanked and disabled only when row 1 is the only row. With one row there is
            ' nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                frmcalculseul1.total.Text = "/"
                frmcalculseul1.total.Enabled = 0
            End If

            ' When chiffremultiple is 1, each filled row gets a prefix label. For example,
            ' nombrechiffre = 3 gives "3 x". Rows without a neighbour keep whatever text their m
            ' labels already had.
            If chiffremultiple = 1 Then
                frmcalculseul1.m1.Text = nombrechiffre & " x"
                frmcalculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    frmcalculseul1.m3.Text = nombrechiffre & " x"
                    frmcalculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    frmcalculseul1.m5.Text = nombrechiffre & " x"
                    frmcalculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, run only when the right-side anchor failed. The piece now anchors 30
        ' pixels to the left of a placed piece, and that piece's "g" colour key is tested.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle45_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: candidate at Left 100, Top 200 and drop at Left 64, Top
                                ' 206 gives 64 - 70 = -6 and 6, both within 10, so the piece snaps
                                ' to Left 70, Top 200.
                                If ((triangle45_6.Top - ctrl.Top <= 10) And (triangle45_6.Top - ctrl.Top >= -10)) And ((triangle45_6.Left - (ctrl.Left - 30) <= 10) And (triangle45_6.Left - (ctrl.Left - 30) >= -10)) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle45_6.Top = ctrl.Top
                                        triangle45_6.Left = ctrl.Left - 30
                                        triangle45_6.Enabled = 0
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and is never
                                        ' cleared in this handler, so it still holds 1 on later
                                        ' releases.
                                        gauche = 1
                                    Else
                                        triangle45_6.Top = triangle45_1.Top
                                        triangle45_6.Left = triangle45_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The neighbour checked now is the one at Left - 30. Its "d" key is tested, and codes
            ' 1 to 4 are accepted.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If ((triangle45_6.Left - 30) = ctrl2.Left And triangle45_6.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle45_6.Top = triangle45_1.Top
                                            triangle45_6.Left = triangle45_1.Left
                                            triangle45_6.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The piece 53 pixels higher is checked exactly as in the first attempt, with its "b"
            ' key and only codes 2 or 4 accepted.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If ((triangle45_6.Top - 53) = ctrl3.Top And triangle45_6.Left = ctrl3.Left) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle45_6.Top = triangle45_1.Top
                                            triangle45_6.Left = triangle45_1.Left
                                            triangle45_6.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This scan repeats because the piece may have moved since the first occupied-cell
            ' check. A snap in this attempt places it on a new cell.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle45_6.Top = ctrl4.Top And triangle45_6.Left = ctrl4.Left And ctrl4.Name <> "triangle45_6" Then
                                    triangle45_6.Enabled = 1
                                    triangle45_6.Top = triangle45_1.Top
                                    triangle45_6.Left = triangle45_1.Left
                                    triangle45_6.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In this window, row 1 pairs the anchor's chiffre2g with chiffre1d, because the
            ' anchor lies on the right. Row 2 pairs chiffre3d with chiffre1g, and row 3 pairs
            ' chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim frmcalculseul2 As calculseul = New calculseul
                frmcalculseul2.Show()

                If operation = 1 Then
                    frmcalculseul2.chiffre1.Text = chiffre2g
                    frmcalculseul2.chiffre2.Text = chiffre1d
                    frmcalculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        frmcalculseul2.chiffre1.Text = chiffre2g
                        frmcalculseul2.chiffre2.Text = chiffre1d
                    Else
                        frmcalculseul2.chiffre1.Text = chiffre1d
                        frmcalculseul2.chiffre2.Text = chiffre2g
                    End If
                    frmcalculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frmcalculseul2.chiffre1.Text = chiffre2g
                        frmcalculseul2.chiffre2.Text = chiffre1d
                    Else
                        frmcalculseul2.chiffre1.Text = chiffre1d
                        frmcalculseul2.chiffre2.Text = chiffre2g
                    End If
                    frmcalculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        frmcalculseul2.chiffre1.Text = chiffre2g
                        frmcalculseul2.chiffre2.Text = chiffre1d
                    Else
                        frmcalculseul2.chiffre1.Text = chiffre1d
                        frmcalculseul2.chiffre2.Text = chiffre2g
                    End If
                    frmcalculseul2.signe1.Text = ":"
                End If

                ' Row 2 follows the same ordering rules as row 1: "+" keeps its order, "-" and ":"
                ' put the larger number first, and "x" picks the order at random.
                If trd2 = 1 Then
                    If operation = 1 Then
                        frmcalculseul2.chiffre3.Text = chiffre3d
                        frmcalculseul2.chiffre4.Text = chiffre1g
                        frmcalculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            frmcalculseul2.chiffre3.Text = chiffre3d
                            frmcalculseul2.chiffre4.Text = chiffre1g
                        Else
                            frmcalculseul2.chiffre3.Text = chiffre1g
                            frmcalculseul2.chiffre4.Text = chiffre3d
                        End If
                        frmcalculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frmcalculseul2.chiffre3.Text = chiffre3d
                            frmcalculseul2.chiffre4.Text = chiffre1g
                        Else
                            frmcalculseul2.chiffre3.Text = chiffre1g
                            frmcalculseul2.chiffre4.Text = chiffre3d
                        End If
                        frmcalculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            frmcalculseul2.chiffre3.Text = chiffre3d
                            frmcalculseul2.chiffre4.Text = chiffre1g
                        Else
                            frmcalculseul2.chiffre3.Text = chiffre1g
                            frmcalculseul2.chiffre4.Text = chiffre3d
                        End If
                        frmcalculseul2.signe2.Text = ":"
                    End If
                End If

                ' chiffre4b is shared with the first attempt. Here it is read only when trh2 is 1,
                ' which means it was just set at the check 53 pixels higher.
                If trh2 = 1 Then
                    If operation = 1 Then
                        frmcalculseul2.chiffre5.Text = chiffre4b
                        frmcalculseul2.chiffre6.Text = chiffre1h
                        frmcalculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            frmcalculseul2.chiffre5.Text = chiffre4b
                            frmcalculseul2.chiffre6.Text = chiffre1h
                        Else
                            frmcalculseul2.chiffre5.Text = chiffre1h
                            frmcalculseul2.chiffre6.Text = chiffre4b
                        End If
                        frmcalculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frmcalculseul2.chiffre5.Text = chiffre4b
                            frmcalculseul2.chiffre6.Text = chiffre1h
                        Else
                            frmcalculseul2.chiffre5.Text = chiffre1h
                            frmcalculseul2.chiffre6.Text = chiffre4b
                        End If
                        frmcalculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            frmcalculseul2.chiffre5.Text = chiffre4b
                            frmcalculseul2.chiffre6.Text = chiffre1h
                        Else
                            frmcalculseul2.chiffre5.Text = chiffre1h
                            frmcalculseul2.chiffre6.Text = chiffre4b
                        End If
                        frmcalculseul2.signe3.Text = ":"
                    End If
                End If

                ' The placeholders work as in the first window, keyed on this attempt's flags trd2
                ' and trh2.
                If trd2 = 0 Then
                    frmcalculseul2.chiffre3.Text = "/"
                    frmcalculseul2.chiffre4.Text = "/"
                    frmcalculseul2.resultat2.Text = "/"
                    frmcalculseul2.resultat2.Enabled = 0
                End If
                If trh2 = 0 Then
                    frmcalculseul2.chiffre5.Text = "/"
                    frmcalculseul2.chiffre6.Text = "/"
                    frmcalculseul2.resultat3.Text = "/"
                    frmcalculseul2.resultat3.Enabled = 0
                End If
                If trd2 = 0 And trh2 = 0 Then
                    frmcalculseul2.total.Text = "/"
                    frmcalculseul2.total.Enabled = 0
                End If

                ' Prefix labels go on the filled rows only, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    frmcalculseul2.m1.Text = nombrechiffre & " x"
                    frmcalculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        frmcalculseul2.m3.Text = nombrechiffre & " x"
                        frmcalculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        frmcalculseul2.m5.Text = nombrechiffre & " x"
                        frmcalculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Third attempt, run only when neither side anchor matched. The piece anchors 53 pixels
        ' below a placed piece, and that piece's "b" key is tested with codes 2 or 4 accepted.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle45_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: candidate at Top 100, Left 40 and drop at Top 158, Left
                                ' 45 gives 158 - 100 - 53 = 5 and 5, both within 10, so the piece
                                ' snaps to Top 153, Left 40.
                                If ((triangle45_6.Top - ctrl.Top - 53 <= 10) And (triangle45_6.Top - ctrl.Top - 53 >= -10)) And ((triangle45_6.Left - ctrl.Left <= 10) And (triangle45_6.Left - ctrl.Left >= -10)) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle45_6.Top = ctrl.Top + 53
                                        triangle45_6.Left = ctrl.Left
                                        triangle45_6.Enabled = 0
                                        trg3 = 1
                                    Else
                                        triangle45_6.Top = triangle45_1.Top
                                        triangle45_6.Left = triangle45_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After snapping below, the left neighbour at Left - 30 is checked. Its "d" key is
            ' tested, and codes 1 to 4 are accepted.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If ((triangle45_6.Left - 30) = ctrl2.Left And triangle45_6.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle45_6.Top = triangle45_1.Top
                                            triangle45_6.Left = triangle45_1.Left
                                            triangle45_6.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right neighbour at Left + 30 is recorded with the trh3 flag and chiffre4g. In
            ' this window row 3 therefore holds a side neighbour, not one above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If ((triangle45_6.Left + 30) = ctrl3.Left And triangle45_6.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle45_6.Top = triangle45_1.Top
                                            triangle45_6.Left = triangle45_1.Left
                                            triangle45_6.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the occupied-cell scan again, run for the position set in this third
            ' attempt.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle45_6.Top = ctrl4.Top And triangle45_6.Left = ctrl4.Left And ctrl4.Name <> "triangle45_6" Then
                                    triangle45_6.Enabled = 1
                                    triangle45_6.Top = triangle45_1.Top
                                    triangle45_6.Left = triangle45_1.Left
                                    triangle45_6.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the anchor above (chiffre2b) with chiffre1h. Row 2 pairs the left
            ' neighbour (chiffre3d) with chiffre1g, and row 3 pairs the right neighbour
            ' (chiffre4g) with chiffre1d.
            If trg3 = 1 Then
                Dim frmcalculseul3 As calculseul = New calculseul
                frmcalculseul3.Show()

                If operation = 1 Then
                    frmcalculseul3.chiffre1.Text = chiffre2b
                    frmcalculseul3.chiffre2.Text = chiffre1h
                    frmcalculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        frmcalculseul3.chiffre1.Text = chiffre2b
                        frmcalculseul3.chiffre2.Text = chiffre1h
                    Else
                        frmcalculseul3.chiffre1.Text = chiffre1h
                        frmcalculseul3.chiffre2.Text = chiffre2b
                    End If
                    frmcalculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frmcalculseul3.chiffre1.Text = chiffre2b
                        frmcalculseul3.chiffre2.Text = chiffre1h
                    Else
                        frmcalculseul3.chiffre1.Text = chiffre1h
                        frmcalculseul3.chiffre2.Text = chiffre2b
                    End If
                    frmcalculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        frmcalculseul3.chiffre1.Text = chiffre2b
                        frmcalculseul3.chiffre2.Text = chiffre1h
                    Else
                        frmcalculseul3.chiffre1.Text = chiffre1h
                        frmcalculseul3.chiffre2.Text = chiffre2b
                    End If
                    frmcalculseul3.signe1.Text = ":"
                End If

                ' Row 2 uses the same operation rules as the other windows.
                If trd3 = 1 Then
                    If operation = 1 Then
                        frmcalculseul3.chiffre3.Text = chiffre3d
                        frmcalculseul3.chiffre4.Text = chiffre1g
                        frmcalculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            frmcalculseul3.chiffre3.Text = chiffre3d
                            frmcalculseul3.chiffre4.Text = chiffre1g
                        Else
                            frmcalculseul3.chiffre3.Text = chiffre1g
                            frmcalculseul3.chiffre4.Text = chiffre3d
                        End If
                        frmcalculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frmcalculseul3.chiffre3.Text = chiffre3d
                            frmcalculseul3.chiffre4.Text = chiffre1g
                        Else
                            frmcalculseul3.chiffre3.Text = chiffre1g
                            frmcalculseul3.chiffre4.Text = chiffre3d
                        End If
                        frmcalculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            frmcalculseul3.chiffre3.Text = chiffre3d
                            frmcalculseul3.chiffre4.Text = chiffre1g
                        Else
                            frmcalculseul3.chiffre3.Text = chiffre1g
                            frmcalculseul3.chiffre4.Text = chiffre3d
                        End If
                        frmcalculseul3.signe2.Text = ":"
                    End If
                End If

                ' Row 3 takes its values from the right-hand check in this attempt, chiffre4g
                ' against chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        frmcalculseul3.chiffre5.Text = chiffre4g
                        frmcalculseul3.chiffre6.Text = chiffre1d
                        frmcalculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            frmcalculseul3.chiffre5.Text = chiffre4g
                            frmcalculseul3.chiffre6.Text = chiffre1d
                        Else
                            frmcalculseul3.chiffre5.Text = chiffre1d
                            frmcalculseul3.chiffre6.Text = chiffre4g
                        End If
                        frmcalculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frmcalculseul3.chiffre5.Text = chiffre4g
                            frmcalculseul3.chiffre6.Text = chiffre1d
                        Else
                            frmcalculseul3.chiffre5.Text = chiffre1d
                            frmcalculseul3.chiffre6.Text = chiffre4g
                        End If
                        frmcalculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            frmcalculseul3.chiffre5.Text = chiffre4g
                            frmcalculseul3.chiffre6.Text = chiffre1d
                        Else
                            frmcalculseul3.chiffre5.Text = chiffre1d
                            frmcalculseul3.chiffre6.Text = chiffre4g
                        End If
                        frmcalculseul3.signe3.Text = ":"
                    End If
                End If

                ' The placeholders and the disabled answer boxes follow trd3 and trh3.
                If trd3 = 0 Then
                    frmcalculseul3.chiffre3.Text = "/"
                    frmcalculseul3.chiffre4.Text = "/"
                    frmcalculseul3.resultat2.Text = "/"
                    frmcalculseul3.resultat2.Enabled = 0
                End If
                If trh3 = 0 Then
                    frmcalculseul3.chiffre5.Text = "/"
                    frmcalculseul3.chiffre6.Text = "/"
                    frmcalculseul3.resultat3.Text = "/"
                    frmcalculseul3.resultat3.Enabled = 0
                End If
                If trd3 = 0 And trh3 = 0 Then
                    frmcalculseul3.total.Text = "/"
                    frmcalculseul3.total.Enabled = 0
                End If

                ' Prefix labels go on the filled rows only, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    frmcalculseul3.m1.Text = nombrechiffre & " x"
                    frmcalculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        frmcalculseul3.m3.Text = nombrechiffre & " x"
                        frmcalculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        frmcalculseul3.m5.Text = nombrechiffre & " x"
                        frmcalculseul3.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' No attempt anchored, which covers drops too low or too far from any placed piece, so the
        ' piece goes back to triangle45_1's position with its Enabled state untouched.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle45_6.Top = triangle45_1.Top
            triangle45_6.Left = triangle45_1.Left
        End If
        ' Reached only when a window was opened. Every early Exit Sub skips this, so the counter
        ' rises by exactly one per accepted drop.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub

End Class
