' Handles the mouse release on the tile triangle13_3, which carries the numbers 7, 4 and 9 on its
' g, d and b sides. A release either swaps the tile for triangle13_4 or tries to lock it next to a
' tile already placed in Panel1. Three anchor positions are tried in turn: to the right of a
' placed tile, to its left, then above it. Each attempt finds tiles by name, gets a side's color
' code through couleur1, couleur_triangle and couleur, and gets its number through chiffre,
' chiffrage and chiffreg/chiffred/chiffreh, then checks the other neighbours of the snapped spot.
' A mismatch or overlap puts the tile back on triangle13_2's position and ends the handler. A
' success opens a calculseul form with one operation row per matched side and raises the
' placed-tile counter.
Imports System.Math

Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' The result is tracked with flags. trg1, trg2 and trg3 mark which anchor attempt locked the
    ''' tile, and trd* and trh* mark extra neighbours found after that lock. Attempt 2 runs only
    ''' while trg1 is 0, and attempt 3 only while trg1 and trg2 are both 0, so at most one of the
    ''' three trg flags ends at 1.
    ''' </summary>
    Private Sub triangle13_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle13_3.MouseUpEvent
        ' Button 2 hides this tile and brings triangle13_4 to the front in its place. The rest of
        ' the handler does not run for triangle13_3.
        If e.button = 2 Then
            triangle13_3.Visible = False
            triangle13_4.Visible = True
            ' BringToFront raises triangle13_4 above its sibling controls, so the swapped-in tile
            ' is not drawn behind tiles it overlaps.
            triangle13_4.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for button 1. A button other than 1 or 2 still runs the
        ' placement logic below but leaves the flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' All nine flags start at 0 on every release, so only matches found in this call decide
        ' which rows the form shows. A value left over from an earlier drop would otherwise add
        ' rows that no neighbour supports.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this tile's own numbers. g is paired with the d side of a tile on its left, d
        ' with the g side of a tile on its right, and b with the h side of a tile below it.
        chiffre1g = 7
        chiffre1d = 4
        chiffre1b = 9
        ' Attempt 1 looks for a locked tile that this one was dropped to the right of. Names
        ' triangle1_2 to triangle61_6, with even suffixes only, are built and compared with every
        ' control in Panel1, so the search makes 61 x 3 full passes over the panel. It does not
        ' stop at the first hit: a later tile within reach re-snaps this one and overwrites
        ' chiffre2d.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled tile counts as already locked in place. Tiles whose Top is at
                        ' or below socle1's top minus one tile height are skipped, so they never
                        ' serve as anchors in this first scan.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle13_2 gives couleur1 = "coul13_2d"; the 12 only caps the
                            ' length. couleur1 is set just before each couleur_triangle call and
                            ' couleur is read right after it. This call runs for every locked
                            ' tile, even when the position test below then fails.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The drop must land within 10 px of the spot 30 px right of the
                            ' anchor. Example: anchor at Left 100, Top 200, and a drop at Left
                            ' 137, Top 205. Then 137 - 130 = 7 and 205 - 200 = 5, both inside the
                            ' range, so the tile snaps to Left 130, Top 200.
                            If triangle13_3.Top - ctrl.Top <= 10 And triangle13_3.Top - ctrl.Top >= -10 And triangle13_3.Left - (ctrl.Left + 30) <= 10 And triangle13_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d side must carry code 2 or 4. Elsewhere g sides
                                ' accept 1 or 4 and h sides accept 3 or 4, so code 4 passes on any
                                ' side.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre is set to the same side key before chiffrage runs,
                                    ' and its d result is copied into chiffre2d at once, because
                                    ' the later neighbour checks call chiffrage again.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact offsets (30 px across, 53 px down) is what
                                    ' lets the neighbour checks below use plain equality instead
                                    ' of a tolerance. Setting Enabled to False then marks the tile
                                    ' as locked for every other tile's handler.
                                    triangle13_3.Top = ctrl.Top
                                    triangle13_3.Left = ctrl.Left + 30
                                    triangle13_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong color on a tile within reach rejects the drop. The
                                    ' tile returns to triangle13_2's position and the handler
                                    ' ends, so no form opens and the counter does not change.
                                    triangle13_3.Top = triangle13_2.Top
                                    triangle13_3.Left = triangle13_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the tile snapped, this looks for a locked tile exactly 30 px to its right on the
        ' same row. That tile's g side is paired with this tile's d number (chiffre1d).
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Exact equality holds only because both tiles were snapped to the
                                ' 30 px grid. A tile one pixel off is ignored rather than
                                ' rejected.
                                If triangle13_3.Left + 30 = ctrl2.Left And triangle13_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the lock set by attempt 1 as well as
                                        ' the position, so the tile can be dragged again.
                                        triangle13_3.Top = triangle13_2.Top
                                        triangle13_3.Left = triangle13_2.Left
                                        triangle13_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This looks for a locked tile exactly 53 px below, at the same Left. Its h side is paired
        ' with this tile's b number (chiffre1b).
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle13_3.Top + 53 = ctrl3.Top And triangle13_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        ' The same rollback as the right-neighbour check: the tile
                                        ' goes back to triangle13_2's spot, is re-enabled and the
                                        ' handler ends.
                                        triangle13_3.Top = triangle13_2.Top
                                        triangle13_3.Left = triangle13_2.Left
                                        triangle13_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap check scans the odd-suffixed tiles (1, 3, 5), the set this tile belongs to;
        ' the name test keeps it from matching itself. It runs whatever attempt 1 found. A locked
        ' tile at exactly this tile's Top and Left sends it back and ends the handler.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle13_3.Top = ctrl4.Top And triangle13_3.Left = ctrl4.Left And ctrl4.Name <> "triangle13_3" Then
                                triangle13_3.Enabled = True
                                triangle13_3.Top = triangle13_2.Top
                                triangle13_3.Left = triangle13_2.Left
                                triangle13_3.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A form is built only when attempt 1 locked the tile. Show is called before the fields
        ' are filled, so the form appears first and is then filled in.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' operation picks the sign. 1 adds. 2 subtracts and 4 divides, each with the larger
            ' number first, so 3 and 7 give 7 - 3. 3 multiplies with the order chosen at random.
            ' Any other value leaves row 1's fields as the form set them.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' On a tie the Else branch puts chiffre1g first, which gives the same text either
                ' way.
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
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with even odds. Randomize reseeds from the system timer before each draw.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If


            ' Row 2 pairs the right neighbour's g number with this tile's d number, using the same
            ' operation rules as row 1.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' Row 3 pairs the lower neighbour's h number with this tile's b number.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then

                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then

                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = ":"

                End If

            End If
            ' A row with no matched neighbour shows "/" in every field, and its answer box is
            ' disabled so it cannot be filled.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, leaving a single
            ' operation to answer.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the operand fields of each filled row get nombrechiffre
            ' followed by " x". Rows 2 and 3 get this only when their neighbour matched, so their
            ' "/" placeholders stay unlabelled.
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

        ' Attempt 2 runs only if attempt 1 locked nothing. It looks for a locked tile that this
        ' one was dropped to the left of. The target spot is 30 px left of the anchor: an anchor
        ' at Left 100 gives a target of 70, so drops from 60 to 80 snap.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                If triangle13_3.Top - ctrl.Top <= 10 And triangle13_3.Top - ctrl.Top >= -10 And triangle13_3.Left - (ctrl.Left - 30) <= 10 And triangle13_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's g side must carry code 1 or 4. This pairs the
                                    ' anchor's g number with this tile's d number in row 1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle13_3.Top = ctrl.Top
                                        triangle13_3.Left = ctrl.Left - 30
                                        triangle13_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch, marking that the
                                        ' lock came from attempt 2.
                                        gauche = 1
                                    Else
                                        ' The rejection here leaves Enabled untouched; it returns
                                        ' the tile to triangle13_2's spot and ends the handler.
                                        triangle13_3.Top = triangle13_2.Top
                                        triangle13_3.Left = triangle13_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This looks for a locked tile exactly 30 px to the left. Its d side (code 2 or 4) is
            ' paired with this tile's g number.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle13_3.Left - 30 = ctrl2.Left And triangle13_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle13_3.Top = triangle13_2.Top
                                            triangle13_3.Left = triangle13_2.Left
                                            triangle13_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The check below is the same as in attempt 1: a tile 53 px down, with its h side
            ' paired with chiffre1b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle13_3.Top + 53 = ctrl3.Top And triangle13_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle13_3.Top = triangle13_2.Top
                                            triangle13_3.Left = triangle13_2.Left
                                            triangle13_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap test as in attempt 1, run against the position left by attempt 2 or
            ' by the drop itself.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_3.Top = ctrl4.Top And triangle13_3.Left = ctrl4.Left And ctrl4.Name <> "triangle13_3" Then
                                    triangle13_3.Enabled = True
                                    triangle13_3.Top = triangle13_2.Top
                                    triangle13_3.Left = triangle13_2.Left
                                    triangle13_3.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 here pairs the anchor's g number (chiffre2g) with this tile's d number
            ' (chiffre1d).
            If trg2 = 1 Then
                Dim calculseul1 As New calculseul
                calculseul1.Show()
                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2g
                    calculseul1.chiffre2.Text = chiffre1d
                    calculseul1.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example for subtraction: chiffre2g = 2 and chiffre1d = 4 fail the test, so
                    ' the row reads 4 - 2 and no negative result is asked for.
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
                    mul = Int(2 * Rnd() + 1)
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


                ' Row 2 pairs the left neighbour's d number (chiffre3d) with this tile's g number.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Row 3 reuses chiffre4h from the lower-neighbour check of this attempt.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                        calculseul1.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then

                            calculseul1.chiffre5.Text = chiffre4h
                            calculseul1.chiffre6.Text = chiffre1b
                        Else
                            calculseul1.chiffre5.Text = chiffre1b
                            calculseul1.chiffre6.Text = chiffre4h
                        End If
                        calculseul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            calculseul1.chiffre5.Text = chiffre4h
                            calculseul1.chiffre6.Text = chiffre1b
                        Else
                            calculseul1.chiffre5.Text = chiffre1b
                            calculseul1.chiffre6.Text = chiffre4h
                        End If
                        calculseul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then

                            calculseul1.chiffre5.Text = chiffre4h
                            calculseul1.chiffre6.Text = chiffre1b
                        Else
                            calculseul1.chiffre5.Text = chiffre1b
                            calculseul1.chiffre6.Text = chiffre4h
                        End If
                        calculseul1.signe3.Text = ":"

                    End If

                End If
                ' The missing-row handling matches attempt 1, driven by this attempt's trd2 and
                ' trh2 flags.
                If trd2 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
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

        ' Attempt 3 runs only when both side attempts failed. It looks for a locked tile that this
        ' one was dropped above. Example: anchor Top 300 and drop Top 250 give 250 - 300 + 53 = 3,
        ' inside the range, so the tile snaps to Top 247 at the anchor's Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                If triangle13_3.Top - ctrl.Top + 53 <= 10 And triangle13_3.Top - ctrl.Top + 53 >= -10 And triangle13_3.Left - ctrl.Left <= 10 And triangle13_3.Left - ctrl.Left >= -10 Then
                                    ' The anchor's h side must carry code 3 or 4. Its number is
                                    ' paired with this tile's b number in row 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle13_3.Top = ctrl.Top - 53
                                        triangle13_3.Left = ctrl.Left
                                        triangle13_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle13_3.Top = triangle13_2.Top
                                        triangle13_3.Left = triangle13_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the tile above the anchor, this looks for a locked tile exactly 30 px to the
            ' left, whose d side (code 2 or 4) sets chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle13_3.Left - 30 = ctrl2.Left And triangle13_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle13_3.Top = triangle13_2.Top
                                            triangle13_3.Left = triangle13_2.Left
                                            triangle13_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This looks for a locked tile exactly 30 px to the right, whose g side (code 1 or 4)
            ' sets chiffre3g and the same trd3 flag.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle13_3.Left + 30 = ctrl3.Left And triangle13_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle13_3.Top = triangle13_2.Top
                                            triangle13_3.Left = triangle13_2.Left
                                            triangle13_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap test, run against the spot 53 px above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_3.Top = ctrl4.Top And triangle13_3.Left = ctrl4.Left And ctrl4.Name <> "triangle13_3" Then
                                    triangle13_3.Enabled = True
                                    triangle13_3.Top = triangle13_2.Top
                                    triangle13_3.Left = triangle13_2.Left
                                    triangle13_3.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 here pairs the anchor's h number (chiffre2h) with this tile's b number
            ' (chiffre1b).
            If trg3 = 1 Then
                Dim calculseul1 As New calculseul
                calculseul1.Show()
                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2h
                    calculseul1.chiffre2.Text = chiffre1b
                    calculseul1.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then

                        calculseul1.chiffre1.Text = chiffre2h
                        calculseul1.chiffre2.Text = chiffre1b
                    Else
                        calculseul1.chiffre1.Text = chiffre1b
                        calculseul1.chiffre2.Text = chiffre2h
                    End If
                    calculseul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre1.Text = chiffre2h
                        calculseul1.chiffre2.Text = chiffre1b
                    Else
                        calculseul1.chiffre1.Text = chiffre1b
                        calculseul1.chiffre2.Text = chiffre2h
                    End If
                    calculseul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul1.chiffre1.Text = chiffre2h
                        calculseul1.chiffre2.Text = chiffre1b
                    Else
                        calculseul1.chiffre1.Text = chiffre1b
                        calculseul1.chiffre2.Text = chiffre2h
                    End If
                    calculseul1.signe1.Text = ":"
                End If


                ' Row 2 is filled from chiffre3d and this tile's g number whenever trd3 is 1.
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
                        mul = Int(2 * Rnd() + 1)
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
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                        calculseul1.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then

                            calculseul1.chiffre5.Text = chiffre4h
                            calculseul1.chiffre6.Text = chiffre1b
                        Else
                            calculseul1.chiffre5.Text = chiffre1b
                            calculseul1.chiffre6.Text = chiffre4h
                        End If
                        calculseul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            calculseul1.chiffre5.Text = chiffre4h
                            calculseul1.chiffre6.Text = chiffre1b
                        Else
                            calculseul1.chiffre5.Text = chiffre1b
                            calculseul1.chiffre6.Text = chiffre4h
                        End If
                        calculseul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then

                            calculseul1.chiffre5.Text = chiffre4h
                            calculseul1.chiffre6.Text = chiffre1b
                        Else
                            calculseul1.chiffre5.Text = chiffre1b
                            calculseul1.chiffre6.Text = chiffre4h
                        End If
                        calculseul1.signe3.Text = ":"

                    End If
                End If
                ' The placeholders and disabled boxes follow the same rules as in the other two
                ' attempts, using the trd3 and trh3 flags.
                If trd3 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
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
        ' Exactly one attempt can succeed, so each accepted drop adds 1 to compteurtriangle, and
        ' the new count is written to compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' This path covers a drop near no locked tile. The tile goes back to triangle13_2's spot
        ' and Enabled keeps its value, because no attempt changed it on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle13_3.Top = triangle13_2.Top
            triangle13_3.Left = triangle13_2.Left
        End If
    End Sub
End Class
