' Handles the mouse release on the draggable triangle tile triangle40_5 and tries to snap it onto
' the board next to a tile that is already placed. Placed tiles are controls in Panel1 whose
' Enabled is False. The tile is tried in three ways, in order: to the right of a placed tile, to
' its left, then above it, and each later way runs only if the earlier ones found no anchor. After
' snapping, it checks the neighbours on the other side and below (or beside), rejects any edge
' whose colour code does not match, and fills a new calculseul window with one arithmetic exercise
' per touching edge. A successful snap bumps the shared placement counter, and every rejection
' sends the tile back to where triangle40_2 sits.
Partial Public Class jeua2

    Inherits System.Windows.Forms.Form

    Private Sub triangle40_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle40_5.MouseUpEvent

        ' Each snapping branch shows its own calculseul window, and at most one branch reaches
        ' that point in a call, because branch two needs trg1 = 0 and branch three needs trg1 and
        ' trg2 both 0.
        Dim resultatcalculseul As calculseul
        Dim resultatcalculseul2 As calculseul
        Dim resultatcalculseul3 As calculseul

        ' A right click hides this tile and brings triangle40_6 forward. The handler leaves here, so
        ' the placement checks below do not run for triangle40_5.
        If e.button = vbRightButton Then
            triangle40_5.Visible = False
            triangle40_6.Visible = True
            triangle40_6.BringToFront()
            Exit Sub
        End If

        If e.button = vbLeftButton Then
            ' Clears _mouseDown on a left release. A right release has already left the handler,
            ' and other buttons leave the flag as it was.
            _mouseDown = False
        End If

        ' Resets the edge flags for this drop. The digit is the branch: 1 means right of an
        ' anchor, 2 left of it, 3 above it. trg marks that an anchor was found, trd that a side
        ' neighbour matched, and trh that a neighbour below matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' Fixed numbers printed on this tile's left, right and bottom edges. Each exercise pairs
        ' one of them with the number on the edge it touches.
        chiffre1g = 7
        chiffre1d = 8
        chiffre1b = 8

        ' Scans the names triangle1_2 up to triangle61_6 with even suffixes 2, 4 and 6 only.
        ' Because this tile's suffix is 5, triangle40_5 can never be chosen as its own anchor
        ' here.
        a = 1
        Do While a <= 61
            b = 2
            Do While b <= 6
                triangle = "triangle" & a & "_" & b
                ' Looks up each generated name by walking every control in Panel1. The 61 × 3 =
                ' 183 names each cost one full pass over the panel.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A control can anchor only if it is placed (disabled) and sits above the
                        ' base area. For example, with socle1.Top = 500 and a tile height of 53,
                        ' only tiles with Top below 447 count.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so for
                            ' "triangle40_2" the key becomes "coul40_2d". The trailing letter
                            ' chooses which edge of the anchor is being asked about, here its
                            ' right edge.
                            couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                            ' The colour test just below reads couleur as left by this call for
                            ' the key in couleur1, so the key must be set first.
                            couleur_triangle()
                            ' Snap tolerance is ±10 pixels around the slot 30 pixels right of the
                            ' anchor. For example, with the anchor at Left 200, Top 100 and this
                            ' tile dropped at Left 235, Top 95, the offsets are 5 and -5, so it
                            ' snaps to 230, 100.
                            If (triangle40_5.Top - ctrl.Top <= 10) And (triangle40_5.Top - ctrl.Top >= -10) And (triangle40_5.Left - (ctrl.Left + 30) <= 10) And (triangle40_5.Left - (ctrl.Left + 30) >= -10) Then

                                ' For an anchor's right edge, couleur values 3 and 4 are accepted;
                                ' any other value rejects the drop.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"

                                    ' chiffrage works from the key in chiffre, and its result is
                                    ' read back from chiffred on the next line.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters: the neighbour and
                                    ' overlap scans below compare positions with strict equality,
                                    ' so an unsnapped tile would not match them.
                                    triangle40_5.Top = ctrl.Top
                                    triangle40_5.Left = ctrl.Left + 30
                                    ' Disabling marks this tile as placed, so scans that look for
                                    ' disabled controls now treat it as part of the board.
                                    triangle40_5.Enabled = False
                                    trg1 = 1

                                Else

                                    ' A wrong colour sends the tile back to triangle40_2's
                                    ' position and ends the handler. No window opens and the
                                    ' counter is not changed.
                                    triangle40_5.Top = triangle40_2.Top
                                    triangle40_5.Left = triangle40_2.Left
                                    Exit Sub

                                End If

                            End If

                        End If

                    End If
                Next
                ' Stepping by 2 from 2 visits suffixes 2, 4 and 6 only.
                b = b + 2
            Loop
            a = a + 1

        Loop


        ' After snapping right of an anchor, this looks for a placed tile sitting directly to the
        ' right of this one, which would touch this tile's right edge with its left ("g") edge.
        If trg1 = 1 Then

            c = 1
            Do While c <= 61
                d = 2
                Do While d <= 6
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works because the tile was snapped to whole
                                ' anchor coordinates. A neighbour placed 30 pixels to the right
                                ' matches exactly.
                                If (triangle40_5.Left + 30 = ctrl2.Left) And (triangle40_5.Top = ctrl2.Top) Then

                                    ' For a neighbour's left edge, couleur values 2 and 4 are
                                    ' accepted.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        ' Stores the neighbour's left-edge number for the second
                                        ' exercise row.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        triangle40_5.Top = triangle40_2.Top
                                        triangle40_5.Left = triangle40_2.Left
                                        triangle40_5.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If
                    Next
                    d = d + 2
                Loop
                c = c + 1
            Loop

        End If

        ' Looks for a placed tile one row below this one. A row is 53 pixels down at the same
        ' Left, and its "h" edge touches this tile's bottom.
        If trg1 = 1 Then

            f = 1

            Do While f <= 61

                g = 2
                Do While g <= 6
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                ' For example, with this tile at Top 100 and Left 230, a neighbour
                                ' at Top 153 and Left 230 matches.
                                If (triangle40_5.Top + 53 = ctrl3.Top) And (triangle40_5.Left = ctrl3.Left) Then

                                    ' For the "h" edge, couleur values 1 and 4 are accepted.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                        chiffrage()

                                        chiffre4h = chiffreh
                                        ' trh1 turns on the third exercise row, which pairs
                                        ' chiffre4h with chiffre1b.
                                        trh1 = 1

                                    Else

                                        triangle40_5.Top = triangle40_2.Top
                                        triangle40_5.Left = triangle40_2.Left
                                        triangle40_5.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next
                    g = g + 2
                Loop
                f = f + 1
            Loop
        End If


        ' Overlap check over odd suffixes 1, 3 and 5. This range includes triangle40_5 itself, so
        ' its own name is excluded explicitly. It runs whether or not trg1 was set.
        h = 1
        Do While h <= 61

            i = 1
            Do While i <= 5
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' Another placed tile at exactly the same spot means the slot is
                            ' taken, so the drop is cancelled.
                            If triangle40_5.Top = ctrl4.Top And triangle40_5.Left = ctrl4.Left And ctrl4.Name <> "triangle40_5" Then

                                ' Enabled is set back to True here because a snap earlier in this
                                ' call may have disabled the tile.
                                triangle40_5.Enabled = True
                                triangle40_5.Top = triangle40_2.Top
                                triangle40_5.Left = triangle40_2.Left
                                triangle40_5.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If
                Next
                i = i + 2
            Loop
            h = h + 1
        Loop


        ' Builds the exercise window for the "right of anchor" placement. Row one is always
        ' filled, and rows two and three depend on trd1 and trh1.
        If trg1 = 1 Then

            ' A fresh calculseul is created on every successful placement, so several result
            ' windows can be open at once.
            resultatcalculseul = New calculseul
            resultatcalculseul.Show()

            ' The operation codes used here are 1 "+", 2 "-", 3 "x" and 4 ":".
            If operation = 1 Then
                ' The first operand is the anchor's right-edge number, and the second is this
                ' tile's left-edge number 7, because those two edges touch.
                resultatcalculseul.chiffre1.Text = chiffre2d
                resultatcalculseul.chiffre2.Text = chiffre1g
                resultatcalculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the shown difference is not
                ' negative. For example, an anchor value of 5 against 7 gives 7 - 5.
                If chiffre2d > chiffre1g Then
                    resultatcalculseul.chiffre1.Text = chiffre2d
                    resultatcalculseul.chiffre2.Text = chiffre1g
                Else
                    resultatcalculseul.chiffre1.Text = chiffre1g
                    resultatcalculseul.chiffre2.Text = chiffre2d
                End If
                resultatcalculseul.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. For example, Rnd
                ' = 0.7 gives 2.4, and Int of that is 2, which swaps the factor order.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    resultatcalculseul.chiffre1.Text = chiffre2d
                    resultatcalculseul.chiffre2.Text = chiffre1g
                Else
                    resultatcalculseul.chiffre1.Text = chiffre1g
                    resultatcalculseul.chiffre2.Text = chiffre2d
                End If
                resultatcalculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    resultatcalculseul.chiffre1.Text = chiffre2d
                    resultatcalculseul.chiffre2.Text = chiffre1g
                Else
                    resultatcalculseul.chiffre1.Text = chiffre1g
                    resultatcalculseul.chiffre2.Text = chiffre2d
                End If
                resultatcalculseul.signe1.Text = ":"
            End If

            ' Row two pairs the right neighbour's left-edge number (chiffre3g) with this tile's
            ' right-edge number 8.
            If trd1 = 1 Then

                If operation = 1 Then
                    resultatcalculseul.chiffre3.Text = chiffre3g
                    resultatcalculseul.chiffre4.Text = chiffre1d
                    resultatcalculseul.signe2.Text = "+"

                ElseIf operation = 2 Then

                    ' Larger first again, so with chiffre3g = 3 the row reads 8 - 3.
                    If chiffre3g > chiffre1d Then
                        resultatcalculseul.chiffre3.Text = chiffre3g
                        resultatcalculseul.chiffre4.Text = chiffre1d
                    Else
                        resultatcalculseul.chiffre3.Text = chiffre1d
                        resultatcalculseul.chiffre4.Text = chiffre3g
                    End If
                    resultatcalculseul.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        resultatcalculseul.chiffre3.Text = chiffre3g
                        resultatcalculseul.chiffre4.Text = chiffre1d
                    Else
                        resultatcalculseul.chiffre3.Text = chiffre1d
                        resultatcalculseul.chiffre4.Text = chiffre3g
                    End If
                    resultatcalculseul.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        resultatcalculseul.chiffre3.Text = chiffre3g
                        resultatcalculseul.chiffre4.Text = chiffre1d
                    Else
                        resultatcalculseul.chiffre3.Text = chiffre1d
                        resultatcalculseul.chiffre4.Text = chiffre3g
                    End If
                    resultatcalculseul.signe2.Text = ":"

                End If

            End If

            ' Row three pairs the lower neighbour's "h" number with this tile's bottom number 8.
            If trh1 = 1 Then

                If operation = 1 Then

                    resultatcalculseul.chiffre5.Text = chiffre4h
                    resultatcalculseul.chiffre6.Text = chiffre1b
                    resultatcalculseul.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        resultatcalculseul.chiffre5.Text = chiffre4h
                        resultatcalculseul.chiffre6.Text = chiffre1b
                    Else
                        resultatcalculseul.chiffre5.Text = chiffre1b
                        resultatcalculseul.chiffre6.Text = chiffre4h
                    End If
                    resultatcalculseul.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        resultatcalculseul.chiffre5.Text = chiffre4h
                        resultatcalculseul.chiffre6.Text = chiffre1b
                    Else
                        resultatcalculseul.chiffre5.Text = chiffre1b
                        resultatcalculseul.chiffre6.Text = chiffre4h
                    End If
                    resultatcalculseul.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        resultatcalculseul.chiffre5.Text = chiffre4h
                        resultatcalculseul.chiffre6.Text = chiffre1b
                    Else
                        resultatcalculseul.chiffre5.Text = chiffre1b
                        resultatcalculseul.chiffre6.Text = chiffre4h
                    End If
                    resultatcalculseul.signe3.Text = ":"

                End If

            End If

            ' Rows with no touching neighbour get "/" and a disabled answer box, which leaves only
            ' the real exercises to answer.
            If trd1 = 0 Then

                resultatcalculseul.chiffre3.Text = "/"
                resultatcalculseul.chiffre4.Text = "/"
                resultatcalculseul.resultat2.Text = "/"
                resultatcalculseul.resultat2.Enabled = False

            End If

            If trh1 = 0 Then

                resultatcalculseul.chiffre5.Text = "/"
                resultatcalculseul.chiffre6.Text = "/"
                resultatcalculseul.resultat3.Text = "/"
                resultatcalculseul.resultat3.Enabled = False

            End If

            ' When only row one exists, the total box is also blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then

                resultatcalculseul.total.Text = "/"
                resultatcalculseul.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each active operand label gets the nombrechiffre
            ' multiplier followed by " x". Rows three and four or five and six are labelled only
            ' if their row is active.
            If chiffremultiple = 1 Then

                resultatcalculseul.m1.Text = nombrechiffre & " x"
                resultatcalculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    resultatcalculseul.m3.Text = nombrechiffre & " x"
                    resultatcalculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    resultatcalculseul.m5.Text = nombrechiffre & " x"
                    resultatcalculseul.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If




        ' Second attempt, used only when no right-side anchor was found: this tries placing the
        ' tile to the left of a placed tile instead.
        If trg1 = 0 Then

            a = 1
            Do While a <= 61
                b = 2
                Do While b <= 6
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same anchor rule as the first branch: the control must be placed and
                            ' above socle1.Top minus the tile height.
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The key now ends in "g", so it asks about the anchor's left
                                ' edge, which this tile's right edge would touch.
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Target slot is 30 pixels left of the anchor, ±10. For example,
                                ' with an anchor at Left 200, a tile at Left 165 gives 165 - 170 =
                                ' -5, which snaps it to 170.
                                If (triangle40_5.Top - ctrl.Top <= 10) And (triangle40_5.Top - ctrl.Top >= -10) And (triangle40_5.Left - (ctrl.Left - 30) <= 10) And (triangle40_5.Left - (ctrl.Left - 30) >= -10) Then

                                    ' The anchor's left edge must have couleur 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"

                                        chiffrage()
                                        ' Stores the anchor's left-edge number for row one of this
                                        ' branch's window.
                                        chiffre2g = chiffreg


                                        triangle40_5.Top = ctrl.Top
                                        triangle40_5.Left = ctrl.Left - 30

                                        triangle40_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this left-side branch.
                                        gauche = 1
                                    Else
                                        ' A colour mismatch returns the tile to triangle40_2's
                                        ' position and exits with no window.
                                        triangle40_5.Top = triangle40_2.Top
                                        triangle40_5.Left = triangle40_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop

            ' Looks for a placed tile directly to the left of this one, whose right ("d") edge
            ' touches this tile's left edge.
            If trg2 = 1 Then

                c = 1
                Do While c <= 61
                    d = 2
                    Do While d <= 6
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The match needs the neighbour's Left to equal this tile's
                                    ' Left minus 30, at the same Top.
                                    If (triangle40_5.Left - 30 = ctrl2.Left) And (triangle40_5.Top = ctrl2.Top) Then

                                        ' A right edge needs couleur 3 or 4.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            ' Stores the left neighbour's right-edge number for
                                            ' row two.
                                            chiffre3d = chiffred


                                            trd2 = 1

                                        Else

                                            ' Rejects the whole placement: the tile is re-enabled,
                                            ' moved back to triangle40_2's position, and no window
                                            ' opens.
                                            triangle40_5.Top = triangle40_2.Top
                                            triangle40_5.Left = triangle40_2.Left
                                            triangle40_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If

            ' Same one-row-down test as the first branch, 53 pixels below at the same Left,
            ' filling chiffre4h and trh2.
            If trg2 = 1 Then

                f = 1

                Do While f <= 61
                    g = 2
                    Do While g <= 6
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' With this tile at Top 100, a neighbour at Top 153 in the
                                    ' same column touches its bottom.
                                    If (triangle40_5.Top + 53 = ctrl3.Top) And (triangle40_5.Left = ctrl3.Left) Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                            chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle40_5.Top = triangle40_2.Top
                                            triangle40_5.Left = triangle40_2.Left
                                            triangle40_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If

            ' Overlap check for the second branch. Like the first one, it skips this tile by name
            ' and runs even when trg2 stayed 0.
            h = 1
            Do While h <= 61

                i = 1
                Do While i <= 5
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle40_5.Top = ctrl4.Top And triangle40_5.Left = ctrl4.Left And ctrl4.Name <> "triangle40_5" Then
                                    triangle40_5.Enabled = True
                                    triangle40_5.Top = triangle40_2.Top
                                    triangle40_5.Left = triangle40_2.Left
                                    triangle40_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop

            ' Builds the window for the left-side placement, in the same layout as the first
            ' branch.
            If trg2 = 1 Then

                resultatcalculseul2 = New calculseul
                resultatcalculseul2.Show()
                If operation = 1 Then
                    ' Row one pairs the anchor's left-edge number with this tile's right-edge
                    ' number 8, because those edges touch.
                    resultatcalculseul2.chiffre1.Text = chiffre2g
                    resultatcalculseul2.chiffre2.Text = chiffre1d
                    resultatcalculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        resultatcalculseul2.chiffre1.Text = chiffre2g
                        resultatcalculseul2.chiffre2.Text = chiffre1d
                    Else
                        resultatcalculseul2.chiffre1.Text = chiffre1d
                        resultatcalculseul2.chiffre2.Text = chiffre2g
                    End If
                    ' With chiffre2g = 5, subtraction shows 8 - 5.
                    resultatcalculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        resultatcalculseul2.chiffre1.Text = chiffre2g
                        resultatcalculseul2.chiffre2.Text = chiffre1d
                    Else
                        resultatcalculseul2.chiffre1.Text = chiffre1d
                        resultatcalculseul2.chiffre2.Text = chiffre2g
                    End If
                    resultatcalculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resultatcalculseul2.chiffre1.Text = chiffre2g
                        resultatcalculseul2.chiffre2.Text = chiffre1d
                    Else
                        resultatcalculseul2.chiffre1.Text = chiffre1d
                        resultatcalculseul2.chiffre2.Text = chiffre2g
                    End If
                    resultatcalculseul2.signe1.Text = ":"
                End If

                ' Row two pairs the left neighbour's right-edge number with this tile's left-edge
                ' number 7.
                If trd2 = 1 Then

                    If operation = 1 Then
                        resultatcalculseul2.chiffre3.Text = chiffre3d
                        resultatcalculseul2.chiffre4.Text = chiffre1g
                        resultatcalculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultatcalculseul2.chiffre3.Text = chiffre3d
                            resultatcalculseul2.chiffre4.Text = chiffre1g
                        Else
                            resultatcalculseul2.chiffre3.Text = chiffre1g
                            resultatcalculseul2.chiffre4.Text = chiffre3d
                        End If
                        resultatcalculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            resultatcalculseul2.chiffre3.Text = chiffre3d
                            resultatcalculseul2.chiffre4.Text = chiffre1g
                        Else
                            resultatcalculseul2.chiffre3.Text = chiffre1g
                            resultatcalculseul2.chiffre4.Text = chiffre3d
                        End If
                        resultatcalculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultatcalculseul2.chiffre3.Text = chiffre3d
                            resultatcalculseul2.chiffre4.Text = chiffre1g
                        Else
                            resultatcalculseul2.chiffre3.Text = chiffre1g
                            resultatcalculseul2.chiffre4.Text = chiffre3d
                        End If
                        resultatcalculseul2.signe2.Text = ":"
                    End If
                End If

                ' Row three is identical in form to the first branch's row three, using chiffre4h
                ' and the bottom number 8.
                If trh2 = 1 Then
                    If operation = 1 Then
                        resultatcalculseul2.chiffre5.Text = chiffre4h
                        resultatcalculseul2.chiffre6.Text = chiffre1b
                        resultatcalculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultatcalculseul2.chiffre5.Text = chiffre4h
                            resultatcalculseul2.chiffre6.Text = chiffre1b
                        Else
                            resultatcalculseul2.chiffre5.Text = chiffre1b
                            resultatcalculseul2.chiffre6.Text = chiffre4h
                        End If
                        resultatcalculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            resultatcalculseul2.chiffre5.Text = chiffre4h
                            resultatcalculseul2.chiffre6.Text = chiffre1b
                        Else
                            resultatcalculseul2.chiffre5.Text = chiffre1b
                            resultatcalculseul2.chiffre6.Text = chiffre4h
                        End If
                        resultatcalculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultatcalculseul2.chiffre5.Text = chiffre4h
                            resultatcalculseul2.chiffre6.Text = chiffre1b
                        Else
                            resultatcalculseul2.chiffre5.Text = chiffre1b
                            resultatcalculseul2.chiffre6.Text = chiffre4h
                        End If
                        resultatcalculseul2.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked with "/" and their answer boxes disabled, as in the
                ' first branch.
                If trd2 = 0 Then

                    resultatcalculseul2.chiffre3.Text = "/"
                    resultatcalculseul2.chiffre4.Text = "/"
                    resultatcalculseul2.resultat2.Text = "/"
                    resultatcalculseul2.resultat2.Enabled = False

                End If

                If trh2 = 0 Then

                    resultatcalculseul2.chiffre5.Text = "/"
                    resultatcalculseul2.chiffre6.Text = "/"
                    resultatcalculseul2.resultat3.Text = "/"
                    resultatcalculseul2.resultat3.Enabled = False

                End If

                ' The total is blanked only when neither row two nor row three is active.
                If trd2 = 0 And trh2 = 0 Then

                    resultatcalculseul2.total.Text = "/"
                    resultatcalculseul2.total.Enabled = False

                End If

                ' Multiplier labels follow the same rule: rows one and two are always labelled,
                ' and the other rows only when active.
                If chiffremultiple = 1 Then

                    resultatcalculseul2.m1.Text = nombrechiffre & " x"
                    resultatcalculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        resultatcalculseul2.m3.Text = nombrechiffre & " x"
                        resultatcalculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        resultatcalculseul2.m5.Text = nombrechiffre & " x"
                        resultatcalculseul2.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If



        ' Third attempt, used only if neither side placement worked: this tries putting the tile
        ' one row above a placed tile.
        If trg1 = 0 And trg2 = 0 Then

            a = 1
            Do While a <= 61
                b = 2
                Do While b <= 6
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same placed-and-above-base rule decides which controls can act
                            ' as anchors.
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The "h" key asks about the anchor edge that faces upward toward
                                ' this tile's bottom.
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Target is 53 pixels above the anchor, ±10. For example, with an
                                ' anchor at Top 300 and this tile at Top 250, 250 - 300 + 53 = 3,
                                ' and Left within 10, so it snaps to Top 247.
                                If (triangle40_5.Top - ctrl.Top + 53 <= 10) And (triangle40_5.Top - ctrl.Top + 53 >= -10) And (triangle40_5.Left - ctrl.Left <= 10) And (triangle40_5.Left - ctrl.Left >= -10) Then

                                    ' The upward edge must have couleur 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "h"

                                        chiffrage()

                                        ' Stores the anchor's "h" number for row one, paired with
                                        ' this tile's bottom number.
                                        chiffre2h = chiffreh

                                        ' Exact snap places the tile one row height above the
                                        ' anchor in the same column.
                                        triangle40_5.Top = ctrl.Top - 53
                                        triangle40_5.Left = ctrl.Left

                                        triangle40_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        ' A colour mismatch sends the tile back to triangle40_2's
                                        ' position and ends the handler.
                                        triangle40_5.Top = triangle40_2.Top
                                        triangle40_5.Left = triangle40_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop

            ' Looks for a placed tile directly to the left, whose right edge touches this tile's
            ' left edge.
            If trg3 = 1 Then

                c = 1
                Do While c <= 61
                    d = 2
                    Do While d <= 6
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The match needs the neighbour's Left to equal this tile's
                                    ' Left minus 30, with equal Top.
                                    If (triangle40_5.Left - 30 = ctrl2.Left) And (triangle40_5.Top = ctrl2.Top) Then

                                        ' The right edge of the neighbour must have couleur 3 or
                                        ' 4.
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            ' Stores the left neighbour's number, which row two
                                            ' shows against this tile's left number 7.
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            ' Rejects the placement: the tile is re-enabled, moved
                                            ' back to triangle40_2's position, and no window
                                            ' opens.
                                            triangle40_5.Top = triangle40_2.Top
                                            triangle40_5.Left = triangle40_2.Left
                                            triangle40_5.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If

            ' Looks for a placed tile directly to the right. On a match this records chiffre3g and
            ' sets trd3, the same flag the left-neighbour scan uses.
            If trg3 = 1 Then

                f = 1

                Do While f <= 61
                    g = 2
                    Do While g <= 6
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The neighbour must sit at this tile's Left plus 30, on the
                                    ' same Top.
                                    If (triangle40_5.Left + 30 = ctrl3.Left) And (triangle40_5.Top = ctrl3.Top) Then

                                        ' A left edge must have couleur 2 or 4; otherwise the
                                        ' placement is undone.
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"

                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else

                                            triangle40_5.Top = triangle40_2.Top
                                            triangle40_5.Left = triangle40_2.Left
                                            triangle40_5.Enabled = True
                                            Exit Sub


                                        End If

                                    End If

                                End If

                            End If

                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If

            ' Overlap check for the third branch. It runs the same odd-suffix scan and cancels the
            ' drop if another placed tile already holds this exact spot.
            h = 1
            Do While h <= 61

                i = 1
                Do While i <= 5
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle40_5.Top = ctrl4.Top And triangle40_5.Left = ctrl4.Left And ctrl4.Name <> "triangle40_5" Then
                                    triangle40_5.Enabled = True
                                    triangle40_5.Top = triangle40_2.Top
                                    triangle40_5.Left = triangle40_2.Left
                                    triangle40_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                    i = i + 2
                Loop

                h = h + 1
            Loop


            ' Builds the window for the "above anchor" placement.
            If trg3 = 1 Then
                resultatcalculseul3 = New calculseul
                resultatcalculseul3.Show()
                If operation = 1 Then
                    ' Row one pairs the anchor's upward edge number with this tile's bottom number
                    ' 8.
                    resultatcalculseul3.chiffre1.Text = chiffre2h
                    resultatcalculseul3.chiffre2.Text = chiffre1b
                    resultatcalculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        resultatcalculseul3.chiffre1.Text = chiffre2h
                        resultatcalculseul3.chiffre2.Text = chiffre1b
                    Else
                        resultatcalculseul3.chiffre1.Text = chiffre1b
                        resultatcalculseul3.chiffre2.Text = chiffre2h
                    End If
                    ' With chiffre2h = 3, subtraction reads 8 - 3.
                    resultatcalculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        resultatcalculseul3.chiffre1.Text = chiffre2h
                        resultatcalculseul3.chiffre2.Text = chiffre1b
                    Else
                        resultatcalculseul3.chiffre1.Text = chiffre1b
                        resultatcalculseul3.chiffre2.Text = chiffre2h
                    End If
                    resultatcalculseul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        resultatcalculseul3.chiffre1.Text = chiffre2h
                        resultatcalculseul3.chiffre2.Text = chiffre1b
                    Else
                        resultatcalculseul3.chiffre1.Text = chiffre1b
                        resultatcalculseul3.chiffre2.Text = chiffre2h
                    End If
                    resultatcalculseul3.signe1.Text = ":"
                End If

                ' Row two is driven by trd3 and shows chiffre3d against this tile's left number 7.
                If trd3 = 1 Then
                    If operation = 1 Then
                        resultatcalculseul3.chiffre3.Text = chiffre3d
                        resultatcalculseul3.chiffre4.Text = chiffre1g
                        resultatcalculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultatcalculseul3.chiffre3.Text = chiffre3d
                            resultatcalculseul3.chiffre4.Text = chiffre1g
                        Else
                            resultatcalculseul3.chiffre3.Text = chiffre1g
                            resultatcalculseul3.chiffre4.Text = chiffre3d
                        End If
                        resultatcalculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            resultatcalculseul3.chiffre3.Text = chiffre3d
                            resultatcalculseul3.chiffre4.Text = chiffre1g
                        Else
                            resultatcalculseul3.chiffre3.Text = chiffre1g
                            resultatcalculseul3.chiffre4.Text = chiffre3d
                        End If
                        resultatcalculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultatcalculseul3.chiffre3.Text = chiffre3d
                            resultatcalculseul3.chiffre4.Text = chiffre1g
                        Else
                            resultatcalculseul3.chiffre3.Text = chiffre1g
                            resultatcalculseul3.chiffre4.Text = chiffre3d
                        End If
                        resultatcalculseul3.signe2.Text = ":"
                    End If
                End If

                ' Row three is driven by trh3, which this branch resets at the start of the
                ' handler.
                If trh3 = 1 Then
                    If operation = 1 Then
                        resultatcalculseul3.chiffre5.Text = chiffre4h
                        resultatcalculseul3.chiffre6.Text = chiffre1b
                        resultatcalculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultatcalculseul3.chiffre5.Text = chiffre4h
                            resultatcalculseul3.chiffre6.Text = chiffre1b
                        Else
                            resultatcalculseul3.chiffre5.Text = chiffre1b
                            resultatcalculseul3.chiffre6.Text = chiffre4h
                        End If
                        resultatcalculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            resultatcalculseul3.chiffre5.Text = chiffre4h
                            resultatcalculseul3.chiffre6.Text = chiffre1b
                        Else
                            resultatcalculseul3.chiffre5.Text = chiffre1b
                            resultatcalculseul3.chiffre6.Text = chiffre4h
                        End If
                        resultatcalculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultatcalculseul3.chiffre5.Text = chiffre4h
                            resultatcalculseul3.chiffre6.Text = chiffre1b
                        Else
                            resultatcalculseul3.chiffre5.Text = chiffre1b
                            resultatcalculseul3.chiffre6.Text = chiffre4h
                        End If
                        resultatcalculseul3.signe3.Text = ":"
                    End If
                End If

                ' Rows with no neighbour are blanked and their answer boxes disabled.
                If trd3 = 0 Then

                    resultatcalculseul3.chiffre3.Text = "/"
                    resultatcalculseul3.chiffre4.Text = "/"
                    resultatcalculseul3.resultat2.Text = "/"
                    resultatcalculseul3.resultat2.Enabled = False

                End If

                If trh3 = 0 Then

                    resultatcalculseul3.chiffre5.Text = "/"
                    resultatcalculseul3.chiffre6.Text = "/"
                    resultatcalculseul3.resultat3.Text = "/"
                    resultatcalculseul3.resultat3.Enabled = False

                End If

                ' The total is blanked only when rows two and three are both inactive.
                If trd3 = 0 And trh3 = 0 Then

                    resultatcalculseul3.total.Text = "/"
                    resultatcalculseul3.total.Enabled = False

                End If

                ' Multiplier labels are added when chiffremultiple is 1, using the same active-row
                ' rule as the other branches.
                If chiffremultiple = 1 Then

                    resultatcalculseul3.m1.Text = nombrechiffre & " x"
                    resultatcalculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        resultatcalculseul3.m3.Text = nombrechiffre & " x"
                        resultatcalculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        resultatcalculseul3.m5.Text = nombrechiffre & " x"
                        resultatcalculseul3.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        ' A successful snap in any branch adds one to compteurtriangle and shows it in compteur.
        ' Rejected drops have already exited before reaching this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no branch found an anchor, the tile returns to the position of triangle40_2 and
        ' keeps whatever Enabled state it had.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle40_5.Top = triangle40_2.Top
            triangle40_5.Left = triangle40_2.Left

        End If

    End Sub

End Class
