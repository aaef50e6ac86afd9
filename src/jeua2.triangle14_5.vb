' Handles a mouse release on the tile triangle14_5 inside Panel1. A right-button release swaps it
' for triangle14_6. Any other release tries to lock it beside a tile already placed, then builds
' arithmetic rows from the numbers on the touching edges. Placement is tried in three phases in a
' fixed order: the tile placed right of an anchor, then left of one, then above one. A later phase
' runs only when the earlier ones set no trg flag. Each check writes couleur1 or chiffre before
' calling couleur_triangle or chiffrage and then reads couleur, chiffred, chiffreg or chiffreh, so
' those shared fields must be written in that order. An accepted drop opens a calculseul form and
' increments compteurtriangle, and every rejection puts the tile back at the position of
' triangle14_2.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle14_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle14_5.MouseUpEvent
        ' Button 2 is the right button. It hides this tile and shows triangle14_6, and the placement
        ' logic below does not run on triangle14_5.
        If e.button = 2 Then
            triangle14_5.Visible = False
            triangle14_6.Visible = True
            triangle14_6.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any button other than 2 still runs the placement
        ' logic below, including buttons that are neither 1 nor 2.
        If e.button = 1 Then _mouseDown = False
        ' These nine flags record what this release found. trg means the tile locked against an
        ' anchor, trd means a side neighbour was found and trh means a neighbour below was found.
        ' The suffix 1, 2 or 3 names the phase that set the flag. They are cleared on every
        ' release, so an earlier drop cannot change how this one is scored.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the tile's own edge numbers, used as the fixed operands paired with numbers
        ' read from neighbours. chiffre1g is matched against tiles on its left, chiffre1d against
        ' tiles on its right, and chiffre1b against tiles below it.
        chiffre1g = 6
        chiffre1d = 9
        chiffre1b = 6
        ' Phase 1 scans the candidate names triangle1_2 to triangle61_6, with even suffixes only.
        ' For each name it walks the whole Panel1.Controls collection, so a name with no matching
        ' control is simply skipped.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate anchor must be disabled, which is the same test this handler
                        ' uses to recognise a locked tile. Its Top must also lie above socle1.Top
                        ' minus the height of triangle1_1. For example, with socle1.Top = 500 and
                        ' a height of 53, only anchors whose Top is less than 447 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle3_4 gives couleur1 = "coul3_4d". The trailing d selects the
                            ' anchor's right-edge entry, which is the edge facing this tile when
                            ' it sits at the anchor's Left + 30.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, so couleur_triangle has to
                            ' run after couleur1 is set and before that test.
                            Call couleur_triangle()

                            ' The snap window requires the tile to be within 10 pixels of the
                            ' anchor's Top and within 10 pixels of the anchor's Left + 30.
                            ' Example: an anchor at Left 200, Top 100 and a tile dropped at Left
                            ' 236, Top 95 give 236 - 230 = 6 and 95 - 100 = -5. Both are inside
                            ' the window, so the tile snaps to Left 230, Top 100.
                            If triangle14_5.Top - ctrl.Top <= 10 And triangle14_5.Top - ctrl.Top >= -10 And triangle14_5.Left - (ctrl.Left + 30) <= 10 And triangle14_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d edge accepts only colour codes 3 and 4. Elsewhere in the
                                ' handler, g edges accept 2 or 4 and h edges accept 1 or 4, so
                                ' code 4 is accepted on every edge.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    ' chiffre must be set before chiffrage runs, and chiffred is
                                    ' read afterwards. chiffre2d keeps the anchor's number for the
                                    ' first row of the exercise.
                                    chiffre2d = chiffred

                                    triangle14_5.Top = ctrl.Top
                                    triangle14_5.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, using the same
                                    ' Enabled test the scans in this handler rely on to recognise
                                    ' locked tiles.
                                    triangle14_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the tile back to the position of
                                    ' triangle14_2 and ends the handler without changing the
                                    ' counter.
                                    triangle14_5.Top = triangle14_2.Top
                                    triangle14_5.Left = triangle14_2.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next

            Next
        Next
        ' With the tile locked, this looks for a second placed tile touching its right side. The
        ' match needs an exact Left + 30 and the same Top, with no 10-pixel tolerance. Unlike the
        ' anchor search, no socle1 height limit applies here.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g entry is read because its left edge faces this
                                ' tile's right edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()

                                If triangle14_5.Left + 30 = ctrl2.Left And triangle14_5.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g becomes the neighbour's operand for the second
                                        ' row, and trd1 switches that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle14_5.Top = triangle14_2.Top
                                        triangle14_5.Left = triangle14_2.Left
                                        ' This path re-enables the tile as well as moving it,
                                        ' which undoes the lock set during the anchor snap.
                                        triangle14_5.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' This is the third check of phase 1. A placed tile exactly 53 pixels lower at the same
        ' Left touches this tile's bottom edge, and its h entry must carry colour 1 or 4.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()

                                If triangle14_5.Top + 53 = ctrl3.Top And triangle14_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        ' chiffre4h feeds the third row, where it is paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle14_5.Top = triangle14_2.Top
                                        triangle14_5.Left = triangle14_2.Left
                                        triangle14_5.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This occupancy check runs whether or not a snap happened. If a disabled tile with an odd
        ' suffix (1, 3 or 5) sits at exactly the same Top and Left, the spot is taken. The tile
        ' then goes back to triangle14_2's position, re-enabled.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test matters because this tile is disabled after a snap and
                            ' always sits at its own position. Without it, this tile would match
                            ' itself and every snap would be rejected.
                            If triangle14_5.Top = ctrl4.Top And triangle14_5.Left = ctrl4.Left And ctrl4.Name <> "triangle14_5" Then
                                triangle14_5.Enabled = True

                                triangle14_5.Top = triangle14_2.Top
                                triangle14_5.Left = triangle14_2.Left
                                triangle14_5.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The form is built only after all rejection checks of this phase have had their chance to
        ' exit. Phases 2 and 3 are skipped once trg1 is 1, so a tile sent back in this phase does
        ' not get a form.
        If trg1 = 1 Then
            ' A new calculseul instance is created on each accepted drop. The handler keeps it
            ' only in a local variable, so no reference remains after returning.
            Dim calcul As New calculseul()
            calcul.Show()

            ' operation selects the sign shown for every row. The rows are chiffre1/chiffre2 with
            ' signe1, chiffre3/chiffre4 with signe2, and chiffre5/chiffre6 with signe3. For
            ' addition, the neighbour's number is written first.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction, the operand that compares greater is written first. Example:
                ' chiffre2d = 4 and chiffre1g = 6 makes 4 > 6 false, so the row reads 6 - 4.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2, each about half
                ' the time. Randomize reseeds from the system timer before the draw. The result
                ' only swaps the order of the two factors.
                mul = Int((2) * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same greater-first rule as subtraction, so 4 and 6 are shown
                ' as 6 : 4.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' The second row is filled only when a side neighbour was found. It pairs the
            ' neighbour's chiffre3g with this tile's chiffre1d, using the same ordering rules as
            ' the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d

                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d

                    Else

                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' This is a fresh coin flip, so the factor order of each row is chosen
                    ' independently of the others.
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d

                    Else

                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the bottom neighbour's chiffre4h with chiffre1b, and it is
            ' filled only when trh1 is 1.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b

                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b

                    Else

                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If

                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If

                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h

                    End If
                    calcul.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour shows "/" in both operands and its result box, and that
            ' result box is disabled.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are empty, which leaves the
            ' first row alone on the form.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each row in use gets a multiplier label built from
            ' nombrechiffre, so nombrechiffre = 3 gives "3 x". m1 and m2 always get it, because
            ' the first row exists whenever the form is shown.
            If chiffremultiple = 1 Then

                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Phase 2 runs only when phase 1 found no anchor. It looks for an anchor lying to the
        ' tile's right and snaps the tile to the anchor's Left - 30.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' This uses the same anchor filter as phase 1: the tile must be
                            ' disabled and sit above socle1 by more than one tile height.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's g entry is used here because its left edge faces
                                ' this tile's right edge.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()

                                ' This is the phase 1 window, mirrored. With an anchor at Left
                                ' 200, the tile snaps to Left 170 when dropped anywhere from Left
                                ' 160 to 180 and within 10 pixels of the anchor's Top.
                                If triangle14_5.Top - ctrl.Top <= 10 And triangle14_5.Top - ctrl.Top >= -10 And triangle14_5.Left - (ctrl.Left - 30) <= 10 And triangle14_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg

                                        triangle14_5.Top = ctrl.Top
                                        triangle14_5.Left = ctrl.Left - 30
                                        triangle14_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this phase and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle14_5.Top = triangle14_2.Top
                                        triangle14_5.Left = triangle14_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next
            ' The second neighbour in phase 2 sits on the tile's left, exactly at Left - 30 and
            ' the same Top. Its d entry must be colour 3 or 4, and its number becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If triangle14_5.Left - 30 = ctrl2.Left And triangle14_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle14_5.Top = triangle14_2.Top
                                            triangle14_5.Left = triangle14_2.Left
                                            triangle14_5.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' This bottom-neighbour check matches the one in phase 1 except that it sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()

                                    If triangle14_5.Top + 53 = ctrl3.Top And triangle14_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle14_5.Top = triangle14_2.Top
                                            triangle14_5.Left = triangle14_2.Left
                                            triangle14_5.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The occupancy check is repeated for the position reached by the phase-2 snap, with
            ' the same exclusion of this tile's own name.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle14_5.Top = ctrl4.Top And triangle14_5.Left = ctrl4.Left And ctrl4.Name <> "triangle14_5" Then
                                    triangle14_5.Enabled = True

                                    triangle14_5.Top = triangle14_2.Top
                                    triangle14_5.Left = triangle14_2.Left
                                    triangle14_5.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In the phase 2 form, the first row pairs the anchor's chiffre2g with this tile's
            ' chiffre1d. The second row pairs chiffre3d with chiffre1g. Both follow the same sign
            ' and ordering rules as phase 1.
            If trg2 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()

                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d

                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d

                    Else

                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If


                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then

                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d

                    Else

                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If


                    calcul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d

                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If


                    calcul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g

                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g

                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d

                        End If

                        calcul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g

                        Else

                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b

                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b

                        Else

                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b

                        Else

                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If


                        calcul.signe3.Text = ":"
                    End If
                End If
                ' Empty-row placeholders follow the phase 1 pattern, driven by trd2 and trh2.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False

                End If
                ' Multiplier labels are added only for rows that phase 2 actually filled.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' Phase 3 runs only when neither side snap happened. It looks for an anchor directly below
        ' the tile and reads that anchor's h entry. The h entry is the same one read for tiles
        ' found below in the other phases, so the anchor's number meets this tile's chiffre1b.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()

                                ' The vertical window is centred on Top = anchor Top - 53.
                                ' Example: an anchor at Top 300 and a tile dropped at Top 250 give
                                ' 250 - 300 + 53 = 3. That is inside the ±10 window, so the tile
                                ' snaps to Top 247 at the anchor's Left, provided its Left is also
                                ' within 10 pixels.
                                If triangle14_5.Top - ctrl.Top + 53 <= 10 And triangle14_5.Top - ctrl.Top + 53 >= -10 And triangle14_5.Left - ctrl.Left <= 10 And triangle14_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh

                                        ' Placing the tile 53 pixels above the anchor puts the
                                        ' anchor exactly at Top + 53, the same offset used by the
                                        ' bottom-neighbour checks.
                                        triangle14_5.Top = ctrl.Top - 53
                                        triangle14_5.Left = ctrl.Left
                                        triangle14_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle14_5.Top = triangle14_2.Top
                                        triangle14_5.Left = triangle14_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next
            ' After the vertical snap, side neighbours are looked for in both directions. This
            ' block checks a tile at Left - 30 through its d entry, and the next block checks a
            ' tile at Left + 30. Both blocks set trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If triangle14_5.Left - 30 = ctrl2.Left And triangle14_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle14_5.Top = triangle14_2.Top
                                            triangle14_5.Left = triangle14_2.Left
                                            triangle14_5.Enabled = True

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
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()

                                    ' This is the right-hand neighbour for phase 3. It needs an
                                    ' exact Left + 30 and the same Top, and its g entry must be
                                    ' colour 2 or 4.
                                    If triangle14_5.Left + 30 = ctrl3.Left And triangle14_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle14_5.Top = triangle14_2.Top
                                            triangle14_5.Left = triangle14_2.Left
                                            triangle14_5.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The occupancy check runs once more, this time for the position reached by the
            ' vertical snap.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle14_5.Top = ctrl4.Top And triangle14_5.Left = ctrl4.Left And ctrl4.Name <> "triangle14_5" Then
                                    triangle14_5.Enabled = True

                                    triangle14_5.Top = triangle14_2.Top
                                    triangle14_5.Left = triangle14_2.Left
                                    triangle14_5.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In the phase 3 form, the first row pairs the anchor's chiffre2h with chiffre1b. The
            ' second row uses chiffre3d with chiffre1g when trd3 is set. The third row is
            ' controlled by trh3.
            If trg3 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The greater-first ordering used in the other phases applies here between
                    ' chiffre2h and chiffre1b.
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b

                    Else

                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If


                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else

                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If


                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If


                    calcul.signe1.Text = ":"

                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g

                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g

                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d

                        End If

                        calcul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)

                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else

                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g

                        Else

                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If


                        calcul.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b

                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b

                        Else

                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If


                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If


                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b

                        Else

                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If


                        calcul.signe3.Text = ":"
                    End If

                End If
                ' Empty-row placeholders follow the same pattern, driven by trd3 and trh3.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' Multiplier labels are added for the rows that phase 3 filled.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If
        ' Any phase that locked the tile counts one placed tile, and the new compteurtriangle
        ' value is shown in the compteur label. Drops rejected through Exit Sub never reach this
        ' point, so they are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no phase found an anchor, the tile returns to the position of triangle14_2. This
        ' path does not disable it, so it stays movable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle14_5.Top = triangle14_2.Top
            triangle14_5.Left = triangle14_2.Left
        End If
    End Sub
End Class
