' Handles a mouse release on the piece triangle6_3 inside Panel1. A right-button release swaps it
' for triangle6_4. Any other release tries to snap it beside an already placed, disabled triangle,
' found by building names "triangle{a}_{b}" and searching Panel1.Controls. Up to three placements
' are tried in order: to the right of an anchor, to its left, then above it, and each later one
' runs only if the earlier ones did not snap. Every check writes a shared input field (couleur1 or
' chiffre), calls couleur_triangle or chiffrage, then reads the shared output (couleur, chiffreg,
' chiffred or chiffreh) at once, so that order of steps must be kept. An accepted placement opens
' a new calculseul form with one arithmetic pair per matched edge and increments compteurtriangle,
' while a rejected drop moves the piece back onto triangle6_2's position.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each branch returns early with Exit Sub when a placement is refused, so the counter update
    ''' at the end of this handler only runs when no refusal happened.
    ''' </summary>
    Private Sub triangle6_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle6_3.MouseUpEvent
        ' One calculseul form variable per placement phase: calcult for the right-of-anchor phase,
        ' calcultd for the left-of-anchor phase and calculth for the above-anchor phase. Each is
        ' created only when its phase snaps.
        Dim calcult As calculseul
        Dim calcultd As calculseul
        Dim calculth As calculseul
        ' Button 2 flips the piece by swapping in triangle6_4. The placement checks below do not run
        ' for triangle6_3.
        If e.button = 2 Then
            triangle6_3.Visible = False
            triangle6_4.Visible = True
            triangle6_4.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for the left button. A release with any other button value
        ' except 2 still runs the placement logic below with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are class-level and are reset on every release, so a match from an
        ' earlier drop cannot carry into this one. The trg flags record that an anchor snapped in
        ' phase 1, 2 or 3, and the trd and trh flags record a second or third matching neighbour
        ' in that phase.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed values for this piece's own edges. They are paired with the neighbours' values
        ' when the calculseul form is filled: chiffre1g with a right-tagged anchor, chiffre1d with
        ' a left-tagged neighbour, and chiffre1b with a bottom ("h") neighbour.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1b = 8
        ' Phase 1 searches for an anchor among the even-indexed triangles, suffixes 2, 4 and 6,
        ' for indices 1 to 61. Each name is matched by walking all of Panel1.Controls, so a
        ' missing name is simply skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls take part, which is the state this handler gives
                        ' a piece once it snaps. The anchor must also have a Top value above
                        ' socle1.Top minus one triangle height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the 8-character prefix "triangle", so
                            ' "triangle12_4" gives "12_4" and couleur1 becomes "coul12_4d".
                            ' couleur_triangle is called right after, and couleur is read from it
                            ' below.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()

                            ' This is a ±10 pixel snap window around the slot 30 pixels to the
                            ' right of the anchor. Example: with the anchor at Left 100 and Top
                            ' 200, a drop at Left 137 and Top 195 gives 137 - 130 = 7 and 195 -
                            ' 200 = -5. Both are within range, so the piece snaps to Left 130, Top
                            ' 200.
                            If triangle6_3.Top - ctrl.Top <= 10 And triangle6_3.Top - ctrl.Top >= -10 And triangle6_3.Left - (ctrl.Left + 30) <= 10 And triangle6_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's "d" edge must have colour code 1 or 4. Any other
                                ' code refuses the drop, and no further anchors are examined.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage reads the chiffre name set just above, and
                                    ' chiffred is copied immediately. A later chiffrage call would
                                    ' reuse the same shared output.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping aligns the piece exactly on the grid. The neighbour
                                    ' checks that follow can then use exact equality instead of a
                                    ' tolerance. Disabling the piece makes it eligible as an
                                    ' anchor or neighbour in the scans of other pieces.
                                    triangle6_3.Top = ctrl.Top
                                    triangle6_3.Left = ctrl.Left + 30
                                    triangle6_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A refused colour sends the piece back to triangle6_2's
                                    ' position. Exit Sub skips the counter and any calculseul
                                    ' form.
                                    triangle6_3.Top = triangle6_2.Top
                                    triangle6_3.Left = triangle6_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The neighbour checks only run once an anchor has snapped, because they measure from the
        ' snapped position.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Looks for a disabled triangle exactly 30 pixels to the right of
                                ' the snapped piece, on the same Top. Unlike the anchor search,
                                ' there is no socle1 height filter here.
                                If triangle6_3.Left + 30 = ctrl2.Left And triangle6_3.Top = ctrl2.Top Then
                                    ' The neighbour's "g" edge must have colour code 2 or 4.
                                    ' Otherwise the piece is put back and re-enabled, because it
                                    ' was disabled when it snapped to the anchor.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle6_3.Top = triangle6_2.Top
                                        triangle6_3.Left = triangle6_2.Left
                                        triangle6_3.Enabled = True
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
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' The third edge is tested against a triangle 53 pixels lower at
                                ' the same Left. 53 is the vertical step used by every placement
                                ' in this handler.
                                If triangle6_3.Top + 53 = ctrl3.Top And triangle6_3.Left = ctrl3.Left Then
                                    ' The lower neighbour's "h" edge must have colour code 3 or 4.
                                    ' The accepted value goes to chiffre4h, which fills the third
                                    ' row of the form.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle6_3.Top = triangle6_2.Top
                                        triangle6_3.Left = triangle6_2.Left
                                        triangle6_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This overlap check runs whether or not an anchor snapped. It looks at the odd-indexed
        ' triangles, suffixes 1, 3 and 5, and refuses the drop if a disabled one already sits at
        ' exactly the same Top and Left.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle6_3 has an odd suffix and,
                            ' once disabled by the snap, would otherwise match its own position
                            ' and always refuse itself.
                            If triangle6_3.Top = ctrl4.Top And triangle6_3.Left = ctrl4.Left And ctrl4.Name <> "triangle6_3" Then
                                triangle6_3.Enabled = True
                                triangle6_3.Top = triangle6_2.Top
                                triangle6_3.Left = triangle6_2.Left
                                triangle6_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul window is created and shown for each accepted drop. Its first row is
        ' always filled, and the second and third rows depend on trd1 and trh1.
        If trg1 = 1 Then
            calcult = New calculseul
            calcult.Show()

            ' operation selects the exercise: 1 is addition, 2 is subtraction, 3 is multiplication
            ' and 4 is division shown with ":". The first row pairs the anchor's value chiffre2d
            ' with this piece's chiffre1g.
            If operation = 1 Then
                calcult.chiffre1.Text = chiffre2d
                calcult.chiffre2.Text = chiffre1g
                calcult.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger operand is put first. Example: chiffre2d = 3 and
                ' chiffre1g = 5 gives 3 > 5 false, so the row reads 5 - 3.
                If chiffre2d > chiffre1g Then
                    calcult.chiffre1.Text = chiffre2d
                    calcult.chiffre2.Text = chiffre1g
                Else
                    calcult.chiffre1.Text = chiffre1g
                    calcult.chiffre2.Text = chiffre2d
                End If
                calcult.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. The order of the two factors is therefore picked at random with equal
                ' chance.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcult.chiffre1.Text = chiffre2d
                    calcult.chiffre2.Text = chiffre1g
                Else
                    calcult.chiffre1.Text = chiffre1g
                    calcult.chiffre2.Text = chiffre2d
                End If
                calcult.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction. Example: 8 and 2
                ' are shown as 8 : 2 whichever edge each came from.
                If chiffre2d > chiffre1g Then
                    calcult.chiffre1.Text = chiffre2d
                    calcult.chiffre2.Text = chiffre1g
                Else
                    calcult.chiffre1.Text = chiffre1g
                    calcult.chiffre2.Text = chiffre2d
                End If
                calcult.signe1.Text = ":"
            End If

            ' The second row pairs the right neighbour's chiffre3g with this piece's chiffre1d,
            ' using the same per-operation ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcult.chiffre3.Text = chiffre3g
                    calcult.chiffre4.Text = chiffre1d
                    calcult.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcult.chiffre3.Text = chiffre3g
                        calcult.chiffre4.Text = chiffre1d
                    Else
                        calcult.chiffre3.Text = chiffre1d
                        calcult.chiffre4.Text = chiffre3g
                    End If
                    calcult.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcult.chiffre3.Text = chiffre3g
                        calcult.chiffre4.Text = chiffre1d
                    Else
                        calcult.chiffre3.Text = chiffre1d
                        calcult.chiffre4.Text = chiffre3g
                    End If
                    calcult.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcult.chiffre3.Text = chiffre3g
                        calcult.chiffre4.Text = chiffre1d
                    Else
                        calcult.chiffre3.Text = chiffre1d
                        calcult.chiffre4.Text = chiffre3g
                    End If
                    calcult.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the lower neighbour's chiffre4h with this piece's chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcult.chiffre5.Text = chiffre4h
                    calcult.chiffre6.Text = chiffre1b
                    calcult.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcult.chiffre5.Text = chiffre4h
                        calcult.chiffre6.Text = chiffre1b
                    Else
                        calcult.chiffre5.Text = chiffre1b
                        calcult.chiffre6.Text = chiffre4h
                    End If
                    calcult.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcult.chiffre5.Text = chiffre4h
                        calcult.chiffre6.Text = chiffre1b
                    Else
                        calcult.chiffre5.Text = chiffre1b
                        calcult.chiffre6.Text = chiffre4h
                    End If
                    calcult.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcult.chiffre5.Text = chiffre4h
                        calcult.chiffre6.Text = chiffre1b
                    Else
                        calcult.chiffre5.Text = chiffre1b
                        calcult.chiffre6.Text = chiffre4h
                    End If
                    calcult.signe3.Text = ":"
                End If
            End If

            ' A row with no matched neighbour has its operands and result shown as "/", and its
            ' result box is disabled so it cannot be answered.
            If trd1 = 0 Then
                calcult.chiffre3.Text = "/"
                calcult.chiffre4.Text = "/"
                calcult.resultat2.Text = "/"
                calcult.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcult.chiffre5.Text = "/"
                calcult.chiffre6.Text = "/"
                calcult.resultat3.Text = "/"
                calcult.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both the second and third rows are absent, which
            ' leaves a single-row exercise.
            If trd1 = 0 And trh1 = 0 Then
                calcult.total.Text = "/"
                calcult.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active operand gets a multiplier prefix. Example:
            ' nombrechiffre = 3 shows "3 x". m1 and m2 are always set, while m3 to m6 are set only
            ' for rows that were matched.
            If chiffremultiple = 1 Then
                calcult.m1.Text = nombrechiffre & " x"
                calcult.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcult.m3.Text = nombrechiffre & " x"
                    calcult.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcult.m5.Text = nombrechiffre & " x"
                    calcult.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ' Phase 2 is the mirror of phase 1. It runs only when no right-side anchor snapped, and it
        ' tries to place the piece 30 pixels to the left of an anchor.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the anchor's "g" edge is tested, the counterpart of the "d"
                                ' edge used in phase 1.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Example: with the anchor at Left 100 and Top 200, the target
                                ' slot is Left 70. A drop at Left 64 and Top 208 gives -6 and 8,
                                ' both within ±10, so the piece snaps to Left 70, Top 200.
                                If triangle6_3.Top - ctrl.Top <= 10 And triangle6_3.Top - ctrl.Top >= -10 And triangle6_3.Left - (ctrl.Left - 30) <= 10 And triangle6_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle6_3.Top = ctrl.Top
                                        triangle6_3.Left = ctrl.Left - 30
                                        triangle6_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this phase and is not reset
                                        ' by this handler.
                                        gauche = 1
                                    Else
                                        triangle6_3.Top = triangle6_2.Top
                                        triangle6_3.Left = triangle6_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' The phase 2 neighbour sits 30 pixels further left on the
                                    ' same Top. Its "d" edge must have colour code 1 or 4 and
                                    ' supplies chiffre3d.
                                    If triangle6_3.Left - 30 = ctrl2.Left And triangle6_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle6_3.Top = triangle6_2.Top
                                            triangle6_3.Left = triangle6_2.Left
                                            triangle6_3.Enabled = True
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
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    ' The lower-neighbour test matches phase 1's: exactly 53
                                    ' pixels below, colour code 3 or 4, value into chiffre4h.
                                    If triangle6_3.Top + 53 = ctrl3.Top And triangle6_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle6_3.Top = triangle6_2.Top
                                            triangle6_3.Left = triangle6_2.Left
                                            triangle6_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This repeats the overlap check for the phase 2 position. It runs even when trg2 is
            ' 0, in which case the piece has not moved from where it was dropped.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle6_3.Top = ctrl4.Top And triangle6_3.Left = ctrl4.Left And ctrl4.Name <> "triangle6_3" Then
                                    triangle6_3.Enabled = True
                                    triangle6_3.Top = triangle6_2.Top
                                    triangle6_3.Left = triangle6_2.Left
                                    triangle6_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The phase 2 form pairs chiffre2g with chiffre1d in its first row, chiffre3d with
            ' chiffre1g in its second row, and chiffre4h with chiffre1b in its third row. The
            ' ordering rules per operation match phase 1.
            If trg2 = 1 Then

                calcultd = New calculseul
                calcultd.Show()

                If operation = 1 Then
                    calcultd.chiffre1.Text = chiffre2g
                    calcultd.chiffre2.Text = chiffre1d
                    calcultd.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example for subtraction: chiffre2g = 7 and chiffre1d = 8 gives 7 > 8 false,
                    ' so the row reads 8 - 7.
                    If chiffre2g > chiffre1d Then
                        calcultd.chiffre1.Text = chiffre2g
                        calcultd.chiffre2.Text = chiffre1d
                    Else
                        calcultd.chiffre1.Text = chiffre1d
                        calcultd.chiffre2.Text = chiffre2g
                    End If
                    calcultd.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcultd.chiffre1.Text = chiffre2g
                        calcultd.chiffre2.Text = chiffre1d
                    Else
                        calcultd.chiffre1.Text = chiffre1d
                        calcultd.chiffre2.Text = chiffre2g
                    End If
                    calcultd.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcultd.chiffre1.Text = chiffre2g
                        calcultd.chiffre2.Text = chiffre1d
                    Else
                        calcultd.chiffre1.Text = chiffre1d
                        calcultd.chiffre2.Text = chiffre2g
                    End If
                    calcultd.signe1.Text = ":"
                End If

                ' The second row is filled only when a left neighbour was found. Otherwise it is
                ' marked "/" below.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcultd.chiffre3.Text = chiffre3d
                        calcultd.chiffre4.Text = chiffre1g
                        calcultd.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcultd.chiffre3.Text = chiffre3d
                            calcultd.chiffre4.Text = chiffre1g
                        Else
                            calcultd.chiffre3.Text = chiffre1g
                            calcultd.chiffre4.Text = chiffre3d
                        End If
                        calcultd.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcultd.chiffre3.Text = chiffre3d
                            calcultd.chiffre4.Text = chiffre1g
                        Else
                            calcultd.chiffre3.Text = chiffre1g
                            calcultd.chiffre4.Text = chiffre3d
                        End If
                        calcultd.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcultd.chiffre3.Text = chiffre3d
                            calcultd.chiffre4.Text = chiffre1g
                        Else
                            calcultd.chiffre3.Text = chiffre1g
                            calcultd.chiffre4.Text = chiffre3d
                        End If
                        calcultd.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcultd.chiffre5.Text = chiffre4h
                        calcultd.chiffre6.Text = chiffre1b
                        calcultd.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcultd.chiffre5.Text = chiffre4h
                            calcultd.chiffre6.Text = chiffre1b
                        Else
                            calcultd.chiffre5.Text = chiffre1b
                            calcultd.chiffre6.Text = chiffre4h
                        End If
                        calcultd.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcultd.chiffre5.Text = chiffre4h
                            calcultd.chiffre6.Text = chiffre1b
                        Else
                            calcultd.chiffre5.Text = chiffre1b
                            calcultd.chiffre6.Text = chiffre4h
                        End If
                        calcultd.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcultd.chiffre5.Text = chiffre4h
                            calcultd.chiffre6.Text = chiffre1b
                        Else
                            calcultd.chiffre5.Text = chiffre1b
                            calcultd.chiffre6.Text = chiffre4h
                        End If
                        calcultd.signe3.Text = ":"
                    End If
                End If

                ' The same "/" and disabled-box handling as phase 1 applies, now driven by trd2
                ' and trh2.
                If trd2 = 0 Then
                    calcultd.chiffre3.Text = "/"
                    calcultd.chiffre4.Text = "/"
                    calcultd.resultat2.Text = "/"
                    calcultd.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcultd.chiffre5.Text = "/"
                    calcultd.chiffre6.Text = "/"
                    calcultd.resultat3.Text = "/"
                    calcultd.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcultd.total.Text = "/"
                    calcultd.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcultd.m1.Text = nombrechiffre & " x"
                    calcultd.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcultd.m3.Text = nombrechiffre & " x"
                        calcultd.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcultd.m5.Text = nombrechiffre & " x"
                        calcultd.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' Phase 3 runs only when neither horizontal placement snapped. It tries to place the piece
        ' directly above an anchor.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's "h" edge is used, with colour code 3 or 4 accepted.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The target slot is 53 pixels above the anchor at the same Left.
                                ' Example: with the anchor at Top 300 and Left 100, a drop at Top
                                ' 250 and Left 95 gives 250 - 300 + 53 = 3 and -5. Both are within
                                ' ±10, so the piece snaps to Top 247, Left 100.
                                If triangle6_3.Top - ctrl.Top + 53 <= 10 And triangle6_3.Top - ctrl.Top + 53 >= -10 And triangle6_3.Left - ctrl.Left <= 10 And triangle6_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle6_3.Top = ctrl.Top - 53
                                        triangle6_3.Left = ctrl.Left
                                        triangle6_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle6_3.Top = triangle6_2.Top
                                        triangle6_3.Left = triangle6_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' First neighbour check for phase 3: a disabled triangle
                                    ' exactly 30 pixels to the left on the same Top. Its "d"
                                    ' colour must be 1 or 4, and its value goes to chiffre3d with
                                    ' trd3 set.
                                    If triangle6_3.Left - 30 = ctrl2.Left And triangle6_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle6_3.Top = triangle6_2.Top
                                            triangle6_3.Left = triangle6_2.Left
                                            triangle6_3.Enabled = True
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
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    ' Second neighbour check for phase 3: a disabled triangle
                                    ' exactly 30 pixels to the right. Its "g" colour must be 2 or
                                    ' 4, and on success the code stores chiffre3g and sets trd3.
                                    If triangle6_3.Left + 30 = ctrl3.Left And triangle6_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle6_3.Top = triangle6_2.Top
                                            triangle6_3.Left = triangle6_2.Left
                                            triangle6_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the overlap check for the phase 3 position, with the same self-exclusion by
            ' name as in the other phases.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle6_3.Top = ctrl4.Top And triangle6_3.Left = ctrl4.Left And ctrl4.Name <> "triangle6_3" Then
                                    triangle6_3.Enabled = True
                                    triangle6_3.Top = triangle6_2.Top
                                    triangle6_3.Left = triangle6_2.Left
                                    triangle6_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The phase 3 form uses chiffre2h with chiffre1b in the first row, chiffre3d with
            ' chiffre1g in the second row, and chiffre4h with chiffre1b in the third row, filled
            ' according to trd3 and trh3.
            If trg3 = 1 Then

                calculth = New calculseul
                calculth.Show()

                If operation = 1 Then
                    calculth.chiffre1.Text = chiffre2h
                    calculth.chiffre2.Text = chiffre1b
                    calculth.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example for subtraction: chiffre2h = 9 and chiffre1b = 8 gives 9 > 8 true,
                    ' so the row reads 9 - 8.
                    If chiffre2h > chiffre1b Then
                        calculth.chiffre1.Text = chiffre2h
                        calculth.chiffre2.Text = chiffre1b
                    Else
                        calculth.chiffre1.Text = chiffre1b
                        calculth.chiffre2.Text = chiffre2h
                    End If
                    calculth.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculth.chiffre1.Text = chiffre2h
                        calculth.chiffre2.Text = chiffre1b
                    Else
                        calculth.chiffre1.Text = chiffre1b
                        calculth.chiffre2.Text = chiffre2h
                    End If
                    calculth.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculth.chiffre1.Text = chiffre2h
                        calculth.chiffre2.Text = chiffre1b
                    Else
                        calculth.chiffre1.Text = chiffre1b
                        calculth.chiffre2.Text = chiffre2h
                    End If
                    calculth.signe1.Text = ":"
                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        calculth.chiffre3.Text = chiffre3d
                        calculth.chiffre4.Text = chiffre1g
                        calculth.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculth.chiffre3.Text = chiffre3d
                            calculth.chiffre4.Text = chiffre1g
                        Else
                            calculth.chiffre3.Text = chiffre1g
                            calculth.chiffre4.Text = chiffre3d
                        End If
                        calculth.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculth.chiffre3.Text = chiffre3d
                            calculth.chiffre4.Text = chiffre1g
                        Else
                            calculth.chiffre3.Text = chiffre1g
                            calculth.chiffre4.Text = chiffre3d
                        End If
                        calculth.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculth.chiffre3.Text = chiffre3d
                            calculth.chiffre4.Text = chiffre1g
                        Else
                            calculth.chiffre3.Text = chiffre1g
                            calculth.chiffre4.Text = chiffre3d
                        End If
                        calculth.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calculth.chiffre5.Text = chiffre4h
                        calculth.chiffre6.Text = chiffre1b
                        calculth.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculth.chiffre5.Text = chiffre4h
                            calculth.chiffre6.Text = chiffre1b
                        Else
                            calculth.chiffre5.Text = chiffre1b
                            calculth.chiffre6.Text = chiffre4h
                        End If
                        calculth.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculth.chiffre5.Text = chiffre4h
                            calculth.chiffre6.Text = chiffre1b
                        Else
                            calculth.chiffre5.Text = chiffre1b
                            calculth.chiffre6.Text = chiffre4h
                        End If
                        calculth.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculth.chiffre5.Text = chiffre4h
                            calculth.chiffre6.Text = chiffre1b
                        Else
                            calculth.chiffre5.Text = chiffre1b
                            calculth.chiffre6.Text = chiffre4h
                        End If
                        calculth.signe3.Text = ":"
                    End If
                End If

                ' Rows without a match are shown as "/" and their result boxes are disabled, as in
                ' the other phases.
                If trd3 = 0 Then
                    calculth.chiffre3.Text = "/"
                    calculth.chiffre4.Text = "/"
                    calculth.resultat2.Text = "/"
                    calculth.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculth.chiffre5.Text = "/"
                    calculth.chiffre6.Text = "/"
                    calculth.resultat3.Text = "/"
                    calculth.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculth.total.Text = "/"
                    calculth.total.Enabled = False
                End If
                ' Multiplier prefixes follow the same rules as the other phases, now gated by trd3
                ' and trh3.
                If chiffremultiple = 1 Then
                    calculth.m1.Text = nombrechiffre & " x"
                    calculth.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculth.m3.Text = nombrechiffre & " x"
                        calculth.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculth.m5.Text = nombrechiffre & " x"
                        calculth.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' When no phase found an anchor within its snap window, the piece returns to triangle6_2's
        ' position and stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle6_3.Top = triangle6_2.Top
            triangle6_3.Left = triangle6_2.Left
        End If
        ' The counter goes up by one per accepted drop, whichever phase snapped. Example:
        ' compteurtriangle = 4 becomes 5, and compteur shows 5.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
