' Handles the mouse release of one draggable triangle tile on Panel1. It tries to snap the tile
' beside or above an already placed tile, checks that the touching edges carry compatible colour
' codes, rejects a spot another placed tile already holds, and on success opens a calculseul
' window filled with an arithmetic exercise. Three placement attempts run in order: right of an
' anchor, left of one, then above one. Each later attempt runs only while the earlier ones found
' no anchor. Colour and digit lookups go through couleur_triangle and chiffrage, which are fed
' through the shared fields couleur1 and chiffre, and whose results are read back from couleur,
' chiffred, chiffreg and chiffreh. Any rejection puts the tile back at triangle15_2's position and
' leaves the handler at once.
Imports System.Math
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The right button swaps this tile for triangle15_6 and brings that one forward; the left
    ''' button ends the drag. The placement checks below do not run after a right release.
    ''' </summary>
    Private Sub triangle15_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle15_5.MouseUpEvent
        ' Because of the Exit Sub in this branch, none of the flags reset below are touched on a
        ' right release, so they keep whatever the previous left release left in them.
        If e.button = 2 Then
            triangle15_5.Visible = False
            triangle15_6.Visible = True
            triangle15_6.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. A release with any other button value except 2 still
        ' runs every placement check below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags are declared outside this handler, so they are cleared before any scan.
        ' trgN records that attempt N snapped the tile; trdN and trhN record that a side or lower
        ' neighbour matched and will fill the second or third row of the exercise window.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed second operands and stay constant in this handler, so every exercise
        ' from this tile reuses them. chiffre1g is paired with a digit read from a d side,
        ' chiffre1d with a digit from a g side, and chiffre1b with a digit from an h side.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1b = 4
        ' Scans names triangleA_B for A from 1 to 61 (the loop stops once a passes 10 * 6 + 1) and
        ' for the even suffixes B = 2, 4, 6. A name with no matching control is simply skipped.
        a = 1
        Do
            b = 2
            Do Until b > 2 * 3
                ' Builds the control name as text; for example a = 3, b = 4 gives triangle3_4.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                ' Every name triggers a full pass over Panel1.Controls, so one scan makes 61 × 3 =
                ' 183 passes. Controls nested below Panel1's direct children are never seen.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate anchor must be disabled, and this handler disables a tile
                        ' when it snaps, so disabled stands for placed. Its Top must also lie
                        ' above socle1.Top minus one triangle1_1 height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest, so triangle3_4 gives coul3_4d. The trailing d picks the
                            ' code this handler tests for a tile sitting 30 pixels to the anchor's
                            ' right; couleur_triangle's answer is then read from couleur.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' Tolerance test: the tile's Top must be within 10 of the anchor's
                            ' Top, and its Left within 10 of anchor Left + 30. Example: anchor at
                            ' Left 100, Top 200 and a release at 135, 195 gives differences 5 and
                            ' -5, so the tile snaps to 130, 200.
                            If triangle15_5.Top - ctrl.Top <= 10 And triangle15_5.Top - ctrl.Top >= -10 And triangle15_5.Left - (ctrl.Left + 30) <= 10 And triangle15_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour 3 or 4 on the anchor's d code accepts the join. Any other
                                ' value within range sends the tile back to triangle15_2's spot
                                ' and ends the handler, even though other anchors were not yet
                                ' scanned.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage gets the same key through chiffre, and its digit
                                    ' is read from chiffred into chiffre2d for the first exercise
                                    ' row.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Aligning exactly on the anchor's Top and on Left + 30
                                    ' replaces the rough drop position. The neighbour checks
                                    ' further down use = rather than a tolerance, so they depend
                                    ' on this.
                                    triangle15_5.Top = ctrl.Top
                                    triangle15_5.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed. The scan does not stop
                                    ' here, so any later anchor is tested against the snapped
                                    ' position.
                                    triangle15_5.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle15_5.Top = triangle15_2.Top
                                    triangle15_5.Left = triangle15_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
                b = b + 2
            Loop
            a = a + 1
        Loop Until a > 10 * 6 + 1

        ' With the tile snapped, looks for a placed tile exactly 30 pixels to its right at the
        ' same Top and reads that tile's g code. Exact equality works because placed tiles sit on
        ' snapped coordinates.
        If trg1 = 1 Then
            c = 1
            Do
                d = 2
                Do Until d > 2 * 3
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Colour 2 or 4 accepts. The neighbour's digit goes to chiffre3g,
                                ' and trd1 enables the second exercise row.
                                If triangle15_5.Left + 30 = ctrl2.Left And triangle15_5.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clash with the right neighbour undoes the placement.
                                        ' The tile returns to triangle15_2's spot and is enabled
                                        ' again, so it no longer counts as placed when it is next
                                        ' dragged.
                                        triangle15_5.Top = triangle15_2.Top
                                        triangle15_5.Left = triangle15_2.Left
                                        triangle15_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    d = d + 2
                Loop
                c = c + 1
            Loop Until c > 10 * 6 + 1
        End If

        ' Next looks for a placed tile directly below, 53 pixels lower at the same Left, and tests
        ' its h code for colour 1 or 4. A match stores chiffre4h and sets trh1 for the third row;
        ' a mismatch undoes the placement as above.
        If trg1 = 1 Then
            f = 1
            Do
                g = 2
                Do Until g > 2 * 3
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle15_5.Top + 53 = ctrl3.Top And triangle15_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle15_5.Top = triangle15_2.Top
                                        triangle15_5.Left = triangle15_2.Left
                                        triangle15_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                    g = g + 2
                Loop
                f = f + 1
            Loop Until f > 10 * 6 + 1
        End If

        ' Occupancy check over names triangleH_I with H from 1 to 61 and odd I = 1, 3, 5, the odd
        ' counterparts of the even names scanned above. It runs whether or not trg1 is set, so a
        ' tile released exactly on a placed tile is rejected here before the later attempts run.
        h = 1

        Do

            i = 1
            Do Until i > 5
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes this tile itself, which carries the odd
                            ' suffix 5 and is disabled after a snap. Without it, the tile would
                            ' always find itself at its own position.
                            Dim occupe As Boolean = triangle15_5.Top = ctrl4.Top And triangle15_5.Left = ctrl4.Left And ctrl4.Name <> "triangle15_5"
                            If occupe Then
                                ' Rejection returns the tile to triangle15_2's spot enabled. trg1
                                ' may already be 1, but leaving here skips both the exercise
                                ' window and the counter update at the end.
                                triangle15_5.Enabled = True
                                triangle15_5.Top = triangle15_2.Top
                                triangle15_5.Left = triangle15_2.Left
                                triangle15_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
                i = i + 2
            Loop
            h = h + 1
        Loop Until h > 10 * 6 + 1

        ' Each accepted snap opens a new calculseul window. Show opens it modelessly, so the
        ' handler goes on filling its fields after it appears. Timer2 is switched on and valide is
        ' given the text 1.
        If trg1 = 1 Then

            Dim calcul15_5_seul1 As New calculseul()
            calcul15_5_seul1.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' Row one pairs the anchor's digit chiffre2d with chiffre1g. operation picks the sign:
            ' 1 keeps the order for +, 2 and 4 put the greater value first for - and :, and 3
            ' orders at random for x. Any other value leaves row one's fields as the new window
            ' created them.
            If operation = 1 Then
                calcul15_5_seul1.chiffre1.Text = chiffre2d
                calcul15_5_seul1.chiffre2.Text = chiffre1g
                calcul15_5_seul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction shows the greater operand first; for example chiffre2d 3 against
                ' chiffre1g 5 shows 5 - 3.
                If chiffre2d > chiffre1g Then
                    calcul15_5_seul1.chiffre1.Text = chiffre2d
                    calcul15_5_seul1.chiffre2.Text = chiffre1g
                Else
                    calcul15_5_seul1.chiffre1.Text = chiffre1g
                    calcul15_5_seul1.chiffre2.Text = chiffre2d
                End If
                calcul15_5_seul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Rnd lies in [0, 1), so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int gives 1 or 2. For example Rnd 0.7 gives Int(2.4) = 2, which puts
                ' chiffre1g first.
                Randomize()
                mul = Int((2) * Rnd() + 1)
                If mul = 1 Then
                    calcul15_5_seul1.chiffre1.Text = chiffre2d
                    calcul15_5_seul1.chiffre2.Text = chiffre1g
                Else
                    calcul15_5_seul1.chiffre1.Text = chiffre1g
                    calcul15_5_seul1.chiffre2.Text = chiffre2d
                End If
                calcul15_5_seul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first order as subtraction; for example chiffre2d
                ' 10 against chiffre1g 5 shows 10 : 5.
                If chiffre2d > chiffre1g Then
                    calcul15_5_seul1.chiffre1.Text = chiffre2d
                    calcul15_5_seul1.chiffre2.Text = chiffre1g
                Else
                    calcul15_5_seul1.chiffre1.Text = chiffre1g
                    calcul15_5_seul1.chiffre2.Text = chiffre2d
                End If
                calcul15_5_seul1.signe1.Text = ":"
            End If

            ' Row two uses the right neighbour's digit chiffre3g with chiffre1d, under the same
            ' sign and order rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul15_5_seul1.chiffre3.Text = chiffre3g
                    calcul15_5_seul1.chiffre4.Text = chiffre1d
                    calcul15_5_seul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul15_5_seul1.chiffre3.Text = chiffre3g
                        calcul15_5_seul1.chiffre4.Text = chiffre1d
                    Else
                        calcul15_5_seul1.chiffre3.Text = chiffre1d
                        calcul15_5_seul1.chiffre4.Text = chiffre3g
                    End If
                    calcul15_5_seul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        calcul15_5_seul1.chiffre3.Text = chiffre3g
                        calcul15_5_seul1.chiffre4.Text = chiffre1d
                    Else
                        calcul15_5_seul1.chiffre3.Text = chiffre1d
                        calcul15_5_seul1.chiffre4.Text = chiffre3g
                    End If
                    calcul15_5_seul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul15_5_seul1.chiffre3.Text = chiffre3g
                        calcul15_5_seul1.chiffre4.Text = chiffre1d
                    Else
                        calcul15_5_seul1.chiffre3.Text = chiffre1d
                        calcul15_5_seul1.chiffre4.Text = chiffre3g
                    End If
                    calcul15_5_seul1.signe2.Text = ":"
                End If
            End If
            ' Row three uses the lower neighbour's digit chiffre4h with chiffre1b, again with the
            ' same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul15_5_seul1.chiffre5.Text = chiffre4h
                    calcul15_5_seul1.chiffre6.Text = chiffre1b
                    calcul15_5_seul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul15_5_seul1.chiffre5.Text = chiffre4h
                        calcul15_5_seul1.chiffre6.Text = chiffre1b
                    Else
                        calcul15_5_seul1.chiffre5.Text = chiffre1b
                        calcul15_5_seul1.chiffre6.Text = chiffre4h
                    End If
                    calcul15_5_seul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        calcul15_5_seul1.chiffre5.Text = chiffre4h
                        calcul15_5_seul1.chiffre6.Text = chiffre1b
                    Else
                        calcul15_5_seul1.chiffre5.Text = chiffre1b
                        calcul15_5_seul1.chiffre6.Text = chiffre4h
                    End If
                    calcul15_5_seul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul15_5_seul1.chiffre5.Text = chiffre4h
                        calcul15_5_seul1.chiffre6.Text = chiffre1b
                    Else
                        calcul15_5_seul1.chiffre5.Text = chiffre1b
                        calcul15_5_seul1.chiffre6.Text = chiffre4h
                    End If
                    calcul15_5_seul1.signe3.Text = ":"
                End If
            End If
            ' A row without a matched neighbour shows / in both operands and in its answer field.
            ' The answer field is disabled so it takes no input.
            If trd1 = 0 Then
                calcul15_5_seul1.chiffre3.Text = "/"
                calcul15_5_seul1.chiffre4.Text = "/"
                calcul15_5_seul1.resultat2.Text = "/"
                calcul15_5_seul1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul15_5_seul1.chiffre5.Text = "/"
                calcul15_5_seul1.chiffre6.Text = "/"
                calcul15_5_seul1.resultat3.Text = "/"
                calcul15_5_seul1.resultat3.Enabled = False
            End If

            ' With neither neighbour matched only row one remains, so the total field is also
            ' marked / and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul15_5_seul1.total.Text = "/"
                calcul15_5_seul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the filled operand labels get the prefix nombrechiffre
            ' followed by x; for example nombrechiffre 3 gives "3 x". Rows two and three get it
            ' only if their neighbour matched.
            If chiffremultiple = 1 Then
                calcul15_5_seul1.m1.Text = CStr(nombrechiffre) + " x"
                calcul15_5_seul1.m2.Text = CStr(nombrechiffre) + " x"

                If trd1 = 1 Then
                    calcul15_5_seul1.m3.Text = CStr(nombrechiffre) + " x"
                    calcul15_5_seul1.m4.Text = CStr(nombrechiffre) + " x"
                End If
                If trh1 = 1 Then
                    calcul15_5_seul1.m5.Text = CStr(nombrechiffre) + " x"
                    calcul15_5_seul1.m6.Text = CStr(nombrechiffre) + " x"
                End If
            End If
        End If


        ' Second attempt, run only when the first found no anchor to snap beside. It mirrors the
        ' first but places the tile 30 pixels to the left of an anchor and reads the anchor's g
        ' code.
        If trg1 = 0 Then
            a = 1
            Do
                b = 2
                Do Until b > 2 * 3
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The target is anchor Left - 30. For example an anchor at Left
                                ' 100 gives a target of 70, so a release at Left 62 (difference
                                ' -8) at a Top within 10 still snaps.
                                If triangle15_5.Top - ctrl.Top <= 10 And triangle15_5.Top - ctrl.Top >= -10 And triangle15_5.Left - (ctrl.Left - 30) <= 10 And triangle15_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Colour 2 or 4 accepts, and gauche is set to 1 alongside
                                    ' trg2. A mismatch within range returns the tile and ends the
                                    ' handler, as in the first attempt.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle15_5.Top = ctrl.Top
                                        triangle15_5.Left = ctrl.Left - 30
                                        triangle15_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle15_5.Top = triangle15_2.Top
                                        triangle15_5.Left = triangle15_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop Until a > 10 * 6 + 1

            ' Left neighbour: a placed tile exactly 30 pixels further left at the same Top, tested
            ' on its d code for colour 3 or 4. A match gives chiffre3d and trd2.
            If trg2 = 1 Then
                c = 1
                Do
                    d = 2
                    Do Until d > 2 * 3
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle15_5.Left - 30 = ctrl2.Left And triangle15_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle15_5.Top = triangle15_2.Top
                                            triangle15_5.Left = triangle15_2.Left
                                            triangle15_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop Until c > 10 * 6 + 1
            End If

            ' Lower neighbour test, as in the first attempt: Top + 53 at the same Left, h code
            ' colour 1 or 4, giving chiffre4h and trh2.
            If trg2 = 1 Then
                f = 1
                Do
                    g = 2
                    Do Until g > 2 * 3
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle15_5.Top + 53 = ctrl3.Top And triangle15_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle15_5.Top = triangle15_2.Top
                                            triangle15_5.Left = triangle15_2.Left
                                            triangle15_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop Until f > 10 * 6 + 1
            End If

            ' The same occupancy check, run after the second attempt. If no snap happened here,
            ' the position is the one the first check already passed, so it passes again.
            h = 1

            Do

                i = 1
                Do Until i > 5
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                Dim occupe As Boolean = triangle15_5.Top = ctrl4.Top And triangle15_5.Left = ctrl4.Left And ctrl4.Name <> "triangle15_5"
                                If occupe Then
                                    triangle15_5.Enabled = True
                                    triangle15_5.Top = triangle15_2.Top
                                    triangle15_5.Left = triangle15_2.Left
                                    triangle15_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop Until h > 10 * 6 + 1

            ' Window for a left-hand snap. Row one pairs chiffre2g with chiffre1d, row two pairs
            ' chiffre3d with chiffre1g, and row three pairs chiffre4h with chiffre1b, with the
            ' same sign rules as the first window.
            If trg2 = 1 Then
                Dim calcul15_5_seul2 As New calculseul()
                calcul15_5_seul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul15_5_seul2.chiffre1.Text = chiffre2g
                    calcul15_5_seul2.chiffre2.Text = chiffre1d
                    calcul15_5_seul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul15_5_seul2.chiffre1.Text = chiffre2g
                        calcul15_5_seul2.chiffre2.Text = chiffre1d
                    Else
                        calcul15_5_seul2.chiffre1.Text = chiffre1d
                        calcul15_5_seul2.chiffre2.Text = chiffre2g
                    End If
                    calcul15_5_seul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        calcul15_5_seul2.chiffre1.Text = chiffre2g
                        calcul15_5_seul2.chiffre2.Text = chiffre1d
                    Else
                        calcul15_5_seul2.chiffre1.Text = chiffre1d
                        calcul15_5_seul2.chiffre2.Text = chiffre2g
                    End If
                    calcul15_5_seul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul15_5_seul2.chiffre1.Text = chiffre2g
                        calcul15_5_seul2.chiffre2.Text = chiffre1d
                    Else
                        calcul15_5_seul2.chiffre1.Text = chiffre1d
                        calcul15_5_seul2.chiffre2.Text = chiffre2g
                    End If
                    calcul15_5_seul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul15_5_seul2.chiffre3.Text = chiffre3d
                        calcul15_5_seul2.chiffre4.Text = chiffre1g
                        calcul15_5_seul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul15_5_seul2.chiffre3.Text = chiffre3d
                            calcul15_5_seul2.chiffre4.Text = chiffre1g
                        Else
                            calcul15_5_seul2.chiffre3.Text = chiffre1g
                            calcul15_5_seul2.chiffre4.Text = chiffre3d
                        End If
                        calcul15_5_seul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calcul15_5_seul2.chiffre3.Text = chiffre3d
                            calcul15_5_seul2.chiffre4.Text = chiffre1g
                        Else
                            calcul15_5_seul2.chiffre3.Text = chiffre1g
                            calcul15_5_seul2.chiffre4.Text = chiffre3d
                        End If
                        calcul15_5_seul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul15_5_seul2.chiffre3.Text = chiffre3d
                            calcul15_5_seul2.chiffre4.Text = chiffre1g
                        Else
                            calcul15_5_seul2.chiffre3.Text = chiffre1g
                            calcul15_5_seul2.chiffre4.Text = chiffre3d
                        End If
                        calcul15_5_seul2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul15_5_seul2.chiffre5.Text = chiffre4h
                        calcul15_5_seul2.chiffre6.Text = chiffre1b
                        calcul15_5_seul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul15_5_seul2.chiffre5.Text = chiffre4h
                            calcul15_5_seul2.chiffre6.Text = chiffre1b
                        Else
                            calcul15_5_seul2.chiffre5.Text = chiffre1b
                            calcul15_5_seul2.chiffre6.Text = chiffre4h
                        End If
                        calcul15_5_seul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calcul15_5_seul2.chiffre5.Text = chiffre4h
                            calcul15_5_seul2.chiffre6.Text = chiffre1b
                        Else
                            calcul15_5_seul2.chiffre5.Text = chiffre1b
                            calcul15_5_seul2.chiffre6.Text = chiffre4h
                        End If
                        calcul15_5_seul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul15_5_seul2.chiffre5.Text = chiffre4h
                            calcul15_5_seul2.chiffre6.Text = chiffre1b
                        Else
                            calcul15_5_seul2.chiffre5.Text = chiffre1b
                            calcul15_5_seul2.chiffre6.Text = chiffre4h
                        End If
                        calcul15_5_seul2.signe3.Text = ":"
                    End If
                End If
                ' Placeholders, the disabled total and the nombrechiffre prefixes follow the first
                ' window's rules, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    calcul15_5_seul2.chiffre3.Text = "/"
                    calcul15_5_seul2.chiffre4.Text = "/"
                    calcul15_5_seul2.resultat2.Text = "/"
                    calcul15_5_seul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul15_5_seul2.chiffre5.Text = "/"
                    calcul15_5_seul2.chiffre6.Text = "/"
                    calcul15_5_seul2.resultat3.Text = "/"
                    calcul15_5_seul2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul15_5_seul2.total.Text = "/"
                    calcul15_5_seul2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul15_5_seul2.m1.Text = CStr(nombrechiffre) + " x"
                    calcul15_5_seul2.m2.Text = CStr(nombrechiffre) + " x"
                    If trd2 = 1 Then
                        calcul15_5_seul2.m3.Text = CStr(nombrechiffre) + " x"
                        calcul15_5_seul2.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh2 = 1 Then
                        calcul15_5_seul2.m5.Text = CStr(nombrechiffre) + " x"
                        calcul15_5_seul2.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, run only when neither side attempt found an anchor. It places the tile
        ' directly above an anchor, checking the anchor's h code for colour 1 or 4 and storing its
        ' digit in chiffre2h.
        If trg1 = 0 And trg2 = 0 Then
            a = 1
            Do
                b = 2
                Do Until b > 2 * 3
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The target is anchor Top - 53 at the same Left. For example an
                                ' anchor at Top 300 gives 247, and a release at Top 250 with Left
                                ' 2 pixels off gives 250 - 300 + 53 = 3 and 2, both inside the
                                ' 10-pixel window.
                                If triangle15_5.Top - ctrl.Top + 53 <= 10 And triangle15_5.Top - ctrl.Top + 53 >= -10 And triangle15_5.Left - ctrl.Left <= 10 And triangle15_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snaps exactly 53 pixels above the anchor and disables
                                        ' the tile as placed, setting trg3.
                                        triangle15_5.Top = ctrl.Top - 53
                                        triangle15_5.Left = ctrl.Left
                                        triangle15_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle15_5.Top = triangle15_2.Top
                                        triangle15_5.Left = triangle15_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop Until a > 10 * 6 + 1

            ' Side neighbours of the raised tile: first one exactly 30 pixels to the left, tested
            ' on its d code for colour 3 or 4, giving chiffre3d and trd3.
            If trg3 = 1 Then
                c = 1
                Do
                    d = 2
                    Do Until d > 2 * 3
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle15_5.Left - 30 = ctrl2.Left And triangle15_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle15_5.Top = triangle15_2.Top
                                            triangle15_5.Left = triangle15_2.Left
                                            triangle15_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop Until c > 10 * 6 + 1
            End If

            ' Then one exactly 30 pixels to the right at the same Top, tested on its g code for
            ' colour 2 or 4. A match here also raises trd3.
            If trg3 = 1 Then
                f = 1
                Do
                    g = 2
                    Do Until g > 2 * 3
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle15_5.Left + 30 = ctrl3.Left And triangle15_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle15_5.Top = triangle15_2.Top
                                            triangle15_5.Left = triangle15_2.Left
                                            triangle15_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop Until f > 10 * 6 + 1
            End If


            ' Occupancy check once more, now for the position above the anchor.
            h = 1

            Do

                i = 1
                Do Until i > 5
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                Dim occupe As Boolean = triangle15_5.Top = ctrl4.Top And triangle15_5.Left = ctrl4.Left And ctrl4.Name <> "triangle15_5"
                                If occupe Then
                                    triangle15_5.Enabled = True
                                    triangle15_5.Top = triangle15_2.Top
                                    triangle15_5.Left = triangle15_2.Left
                                    triangle15_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop Until h > 10 * 6 + 1

            ' Window for a snap above an anchor. Row one pairs chiffre2h with chiffre1b and row
            ' two pairs chiffre3d with chiffre1g. Row three is filled only when trh3 is 1.
            If trg3 = 1 Then
                Dim calcul15_5_seul3 As New calculseul()
                calcul15_5_seul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul15_5_seul3.chiffre1.Text = chiffre2h
                    calcul15_5_seul3.chiffre2.Text = chiffre1b
                    calcul15_5_seul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul15_5_seul3.chiffre1.Text = chiffre2h
                        calcul15_5_seul3.chiffre2.Text = chiffre1b
                    Else
                        calcul15_5_seul3.chiffre1.Text = chiffre1b
                        calcul15_5_seul3.chiffre2.Text = chiffre2h
                    End If
                    calcul15_5_seul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        calcul15_5_seul3.chiffre1.Text = chiffre2h
                        calcul15_5_seul3.chiffre2.Text = chiffre1b
                    Else
                        calcul15_5_seul3.chiffre1.Text = chiffre1b
                        calcul15_5_seul3.chiffre2.Text = chiffre2h
                    End If
                    calcul15_5_seul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul15_5_seul3.chiffre1.Text = chiffre2h
                        calcul15_5_seul3.chiffre2.Text = chiffre1b
                    Else
                        calcul15_5_seul3.chiffre1.Text = chiffre1b
                        calcul15_5_seul3.chiffre2.Text = chiffre2h
                    End If
                    calcul15_5_seul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul15_5_seul3.chiffre3.Text = chiffre3d
                        calcul15_5_seul3.chiffre4.Text = chiffre1g
                        calcul15_5_seul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul15_5_seul3.chiffre3.Text = chiffre3d
                            calcul15_5_seul3.chiffre4.Text = chiffre1g
                        Else
                            calcul15_5_seul3.chiffre3.Text = chiffre1g
                            calcul15_5_seul3.chiffre4.Text = chiffre3d
                        End If
                        calcul15_5_seul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calcul15_5_seul3.chiffre3.Text = chiffre3d
                            calcul15_5_seul3.chiffre4.Text = chiffre1g
                        Else
                            calcul15_5_seul3.chiffre3.Text = chiffre1g
                            calcul15_5_seul3.chiffre4.Text = chiffre3d
                        End If
                        calcul15_5_seul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul15_5_seul3.chiffre3.Text = chiffre3d
                            calcul15_5_seul3.chiffre4.Text = chiffre1g
                        Else
                            calcul15_5_seul3.chiffre3.Text = chiffre1g
                            calcul15_5_seul3.chiffre4.Text = chiffre3d
                        End If
                        calcul15_5_seul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul15_5_seul3.chiffre5.Text = chiffre4h
                        calcul15_5_seul3.chiffre6.Text = chiffre1b
                        calcul15_5_seul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul15_5_seul3.chiffre5.Text = chiffre4h
                            calcul15_5_seul3.chiffre6.Text = chiffre1b
                        Else
                            calcul15_5_seul3.chiffre5.Text = chiffre1b
                            calcul15_5_seul3.chiffre6.Text = chiffre4h
                        End If
                        calcul15_5_seul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calcul15_5_seul3.chiffre5.Text = chiffre4h
                            calcul15_5_seul3.chiffre6.Text = chiffre1b
                        Else
                            calcul15_5_seul3.chiffre5.Text = chiffre1b
                            calcul15_5_seul3.chiffre6.Text = chiffre4h
                        End If
                        calcul15_5_seul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul15_5_seul3.chiffre5.Text = chiffre4h
                            calcul15_5_seul3.chiffre6.Text = chiffre1b
                        Else
                            calcul15_5_seul3.chiffre5.Text = chiffre1b
                            calcul15_5_seul3.chiffre6.Text = chiffre4h
                        End If
                        calcul15_5_seul3.signe3.Text = ":"
                    End If
                End If
                ' Placeholder, total and prefix rules as in the other windows, keyed on trd3 and
                ' trh3.
                If trd3 = 0 Then
                    calcul15_5_seul3.chiffre3.Text = "/"
                    calcul15_5_seul3.chiffre4.Text = "/"
                    calcul15_5_seul3.resultat2.Text = "/"
                    calcul15_5_seul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul15_5_seul3.chiffre5.Text = "/"
                    calcul15_5_seul3.chiffre6.Text = "/"
                    calcul15_5_seul3.resultat3.Text = "/"
                    calcul15_5_seul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul15_5_seul3.total.Text = "/"
                    calcul15_5_seul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul15_5_seul3.m1.Text = CStr(nombrechiffre) + " x"
                    calcul15_5_seul3.m2.Text = CStr(nombrechiffre) + " x"
                    If trd3 = 1 Then
                        calcul15_5_seul3.m3.Text = CStr(nombrechiffre) + " x"
                        calcul15_5_seul3.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh3 = 1 Then
                        calcul15_5_seul3.m5.Text = CStr(nombrechiffre) + " x"
                        calcul15_5_seul3.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If
        End If
        ' An accepted snap from any of the three attempts adds one to compteurtriangle and shows
        ' it in compteur. Rejections leave through Exit Sub earlier and never reach this.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = CStr(compteurtriangle)
        End If
        ' When no attempt found an anchor in range, the tile goes back to triangle15_2's position.
        ' Its Enabled state is unchanged, since only a snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle15_5.Top = triangle15_2.Top
            triangle15_5.Left = triangle15_2.Left
        End If
    End Sub
End Class
