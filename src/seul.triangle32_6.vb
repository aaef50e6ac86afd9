' Handles a mouse-button release over the triangle tile triangle32_6 on the form seul. It tries to
' snap the tile against a tile already placed in Panel1, checks the colour codes of the sides that
' touch, and, when the drop is accepted, opens a calculseul window whose exercises are built from
' the numbers on those sides. Three placements are tried in order: to the right of a placed tile,
' to its left, then below it. The first placement that finds an anchor decides the rest. Colour
' and number lookups go through couleur_triangle and chiffrage, driven by the shared strings
' couleur1 and chiffre, after which the code reads couleur and chiffreg, chiffred or chiffreb. A
' rejected drop sends the tile back to where triangle32_1 sits, and an accepted one increments the
' placed-tile counter.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each placement attempt runs the same four stages: an anchor scan that snaps the tile next to
    ''' a disabled tile, up to two neighbour scans that compare exact coordinates against the
    ''' snapped position, an overlap scan, and finally the exercise form. Every rejection leaves
    ''' through Exit Sub before the form is created, so a calculseul window opens only for a drop
    ''' that passed all the scans of its branch.
    ''' </summary>
    Private Sub triangle32_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle32_6.MouseUpEvent
        ' A right click swaps this tile for triangle32_1. It leaves the handler, so the placement
        ' search below does not run for triangle32_6.
        If e.button = vbRightButton Then
            triangle32_6.Visible = False
            triangle32_1.Visible = True
            triangle32_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A middle-button release leaves that flag as it
        ' was but still runs the whole placement search below.
        If e.button = vbLeftButton Then _mouseDown = False

        ' These flags persist between calls, so they are zeroed here. The suffix 1, 2 or 3 names
        ' the placement branch (right of, left of, below an anchor). trg marks the anchor found,
        ' and trd and trh mark the two optional neighbours. The branch guards and the final
        ' fallback and counter tests read them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The dropped tile carries the number 1 on each of its three sides. These values are
        ' paired with the neighbours' numbers when the exercise rows are filled in.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1h = 1

        ' The anchor scan covers only odd-indexed names, 61 groups times the indices 1, 3 and 5,
        ' which gives 183 names. Each name is compared against the Name of every control in
        ' Panel1, so the cost grows with both counts.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a tile already on the board, because this
                        ' handler disables triangle32_6 once it snaps. Anchoring is allowed only
                        ' while the dropped tile's Top is above socle1's Top minus one tile height
                        ' (triangle1_1.Height). The neighbour scans further down do not apply this
                        ' height limit.
                        If ctrl.Enabled = False And triangle32_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the group_index suffix. For example, "triangle32_1" becomes "32_1",
                            ' so couleur1 becomes "coul32_1d". The trailing letter picks the
                            ' anchor's side: "d" here, because the tile is placed to the anchor's
                            ' right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur_triangle is called right after couleur1 is set, and the test
                            ' below reads couleur. Keep this order if the key is built
                            ' differently.
                            couleur_triangle()
                            ' The snap target is 30 px to the right of the anchor at the same Top,
                            ' with a tolerance of ±10 px on each axis. Example: the anchor is at
                            ' Left 100, Top 200 and the tile is dropped at Left 137, Top 195. Then
                            ' 137 − 130 = 7 and 195 − 200 = −5, both within range, so the tile
                            ' snaps to Left 130, Top 200.
                            If triangle32_6.Top - ctrl.Top <= 10 And triangle32_6.Top - ctrl.Top >= -10 And triangle32_6.Left - (ctrl.Left + 30) <= 10 And triangle32_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Each side test accepts that side's own code (1 for "g", 2 for
                                ' "d", 3 for "b") or the code 4, which is accepted by every side
                                ' test in this handler.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is fed the same side key as the colour lookup, and
                                    ' the anchor's right-side number is then taken from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle32_6.Top = ctrl.Top
                                    triangle32_6.Left = ctrl.Left + 30
                                    ' After the tile is disabled, other tiles' scans see it as
                                    ' placed. It is also why the overlap scans must exclude
                                    ' triangle32_6 by name.
                                    triangle32_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' If the colour does not match, the tile goes back to
                                    ' triangle32_1's position and the handler ends. No form opens
                                    ' and the counter does not change.
                                    triangle32_6.Top = triangle32_1.Top
                                    triangle32_6.Left = triangle32_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        'triangle droite
        If trg1 = 1 Then
            ' The scan for a right-hand neighbour looks for a placed tile exactly 30 px further
            ' right at the same Top. Exact equality works only because the anchor scan set the
            ' tile's coordinates to whole snapped values. Example: a tile snapped to Left 130, Top
            ' 200 matches a neighbour at Left 160, Top 200.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour touches the tile with its left side, so the key
                                ' ends in "g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle32_6.Left + 30 = ctrl2.Left And triangle32_6.Top = ctrl2.Top Then
                                    ' If the neighbour's left side carries code 1 or 4, its number
                                    ' is stored for exercise row 2. Any other code rejects the
                                    ' whole drop.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle32_6.Top = triangle32_1.Top
                                        triangle32_6.Left = triangle32_1.Left
                                        ' The tile was disabled when it snapped, so a rejection
                                        ' must re-enable it. Otherwise the tile would stay marked
                                        ' as placed at triangle32_1's spot.
                                        triangle32_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The scan for a tile above requires a placed tile exactly 53 px higher at the same Left,
        ' which is the row spacing also used by the below-anchor branch. Example: a tile at Top
        ' 200 matches one at Top 147. That tile's bottom side ("b") must be 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle32_6.Top - 53 = ctrl3.Top And triangle32_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is also written by the left-of-anchor branch.
                                        ' Each branch reads it only after its own scan has set
                                        ' trh.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle32_6.Top = triangle32_1.Top
                                        triangle32_6.Left = triangle32_1.Left
                                        triangle32_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' The overlap scan covers only even-indexed names (2, 4, 6). It rejects the drop if such a
        ' disabled tile sits at exactly the same Left and Top. It runs even when no anchor was
        ' found in this branch.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle32_6 is itself an even-indexed name and is disabled after
                            ' snapping, so without this name exclusion it would match its own
                            ' position and every snapped drop would be rejected.
                            If triangle32_6.Top = ctrl4.Top And triangle32_6.Left = ctrl4.Left And (Not ctrl4.Name = "triangle32_6") Then
                                triangle32_6.Enabled = True

                                triangle32_6.Top = triangle32_1.Top
                                triangle32_6.Left = triangle32_1.Left
                                triangle32_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'operation seul
        If trg1 = 1 Then


            ' The form is built only after every scan of this branch has passed. Timer2 is started
            ' and valide shows "1" whenever an exercise window is opened, in all three branches.
            Dim combinseul As New calculseul
            combinseul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' The operation field picks the sign for every row: 1 gives "+", 2 gives "-", 3 gives
            ' "x", 4 gives ":". Any other value leaves the sign and the numbers of that row unset.
            If operation = 1 Then
                combinseul.chiffre1.Text = chiffre2d
                combinseul.chiffre2.Text = chiffre1g
                combinseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division, the larger value goes first. Example: with
                ' chiffre2d = 7 and chiffre1g = 1, the row reads 7 − 1. With chiffre2d = 1, it
                ' reads 1 − 1 with chiffre1g first.
                If chiffre2d > chiffre1g Then
                    combinseul.chiffre1.Text = chiffre2d
                    combinseul.chiffre2.Text = chiffre1g
                Else
                    combinseul.chiffre1.Text = chiffre1g
                    combinseul.chiffre2.Text = chiffre2d
                End If
                combinseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2·Rnd + 1) yields 1 or 2, and the factors
                ' of the multiplication are shown in a random order. Randomize reseeds the
                ' generator before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    combinseul.chiffre1.Text = chiffre2d
                    combinseul.chiffre2.Text = chiffre1g
                Else
                    combinseul.chiffre1.Text = chiffre1g
                    combinseul.chiffre2.Text = chiffre2d
                End If
                combinseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    combinseul.chiffre1.Text = chiffre2d
                    combinseul.chiffre2.Text = chiffre1g
                Else
                    combinseul.chiffre1.Text = chiffre1g
                    combinseul.chiffre2.Text = chiffre2d
                End If
                combinseul.signe1.Text = ":"
            End If
            ' Row 2 pairs the right-hand neighbour's left-side number with the tile's right-side
            ' number, chiffre1d. It is filled only when that neighbour was accepted.
            If trd1 = 1 Then


                If operation = 1 Then
                    combinseul.chiffre3.Text = chiffre3g
                    combinseul.chiffre4.Text = chiffre1d
                    combinseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        combinseul.chiffre3.Text = chiffre3g
                        combinseul.chiffre4.Text = chiffre1d
                    Else
                        combinseul.chiffre3.Text = chiffre1d
                        combinseul.chiffre4.Text = chiffre3g
                    End If
                    combinseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        combinseul.chiffre3.Text = chiffre3g
                        combinseul.chiffre4.Text = chiffre1d
                    Else
                        combinseul.chiffre3.Text = chiffre1d
                        combinseul.chiffre4.Text = chiffre3g
                    End If
                    combinseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        combinseul.chiffre3.Text = chiffre3g
                        combinseul.chiffre4.Text = chiffre1d
                    Else
                        combinseul.chiffre3.Text = chiffre1d
                        combinseul.chiffre4.Text = chiffre3g
                    End If
                    combinseul.signe2.Text = ":"
                End If

            End If

            ' Row 3 pairs the upper tile's bottom number with the tile's top number, chiffre1h.
            If trh1 = 1 Then


                If operation = 1 Then
                    combinseul.chiffre5.Text = chiffre4b
                    combinseul.chiffre6.Text = chiffre1h
                    combinseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        combinseul.chiffre5.Text = chiffre4b
                        combinseul.chiffre6.Text = chiffre1h
                    Else
                        combinseul.chiffre5.Text = chiffre1h
                        combinseul.chiffre6.Text = chiffre4b
                    End If
                    combinseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        combinseul.chiffre5.Text = chiffre4b
                        combinseul.chiffre6.Text = chiffre1h
                    Else
                        combinseul.chiffre5.Text = chiffre1h
                        combinseul.chiffre6.Text = chiffre4b
                    End If
                    combinseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        combinseul.chiffre5.Text = chiffre4b
                        combinseul.chiffre6.Text = chiffre1h
                    Else
                        combinseul.chiffre5.Text = chiffre1h
                        combinseul.chiffre6.Text = chiffre4b
                    End If
                    combinseul.signe3.Text = ":"
                End If

            End If
            ' Rows with no matching neighbour are marked "/" and their answer box is disabled, so
            ' only the rows built from real contacts can be answered.
            If trd1 = 0 Then
                combinseul.chiffre3.Text = "/"
                combinseul.chiffre4.Text = "/"
                combinseul.resultat2.Text = "/"
                combinseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                combinseul.chiffre5.Text = "/"
                combinseul.chiffre6.Text = "/"
                combinseul.resultat3.Text = "/"
                combinseul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both optional rows are missing. With at least
            ' one extra row present, it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                combinseul.total.Text = "/"
                combinseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, a multiplier label nombrechiffre followed by " x" is
            ' shown beside each number of every row that was filled, and the labels of missing
            ' rows are left as they were.
            If chiffremultiple = 1 Then
                combinseul.m1.Text = nombrechiffre & " x"

                combinseul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    combinseul.m3.Text = nombrechiffre & " x"

                    combinseul.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then

                    combinseul.m5.Text = nombrechiffre & " x"

                    combinseul.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If
        ' The left-of-anchor branch is tried only when the right-of-anchor scan found no anchor.
        ' It reuses the same anchor names but targets the anchor's left side ("g").
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle32_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()
                                ' The snap target is 30 px to the left of the anchor. Example: the
                                ' anchor is at Left 100, Top 200 and the tile is dropped at Left
                                ' 64, Top 208. Then 64 − 70 = −6 and 208 − 200 = 8, so the tile
                                ' snaps to Left 70, Top 200.
                                If triangle32_6.Top - ctrl.Top <= 10 And triangle32_6.Top - ctrl.Top >= -10 And triangle32_6.Left - (ctrl.Left - 30) <= 10 And triangle32_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle32_6.Top = ctrl.Top
                                        triangle32_6.Left = ctrl.Left - 30
                                        triangle32_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here and is not cleared anywhere in
                                        ' this handler, so it keeps its value across later drops.
                                        gauche = 1
                                    Else
                                        triangle32_6.Top = triangle32_1.Top
                                        triangle32_6.Left = triangle32_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'triangle droite
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The neighbour scan in this branch looks 30 px further left,
                                    ' on the far side from the anchor. That tile's right side
                                    ' ("d") must be 2 or 4, and its number goes to chiffre3d for
                                    ' row 2.
                                    If triangle32_6.Left - 30 = ctrl2.Left And triangle32_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle32_6.Top = triangle32_1.Top
                                            triangle32_6.Left = triangle32_1.Left
                                            triangle32_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle haut
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' As in the first branch, a tile exactly 53 px above must show
                                    ' 3 or 4 on its bottom side. Its number fills row 3 through
                                    ' the shared chiffre4b.
                                    If triangle32_6.Top - 53 = ctrl3.Top And triangle32_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle32_6.Top = triangle32_1.Top
                                            triangle32_6.Left = triangle32_1.Left
                                            triangle32_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle bas
            For h = 1 To 61
                ' This is the same even-index overlap test as in the first branch. The tile has
                ' already snapped here, so excluding its own name is again required.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle32_6.Top = ctrl4.Top And triangle32_6.Left = ctrl4.Left And (Not ctrl4.Name = "triangle32_6") Then
                                    triangle32_6.Enabled = True

                                    triangle32_6.Top = triangle32_1.Top
                                    triangle32_6.Left = triangle32_1.Left
                                    triangle32_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'operation
            If trg2 = 1 Then

                ' In this branch, row 1 pairs the anchor's left number chiffre2g with the tile's
                ' right number chiffre1d. Row 2 pairs chiffre3d with chiffre1g, and row 3 pairs
                ' chiffre4b with chiffre1h.
                Dim combinseul As New calculseul
                combinseul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    combinseul.chiffre1.Text = chiffre2g
                    combinseul.chiffre2.Text = chiffre1d
                    combinseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger value again comes first for subtraction, and the same rule holds
                    ' for division below.
                    If chiffre2g > chiffre1d Then
                        combinseul.chiffre1.Text = chiffre2g
                        combinseul.chiffre2.Text = chiffre1d
                    Else
                        combinseul.chiffre1.Text = chiffre1d
                        combinseul.chiffre2.Text = chiffre2g
                    End If
                    combinseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        combinseul.chiffre1.Text = chiffre2g
                        combinseul.chiffre2.Text = chiffre1d
                    Else
                        combinseul.chiffre1.Text = chiffre1d
                        combinseul.chiffre2.Text = chiffre2g
                    End If
                    combinseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        combinseul.chiffre1.Text = chiffre2g
                        combinseul.chiffre2.Text = chiffre1d
                    Else
                        combinseul.chiffre1.Text = chiffre1d
                        combinseul.chiffre2.Text = chiffre2g
                    End If
                    combinseul.signe1.Text = ":"
                End If
                ' Row 2 is built only when the far-left neighbour was accepted. Otherwise it is
                ' marked "/" further down.
                If trd2 = 1 Then
                    If operation = 1 Then
                        combinseul.chiffre3.Text = chiffre3d
                        combinseul.chiffre4.Text = chiffre1g
                        combinseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            combinseul.chiffre3.Text = chiffre3d
                            combinseul.chiffre4.Text = chiffre1g
                        Else
                            combinseul.chiffre3.Text = chiffre1g
                            combinseul.chiffre4.Text = chiffre3d
                        End If
                        combinseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            combinseul.chiffre3.Text = chiffre3d
                            combinseul.chiffre4.Text = chiffre1g
                        Else
                            combinseul.chiffre3.Text = chiffre1g
                            combinseul.chiffre4.Text = chiffre3d
                        End If
                        combinseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            combinseul.chiffre3.Text = chiffre3d
                            combinseul.chiffre4.Text = chiffre1g
                        Else
                            combinseul.chiffre3.Text = chiffre1g
                            combinseul.chiffre4.Text = chiffre3d
                        End If
                        combinseul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then


                    If operation = 1 Then
                        combinseul.chiffre5.Text = chiffre4b
                        combinseul.chiffre6.Text = chiffre1h
                        combinseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            combinseul.chiffre5.Text = chiffre4b
                            combinseul.chiffre6.Text = chiffre1h
                        Else
                            combinseul.chiffre5.Text = chiffre1h
                            combinseul.chiffre6.Text = chiffre4b
                        End If
                        combinseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            combinseul.chiffre5.Text = chiffre4b
                            combinseul.chiffre6.Text = chiffre1h
                        Else
                            combinseul.chiffre5.Text = chiffre1h
                            combinseul.chiffre6.Text = chiffre4b
                        End If
                        combinseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            combinseul.chiffre5.Text = chiffre4b
                            combinseul.chiffre6.Text = chiffre1h
                        Else
                            combinseul.chiffre5.Text = chiffre1h
                            combinseul.chiffre6.Text = chiffre4b
                        End If
                        combinseul.signe3.Text = ":"
                    End If
                End If
                ' Each missing optional row of this branch is cleared and disabled exactly as in
                ' the first branch.
                If trd2 = 0 Then
                    combinseul.chiffre3.Text = "/"
                    combinseul.chiffre4.Text = "/"
                    combinseul.resultat2.Text = "/"
                    combinseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    combinseul.chiffre5.Text = "/"
                    combinseul.chiffre6.Text = "/"
                    combinseul.resultat3.Text = "/"
                    combinseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    combinseul.total.Text = "/"
                    combinseul.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule as in the first branch, keyed on trd2
                ' and trh2.
                If chiffremultiple = 1 Then
                    combinseul.m1.Text = nombrechiffre & " x"

                    combinseul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        combinseul.m3.Text = nombrechiffre & " x"

                        combinseul.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then

                        combinseul.m5.Text = nombrechiffre & " x"

                        combinseul.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If
        End If

        ' The below-anchor branch is reached only when neither side placement found an anchor. The
        ' tile is then tested against the anchor's bottom side ("b").
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle32_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()
                                ' The snap target is 53 px below the anchor at the same Left,
                                ' within ±10 px. Example: the anchor is at Top 200, Left 100 and
                                ' the tile is dropped at Top 258, Left 95. Then 258 − 200 − 53 = 5
                                ' and 95 − 100 = −5, so the tile snaps to Top 253, Left 100.
                                If triangle32_6.Top - ctrl.Top - 53 <= 10 And triangle32_6.Top - ctrl.Top - 53 >= -10 And triangle32_6.Left - ctrl.Left <= 10 And triangle32_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Placing the tile at exactly 53 px below the anchor keeps
                                        ' the exact-coordinate neighbour tests below valid.
                                        triangle32_6.Top = ctrl.Top + 53
                                        triangle32_6.Left = ctrl.Left
                                        triangle32_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle32_6.Top = triangle32_1.Top
                                        triangle32_6.Left = triangle32_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'triangle droite
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    ' A tile exactly 30 px to the left at the same Top must show 2
                                    ' or 4 on its right side. Its number fills row 2 through
                                    ' chiffre3d, which is shared with the left-of-anchor branch.
                                    If triangle32_6.Left - 30 = ctrl2.Left And triangle32_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle32_6.Top = triangle32_1.Top
                                            triangle32_6.Left = triangle32_1.Left
                                            triangle32_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle gauche
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()
                                    ' This scan checks the tile 30 px to the right, whose left
                                    ' side ("g") must be 1 or 4. Its number goes to chiffre4g and
                                    ' fills row 3.
                                    If triangle32_6.Left + 30 = ctrl3.Left And triangle32_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle32_6.Top = triangle32_1.Top
                                            triangle32_6.Left = triangle32_1.Left
                                            triangle32_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle bas
            For h = 1 To 61
                ' This is the same even-index overlap rejection used by the other two branches.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle32_6.Top = ctrl4.Top And triangle32_6.Left = ctrl4.Left And (Not ctrl4.Name = "triangle32_6") Then
                                    triangle32_6.Enabled = True

                                    triangle32_6.Top = triangle32_1.Top
                                    triangle32_6.Left = triangle32_1.Left
                                    triangle32_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Row 1 here pairs the anchor's bottom number chiffre2b with the tile's top number
            ' chiffre1h.
            If trg3 = 1 Then

                Dim combinseul As New calculseul
                combinseul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    combinseul.chiffre1.Text = chiffre2b
                    combinseul.chiffre2.Text = chiffre1h
                    combinseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        combinseul.chiffre1.Text = chiffre2b
                        combinseul.chiffre2.Text = chiffre1h
                    Else
                        combinseul.chiffre1.Text = chiffre1h
                        combinseul.chiffre2.Text = chiffre2b
                    End If
                    combinseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        combinseul.chiffre1.Text = chiffre2b
                        combinseul.chiffre2.Text = chiffre1h
                    Else
                        combinseul.chiffre1.Text = chiffre1h
                        combinseul.chiffre2.Text = chiffre2b
                    End If
                    combinseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        combinseul.chiffre1.Text = chiffre2b
                        combinseul.chiffre2.Text = chiffre1h
                    Else
                        combinseul.chiffre1.Text = chiffre1h
                        combinseul.chiffre2.Text = chiffre2b
                    End If
                    combinseul.signe1.Text = ":"
                End If

                ' Row 2 pairs the left neighbour's right-side number chiffre3d with the tile's
                ' left number chiffre1g.
                If trd3 = 1 Then


                    If operation = 1 Then
                        combinseul.chiffre3.Text = chiffre3d
                        combinseul.chiffre4.Text = chiffre1g
                        combinseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            combinseul.chiffre3.Text = chiffre3d
                            combinseul.chiffre4.Text = chiffre1g
                        Else
                            combinseul.chiffre3.Text = chiffre1g
                            combinseul.chiffre4.Text = chiffre3d
                        End If
                        combinseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            combinseul.chiffre3.Text = chiffre3d
                            combinseul.chiffre4.Text = chiffre1g
                        Else
                            combinseul.chiffre3.Text = chiffre1g
                            combinseul.chiffre4.Text = chiffre3d
                        End If
                        combinseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            combinseul.chiffre3.Text = chiffre3d
                            combinseul.chiffre4.Text = chiffre1g
                        Else
                            combinseul.chiffre3.Text = chiffre1g
                            combinseul.chiffre4.Text = chiffre3d
                        End If
                        combinseul.signe2.Text = ":"
                    End If
                End If

                ' Row 3 pairs the right neighbour's left-side number chiffre4g with the tile's
                ' right number chiffre1d.
                If trh3 = 1 Then


                    If operation = 1 Then
                        combinseul.chiffre5.Text = chiffre4g
                        combinseul.chiffre6.Text = chiffre1d
                        combinseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            combinseul.chiffre5.Text = chiffre4g
                            combinseul.chiffre6.Text = chiffre1d
                        Else
                            combinseul.chiffre5.Text = chiffre1d
                            combinseul.chiffre6.Text = chiffre4g
                        End If
                        combinseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            combinseul.chiffre5.Text = chiffre4g
                            combinseul.chiffre6.Text = chiffre1d
                        Else
                            combinseul.chiffre5.Text = chiffre1d
                            combinseul.chiffre6.Text = chiffre4g
                        End If
                        combinseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            combinseul.chiffre5.Text = chiffre4g
                            combinseul.chiffre6.Text = chiffre1d
                        Else
                            combinseul.chiffre5.Text = chiffre1d
                            combinseul.chiffre6.Text = chiffre4g
                        End If
                        combinseul.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are cleared and disabled, and the total box only when both are
                ' missing, as in the other branches.
                If trd3 = 0 Then
                    combinseul.chiffre3.Text = "/"
                    combinseul.chiffre4.Text = "/"
                    combinseul.resultat2.Text = "/"
                    combinseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    combinseul.chiffre5.Text = "/"
                    combinseul.chiffre6.Text = "/"
                    combinseul.resultat3.Text = "/"
                    combinseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    combinseul.total.Text = "/"
                    combinseul.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule as the other branches, keyed on trd3
                ' and trh3.
                If chiffremultiple = 1 Then
                    combinseul.m1.Text = nombrechiffre & " x"

                    combinseul.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        combinseul.m3.Text = nombrechiffre & " x"

                        combinseul.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then

                        combinseul.m5.Text = nombrechiffre & " x"

                        combinseul.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If

        End If
        ' If no branch found an anchor, the tile is simply returned to triangle32_1's position,
        ' and the counter below is not touched.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle32_6.Top = triangle32_1.Top
            triangle32_6.Left = triangle32_1.Left

        End If
        ' The counter rises by exactly one per accepted drop, because at most one branch can set
        ' its anchor flag. Rejected drops have already left through Exit Sub before reaching this
        ' line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
