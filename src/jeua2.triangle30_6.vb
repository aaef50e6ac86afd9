' Handles the mouse release on the draggable tile triangle30_6 and decides where it lands. It
' looks for an already placed odd-numbered tile to snap onto, trying three places in a fixed
' order: right of it, left of it, then below it. The first anchor found decides the placement, and
' the tile's fixed numbers (9, 4, 1) are paired with the numbers of the touching tiles. If the
' colours match, a new calculseul form opens with one row per matched pair. A colour mismatch, an
' overlap with a placed even-numbered tile, or no anchor at all sends the tile back to
' triangle30_1's position. The trg/trd/trh flags and chiffre fields carry the match results from
' each stage to the form-filling code, so the stages must keep their order.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Control flow: reset the flags, search for the anchor in up to three positions, search for
    ''' the two other neighbours, reject overlaps, then fill and show the form. Each stage can leave
    ''' early with Exit Sub, which skips the form and the counter at the end. The method only
    ''' changes state through form-level fields and controls; it returns nothing.
    ''' </summary>
    Private Sub triangle30_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle30_6.MouseUpEvent
        ' Releasing with button 2 hides this tile and shows triangle30_1 in front in its place.
        ' The placement check below does not run after a right release.
        If e.button = 2 Then
            triangle30_6.Visible = False
            triangle30_1.Visible = True
            triangle30_1.BringToFront()
            Exit Sub
        End If
        ' Only a button-1 release clears _mouseDown. Any other button besides 2 leaves the flag
        ' unchanged but still runs the full placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The flags are fields shared across releases, so they are zeroed here. Otherwise a
        ' previous drop's matches would leak into this drop's form rows and into the counter at
        ' the end.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0

        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this tile's own operands for the 'g', 'd' and 'h' pairings. Each is paired
        ' with the number read from the touching side of a neighbour.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1h = 1

        'recherche du cercle
        For a = 1 To 61
            ' Only odd indices 1, 3 and 5 are tried as anchors. Even-indexed tiles are only
            ' checked later for overlap.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' For each of the 61 × 3 candidate names, the loop walks every control in Panel1
                ' to find the one with that name. A name with no control simply matches nothing.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled tile counts as placed; this tile sets itself disabled when it
                        ' snaps, below. The Top test accepts only drops that are higher than one
                        ' tile height above socle1's top.
                        If ctrl.Enabled = False And triangle30_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the 8-character "triangle" prefix. For
                            ' example, "triangle12_3" gives "12_3", so couleur1 becomes
                            ' "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set just before this call, and couleur is tested right
                            ' after it. The call must stay between the two.
                            couleur_triangle()
                            ' The snap tolerance is ±10 px on both axes around the spot 30 px
                            ' right of the anchor. Example: anchor at Left 100, Top 200, and this
                            ' tile dropped at Left 135, Top 195. That gives 135 − 130 = 5 and 195
                            ' − 200 = −5, both in range, so the tile snaps to Left 130, Top 200.
                            If triangle30_6.Top - ctrl.Top <= 10 And triangle30_6.Top - ctrl.Top >= -10 And triangle30_6.Left - (ctrl.Left + 30) <= 10 And triangle30_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' A colour value of 4 is accepted alongside 2 here. Values 1 and 3
                                ' are accepted by the other side checks.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffre is set before chiffrage is called, and chiffred is
                                    ' read right after it. This is the anchor's number that is
                                    ' later paired with chiffre1g.
                                    chiffre2d = chiffred
                                    triangle30_6.Top = ctrl.Top
                                    triangle30_6.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed. That is the state every
                                    ' later scan requires of the other tiles, and the counter at
                                    ' the end depends on trg1.
                                    triangle30_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the tile returns to triangle30_1's
                                    ' position and the method ends, so no form opens and the
                                    ' counter does not change. Enabled was not changed yet on this
                                    ' path, so it is not restored.
                                    triangle30_6.Top = triangle30_1.Top
                                    triangle30_6.Left = triangle30_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'recherche du carré
        If trg1 = 1 Then
            ' Once the tile has snapped, positions are exact, so the neighbour tests below use
            ' equality rather than the ±10 tolerance.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The tile that matches here sits exactly 30 px to the right at
                                ' the same height. Example: this tile at Left 130 matches a tile
                                ' at Left 160.
                                If triangle30_6.Left + 30 = ctrl2.Left And triangle30_6.Top = ctrl2.Top Then
                                    ' The 'g' key accepts colour 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's number is kept for the second form row,
                                        ' where it is paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle30_6.Top = triangle30_1.Top
                                        triangle30_6.Left = triangle30_1.Left
                                        triangle30_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The tile that matches here sits exactly 53 px higher at the same
                                ' Left. Example: this tile at Top 200 matches a tile at Top 147.
                                If triangle30_6.Top - 53 = ctrl3.Top And triangle30_6.Left = ctrl3.Left Then
                                    ' The 'b' key accepts colour 3 or 4; its number becomes the
                                    ' third row's operand, paired with chiffre1h.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle30_6.Top = triangle30_1.Top
                                        triangle30_6.Left = triangle30_1.Left
                                        triangle30_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' This overlap check runs whether or not an anchor was found. It rejects the drop if any
        ' placed even-indexed tile has exactly this tile's Top and Left.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle30_6 itself falls in this scan (h = 30, i = 6), so it is
                            ' excluded by name. A placed tile is disabled, so without the
                            ' exclusion it would always match itself.
                            If triangle30_6.Top = ctrl4.Top And triangle30_6.Left = ctrl4.Left And ctrl4.Name <> "triangle30_6" Then
                                triangle30_6.Enabled = True
                                triangle30_6.Top = triangle30_1.Top
                                triangle30_6.Left = triangle30_1.Left
                                triangle30_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        If trg1 = 1 Then
            ' A new calculseul form is created for every accepted placement. Forms from earlier
            ' placements are not closed here.
            Dim calculseul2 As New calculseul

            ' The form is shown first and its labels are filled afterwards, on the already visible
            ' form.
            calculseul2.Show()

            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x", 4 is ":". Any other value
            ' leaves this row's operand and sign labels untouched.
            If operation = 1 Then
                calculseul2.chiffre1.Text = chiffre2d
                calculseul2.chiffre2.Text = chiffre1g
                calculseul2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the larger value by > goes first. Example: chiffre2d = 3 and chiffre1g =
                ' 9 give "9 - 3". When the two are equal, the Else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 × Rnd + 1 lies in [1, 3) and Int yields 1 or
                ' 2. The operand order for "x" is therefore chosen at random.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = ":"
            End If


            ' The second row is filled only if the neighbour found 30 px to the right matched. It
            ' uses the same sign rules as the first row, pairing chiffre3g with chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul2.chiffre3.Text = chiffre3g
                    calculseul2.chiffre4.Text = chiffre1d
                    calculseul2.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = ":"
                End If
            End If

            ' The third row is filled only if the neighbour found 53 px above matched, pairing
            ' chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul2.chiffre5.Text = chiffre4b
                    calculseul2.chiffre6.Text = chiffre1h
                    calculseul2.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                    Else
                        calculseul2.chiffre5.Text = chiffre1h
                        calculseul2.chiffre6.Text = chiffre4b
                    End If
                    calculseul2.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                    Else
                        calculseul2.chiffre5.Text = chiffre1h
                        calculseul2.chiffre6.Text = chiffre4b
                    End If
                    calculseul2.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                    Else
                        calculseul2.chiffre5.Text = chiffre1h
                        calculseul2.chiffre6.Text = chiffre4b
                    End If
                    calculseul2.signe3.Text = ":"
                End If

            End If
            ' Rows with no matching neighbour get "/" in every cell, and their result box is
            ' disabled.
            If trd1 = 0 Then
                calculseul2.chiffre3.Text = "/"
                calculseul2.chiffre4.Text = "/"
                calculseul2.resultat2.Text = "/"
                calculseul2.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul2.chiffre5.Text = "/"
                calculseul2.chiffre6.Text = "/"
                calculseul2.resultat3.Text = "/"
                calculseul2.resultat3.Enabled = False
            End If
            ' The total box is disabled only when the first row is the sole row.
            If trd1 = 0 And trh1 = 0 Then
                calculseul2.total.Text = "/"
                calculseul2.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's operand prefixes show nombrechiffre
            ' followed by " x". For example, nombrechiffre = 3 gives "3 x". Prefixes for rows
            ' marked "/" are left as they are.
            If chiffremultiple = 1 Then
                calculseul2.m1.Text = nombrechiffre & " x"
                calculseul2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul2.m3.Text = nombrechiffre & " x"
                    calculseul2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul2.m5.Text = nombrechiffre & " x"
                    calculseul2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        'gauche
        If trg1 = 0 Then
            ' The second placement stage runs only when no anchor was found for the right-hand
            ' position. The stage before would already have exited on a mismatch, so reaching here
            ' means there was no candidate within range.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle30_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This mirrors the first stage: the target spot is 30 px left of
                                ' the anchor, with ±10 px tolerance. Example: anchor at Left 100
                                ' means a drop at Left 65 gives 65 − 70 = −5, and the tile snaps
                                ' to Left 70.
                                If triangle30_6.Top - ctrl.Top <= 10 And triangle30_6.Top - ctrl.Top >= -10 And triangle30_6.Left - (ctrl.Left - 30) <= 10 And triangle30_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Here the anchor's 'g' key is tested, with colour 1 or 4
                                    ' accepted. The number goes to chiffre2g, paired later with
                                    ' chiffre1d.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle30_6.Top = ctrl.Top
                                        triangle30_6.Left = ctrl.Left - 30
                                        triangle30_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 here and is not read anywhere in this
                                        ' method.
                                        gauche = 1
                                    Else
                                        triangle30_6.Top = triangle30_1.Top
                                        triangle30_6.Left = triangle30_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' From this placement, the tile found 30 px further left supplies the 'd' key for the
            ' second row.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' An exact match requires the other tile's Left to equal this
                                    ' tile's Left − 30, at the same Top.
                                    If triangle30_6.Left - 30 = ctrl2.Left And triangle30_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle30_6.Top = triangle30_1.Top
                                            triangle30_6.Left = triangle30_1.Left
                                            triangle30_6.Enabled = True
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
                                    ' This check is the same 53 px-above test as in the first
                                    ' stage. It writes trh2 and reuses chiffre4b.
                                    If triangle30_6.Top - 53 = ctrl3.Top And triangle30_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle30_6.Top = triangle30_1.Top
                                            triangle30_6.Left = triangle30_1.Left
                                            triangle30_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated because this stage may have moved the tile to a new
            ' snapped position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle30_6.Top = ctrl4.Top And triangle30_6.Left = ctrl4.Left And ctrl4.Name <> "triangle30_6" Then
                                    triangle30_6.Enabled = True
                                    triangle30_6.Top = triangle30_1.Top
                                    triangle30_6.Left = triangle30_1.Left
                                    triangle30_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form rows pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and chiffre4b
            ' with chiffre1h.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul

                calculseul2.Show()

                ' The first row pairs the anchor's 'g' number with this tile's chiffre1d (4).
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If

                ' The second row appears only if the left neighbour's 'd' key matched, pairing it
                ' with chiffre1g (9).
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If

                ' The third row appears only if the tile above matched, pairing chiffre4b with
                ' chiffre1h (1).
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If
                ' The "/" filling and the disabling of the total follow the same rules as in the
                ' first stage, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If

                ' The prefix rule is the same as in the first stage, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The third stage runs only when neither side placement found an anchor. It tries to hang
        ' the tile 53 px below an odd tile.
        If trg1 = 0 And trg2 = 0 Then

            'bas 
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' As in the other anchor searches, the drop must be more than one tile
                            ' height above socle1's top.
                            If ctrl.Enabled = False And triangle30_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is 53 px below the anchor, at the same Left, with ±10
                                ' px tolerance. Example: anchor at Top 100 and a drop at Top 158
                                ' give 158 − 100 − 53 = 5, so the tile snaps to Top 153.
                                If triangle30_6.Top - ctrl.Top - 53 <= 10 And triangle30_6.Top - ctrl.Top - 53 >= -10 And triangle30_6.Left - ctrl.Left <= 10 And triangle30_6.Left - ctrl.Left >= -10 Then
                                    ' The anchor's 'b' key must be colour 3 or 4. Its number
                                    ' becomes chiffre2b, paired with chiffre1h.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle30_6.Top = ctrl.Top + 53
                                        triangle30_6.Left = ctrl.Left
                                        triangle30_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle30_6.Top = triangle30_1.Top
                                        triangle30_6.Left = triangle30_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            'carré
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' In this stage the tile 30 px to the left supplies the 'd'
                                    ' key. Its number goes to chiffre3d, paired with chiffre1g.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle30_6.Left - 30 = ctrl2.Left And triangle30_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle30_6.Top = triangle30_1.Top
                                            triangle30_6.Left = triangle30_1.Left
                                            triangle30_6.Enabled = True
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
                                    ' The tile 30 px to the right supplies the 'g' key, accepted
                                    ' on colour 1 or 4. Its number becomes chiffre4g, paired with
                                    ' chiffre1d.
                                    If triangle30_6.Left + 30 = ctrl3.Left And triangle30_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle30_6.Top = triangle30_1.Top
                                            triangle30_6.Left = triangle30_1.Left
                                            triangle30_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check runs again at the position this stage snapped to.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle30_6.Top = ctrl4.Top And triangle30_6.Left = ctrl4.Left And ctrl4.Name <> "triangle30_6" Then
                                    triangle30_6.Enabled = True
                                    triangle30_6.Top = triangle30_1.Top
                                    triangle30_6.Left = triangle30_1.Left
                                    triangle30_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The rows pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g with
            ' chiffre1d.
            If trg3 = 1 Then
                Dim calculseul2 As New calculseul

                calculseul2.Show()

                ' The first row uses the anchor above and this tile's chiffre1h (1).
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2b
                    calculseul2.chiffre2.Text = chiffre1h
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul2.chiffre1.Text = chiffre2b
                        calculseul2.chiffre2.Text = chiffre1h
                    Else
                        calculseul2.chiffre1.Text = chiffre1h
                        calculseul2.chiffre2.Text = chiffre2b
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2b
                        calculseul2.chiffre2.Text = chiffre1h
                    Else
                        calculseul2.chiffre1.Text = chiffre1h
                        calculseul2.chiffre2.Text = chiffre2b
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul2.chiffre1.Text = chiffre2b
                        calculseul2.chiffre2.Text = chiffre1h
                    Else
                        calculseul2.chiffre1.Text = chiffre1h
                        calculseul2.chiffre2.Text = chiffre2b
                    End If
                    calculseul2.signe1.Text = ":"
                End If

                ' The second row is filled only if the left neighbour matched.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If

                ' The third row is filled only if the right neighbour matched.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4g
                        calculseul2.chiffre6.Text = chiffre1d
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul2.chiffre5.Text = chiffre4g
                            calculseul2.chiffre6.Text = chiffre1d
                        Else
                            calculseul2.chiffre5.Text = chiffre1d
                            calculseul2.chiffre6.Text = chiffre4g
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4g
                            calculseul2.chiffre6.Text = chiffre1d
                        Else
                            calculseul2.chiffre5.Text = chiffre1d
                            calculseul2.chiffre6.Text = chiffre4g
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul2.chiffre5.Text = chiffre4g
                            calculseul2.chiffre6.Text = chiffre1d
                        Else
                            calculseul2.chiffre5.Text = chiffre1d
                            calculseul2.chiffre6.Text = chiffre4g
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If
                ' The empty-row markers and the total disabling are keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If

                ' The prefix rule is the same as in the other stages, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' If no stage found an anchor within range, the tile goes back to triangle30_1's position.
        ' This also covers drops rejected only by the socle1 height test.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle30_6.Top = triangle30_1.Top
            triangle30_6.Left = triangle30_1.Left
        End If

        ' Every successful placement adds one to compteurtriangle, and the new count is written to
        ' compteur. Early exits never reach this line, so rejected drops are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
