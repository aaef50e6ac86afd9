' Places a dragged triangle tile by matching it against tiles already fixed on Panel1, then builds
' an arithmetic exercise from the numbers on the edges that meet. Controls are found by building
' names such as "triangle12_3" and scanning Panel1.Controls for that name, and a tile counts as
' placed when it is disabled. Edge colours and numbers come back through form-level fields:
' couleur_triangle reads couleur1 and leaves couleur, and chiffrage reads chiffre and leaves
' chiffred, chiffreg or chiffreb. Each attachment direction runs its steps in a fixed order:
' anchor snap, side-edge checks, overlap check, then the calculseul form. The trg, trd and trh
' flags carry results between those steps, while the shared operation, chiffremultiple and
' nombrechiffre fields set the operator and labels shown on the form.
Imports System.Math
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Drop handler for triangle4_4. The tile can attach to only one already-placed tile, tried in
    ''' a fixed priority: to that tile's right, then to its left, then below it. Once attached, the
    ''' two remaining neighbour spots are checked at exact offsets. One exercise form then opens
    ''' with one row per touching edge, and the placed-tile counter goes up. A wrong colour or an
    ''' occupied spot sends the tile back to triangle4_1's position and ends the handler with no
    ''' exercise and no count. The placement logic does not run on a right-button release.
    ''' </summary>
    Private Sub triangle4_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle4_4.MouseUpEvent
        ' A right-button release hides this tile and shows triangle4_5 raised above the other
        ' controls. The placement checks below do not run for triangle4_4 afterwards.
        If e.button = 2 Then
            triangle4_4.Visible = False
            triangle4_5.Visible = True
            triangle4_5.BringToFront()
            Exit Sub
        End If
        ' Only a button value of 1 clears the drag flag. Any other value except 2 leaves
        ' _mouseDown unchanged but still runs the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are form-level, so they keep their values between calls and must be cleared
        ' before any phase reads them. trg1 to trg3 record which attachment direction succeeded,
        ' and the trd and trh flags record whether each of the two other edges touches a placed
        ' tile.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed edge numbers of this tile. The pairings below match chiffre1g with a left
        ' neighbour's d edge, chiffre1d with a right neighbour's g edge, and chiffre1h with the b
        ' edge of a tile 53 pixels above.
        chiffre1g = 6
        chiffre1d = 1
        chiffre1h = 8
        ' Phase 1 looks for an anchor on the left, so the tile goes to the anchor's right. Only
        ' suffixes 1, 3 and 5 of rows 1 to 61 are tried, and a built name with no control simply
        ' matches nothing. Every accepted match moves the tile again, and later anchors are
        ' compared against the new position, so when several anchors fit, the last one scanned
        ' wins.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must be disabled, which is how a placed tile is marked. The
                        ' drop must also sit higher than socle1's top by at least one tile height,
                        ' so a drop lower than that matches no anchor in any phase.
                        If Not ctrl.Enabled And triangle4_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 skips the eight letters of "triangle", so
                            ' "triangle12_3" gives "coul12_3d", the key for that anchor's d edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop is accepted within 10 pixels either way of the spot 30
                            ' pixels right of the anchor at the same height. Example: an anchor at
                            ' Left 200, Top 100 and a drop at Left 236, Top 92 give 236 - 230 = 6
                            ' and 92 - 100 = -8. Both are in range, so the tile snaps to Left 230,
                            ' Top 100.
                            If triangle4_4.Top - ctrl.Top <= 10 And triangle4_4.Top - ctrl.Top >= -10 And triangle4_4.Left - (ctrl.Left + 30) <= 10 And triangle4_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' An anchor's d edge accepts only colour codes 2 or 4. Code 4
                                ' passes every edge test in this handler.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage turns the chiffre key into a number left in
                                    ' chiffred. It is copied at once because the next chiffrage
                                    ' call overwrites the shared fields.
                                    chiffrage()
                                    ' chiffre2d is the anchor's number for the first exercise row,
                                    ' where it meets chiffre1g.
                                    chiffre2d = chiffred
                                    triangle4_4.Top = ctrl.Top
                                    triangle4_4.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed under the same Not
                                    ' Enabled test that this handler applies to other tiles.
                                    triangle4_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Leaving here skips the overlap check, the fallback and the
                                    ' counter, so this position is final for this release.
                                    triangle4_4.Top = triangle4_1.Top
                                    triangle4_4.Left = triangle4_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next
        ' Side check for the right edge. After the snap, a placed tile exactly 30 pixels further
        ' right at the same Top must show colour 3 or 4 on its g edge. Exact equality is enough
        ' because the snap has already aligned this tile to its anchor.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: from Left 230, Top 100, only a tile at Left 260, Top
                                ' 100 matches.
                                If triangle4_4.Left + 30 = ctrl2.Left And triangle4_4.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is the right neighbour's g number, paired with
                                        ' chiffre1d in the second exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clash on a side edge undoes the whole placement,
                                        ' including the disabling done at the snap, so the tile
                                        ' can be dragged again.
                                        triangle4_4.Top = triangle4_1.Top
                                        triangle4_4.Left = triangle4_1.Left
                                        triangle4_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Side check for the top edge. A placed tile exactly 53 pixels higher at the same Left
        ' must show colour 1 or 4 on its b edge, and its number goes to chiffre4b for the third
        ' row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: at Top 100 this needs a placed tile at Top 47 with the
                                ' same Left.
                                If triangle4_4.Top - 53 = ctrl3.Top And triangle4_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle4_4.Top = triangle4_1.Top
                                        triangle4_4.Left = triangle4_1.Left
                                        triangle4_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check: a placed tile with suffix 2, 4 or 6 at exactly this position rejects the
        ' drop. This tile's own name is excluded because, once snapped and disabled, it would
        ' match itself. The check also runs when no anchor was found, against the unsnapped drop
        ' position, and leaving here skips phases 2 and 3.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            If triangle4_4.Top = ctrl4.Top And triangle4_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle4_4" Then
                                ' Enabled is set to True both before and after the move back, so
                                ' the tile ends up draggable again.
                                triangle4_4.Enabled = True
                                triangle4_4.Top = triangle4_1.Top
                                triangle4_4.Left = triangle4_1.Left
                                triangle4_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul form is created and shown for each successful placement. The first row
        ' always pairs the anchor's edge number with this tile's matching edge number.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' Timer2 is enabled and valide set to "1" on every path that opens a form, in all
            ' three phases.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the operator: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division. Any other value leaves the first row's labels and sign unset.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first. Example: chiffre2d 3 against
                ' chiffre1g 6 shows "6 - 3". On a tie the else branch runs, which produces the
                ' same text.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Because 2 * Rnd() lies in [0, 2), Int
                ' of it plus 1 is 1 or 2 with equal odds, which decides which factor is shown
                ' first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction, larger first.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' The second row exists only if the right-edge neighbour was found. It pairs chiffre3g
            ' with chiffre1d under the same operator rules as the first row.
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' The third row exists only if the neighbour above was found. It pairs chiffre4b with
            ' this tile's chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If
            ' Rows without a neighbour are filled with "/" and their result boxes disabled, so
            ' only rows for touching edges can be answered.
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
            ' The total box is disabled only when both extra rows are absent. A single extra row
            ' keeps it active.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown row gets prefix labels of nombrechiffre
            ' followed by " x", so with nombrechiffre 10 they read "10 x". m1 and m2 are always
            ' set, and m3 to m6 only for rows that exist.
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
        ' Phase 2 runs only when phase 1 found no anchor. It looks for an anchor on the right, the
        ' tile goes 30 pixels to that anchor's left, and the anchor's g edge must show colour 3 or
        ' 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same height limit as phase 1. Here the colour key ends in "g", the
                            ' anchor's left edge.
                            If Not ctrl.Enabled And triangle4_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 200, Top 100 and a drop at Left 165,
                                ' Top 105 give 165 - 170 = -5 and 105 - 100 = 5. Both are within
                                ' 10, so the tile snaps to Left 170, Top 100.
                                If triangle4_4.Top - ctrl.Top <= 10 And triangle4_4.Top - ctrl.Top >= -10 And triangle4_4.Left - (ctrl.Left - 30) <= 10 And triangle4_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is the anchor's number for row one, where it
                                        ' meets this tile's chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle4_4.Top = ctrl.Top
                                        triangle4_4.Left = ctrl.Left - 30
                                        triangle4_4.Enabled = False
                                        ' trg2 gates the side checks, the form and the counter for
                                        ' this phase.
                                        trg2 = 1
                                        ' gauche is set only in this phase, for an attachment on
                                        ' an anchor's left side. This handler never reads or
                                        ' clears it.
                                        gauche = 1
                                    Else
                                        triangle4_4.Top = triangle4_1.Top
                                        triangle4_4.Left = triangle4_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' With the tile left of its anchor, the remaining side edge is on the left. A placed
            ' tile exactly 30 pixels further left must show colour 2 or 4 on its d edge, and
            ' chiffre3d is then paired with chiffre1g in row two.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: from Left 170, Top 100, only a tile at Left 140,
                                    ' Top 100 matches.
                                    If triangle4_4.Left - 30 = ctrl2.Left And triangle4_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle4_4.Top = triangle4_1.Top
                                            triangle4_4.Left = triangle4_1.Left
                                            triangle4_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The top edge is checked exactly as in phase 1, again storing into chiffre4b. Only
            ' the flag name differs.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle4_4.Top - 53 = ctrl3.Top And triangle4_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle4_4.Top = triangle4_1.Top
                                            triangle4_4.Left = triangle4_1.Left
                                            triangle4_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as in phase 1, now against the phase 2 position. It also runs
            ' when phase 2 found no anchor, and leaving here skips phase 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle4_4.Top = ctrl4.Top And triangle4_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle4_4" Then
                                    triangle4_4.Enabled = True
                                    triangle4_4.Top = triangle4_1.Top
                                    triangle4_4.Left = triangle4_1.Left
                                    triangle4_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' Row one pairs chiffre2g with chiffre1d, row two chiffre3d with chiffre1g, and row
            ' three chiffre4b with chiffre1h. The left and right pairings are therefore mirrored
            ' from phase 1.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g 9 against chiffre1d 1 shows "9 - 1".
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' As in phase 1, mul decides which factor appears first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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


                ' Missing rows are marked the same way as in phase 1.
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
        ' Phase 3 runs only when neither side attachment worked. The anchor sits above, the tile
        ' goes 53 pixels below it at the same Left, and the anchor's b edge must show colour 1 or
        ' 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same height limit again. The key ends in "b", the anchor's bottom
                            ' edge.
                            If Not ctrl.Enabled And triangle4_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: an anchor at Left 200, Top 100 and a drop at Left 206,
                                ' Top 160 give 160 - 100 - 53 = 7 and 206 - 200 = 6. Both are
                                ' within 10, so the tile snaps to Left 200, Top 153.
                                If triangle4_4.Top - ctrl.Top - 53 <= 10 And triangle4_4.Top - ctrl.Top - 53 >= -10 And triangle4_4.Left - ctrl.Left <= 10 And triangle4_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle4_4.Top = ctrl.Top + 53
                                        triangle4_4.Left = ctrl.Left
                                        ' Because the tile is disabled here, a failed side check
                                        ' below must re-enable it, and those branches do.
                                        triangle4_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle4_4.Top = triangle4_1.Top
                                        triangle4_4.Left = triangle4_1.Left
                                        ' As in the other phases, a colour mismatch on the anchor
                                        ' leaves without the overlap check or the counter.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this phase the side checks cover the left and right edges. A placed tile exactly
            ' 30 pixels to the left must show 2 or 4 on its d edge, giving chiffre3d, which is
            ' paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle4_4.Left - 30 = ctrl2.Left And triangle4_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle4_4.Top = triangle4_1.Top
                                            triangle4_4.Left = triangle4_1.Left
                                            triangle4_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right-hand neighbour is recorded in trh3 and chiffre4g, which feed the third
            ' row. Here that row pairs with chiffre1d, not chiffre1h.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Example: from Left 200, Top 153, only a tile at Left 230,
                                    ' Top 153 matches.
                                    If triangle4_4.Left + 30 = ctrl3.Left And triangle4_4.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle4_4.Top = triangle4_1.Top
                                            triangle4_4.Left = triangle4_1.Left
                                            triangle4_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap check again, now against the phase 3 position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle4_4.Top = ctrl4.Top And triangle4_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle4_4" Then
                                    triangle4_4.Enabled = True
                                    triangle4_4.Top = triangle4_1.Top
                                    triangle4_4.Left = triangle4_1.Left
                                    triangle4_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs the anchor's chiffre2b with chiffre1h. This is the only row in this
            ' phase that uses the top-edge number.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h

                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If
                ' The third row pairs the right-hand neighbour's chiffre4g with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If


                ' Rows with no neighbour show "/" and cannot be answered.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                ' The prefix labels follow the same rule: m3 to m6 are set only for rows that
                ' exist.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' No anchor was found in any phase, so the tile returns to triangle4_1's position. An
        ' overlap check may already have exited with the same effect.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle4_4.Top = triangle4_1.Top
            triangle4_4.Left = triangle4_1.Left
        End If
        ' At most one phase can set its trg flag, so the counter rises by exactly one per
        ' successful release, and compteur shows the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
