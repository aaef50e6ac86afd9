' Handles the release of the draggable picture triangle1_5 on Panel1. It snaps the piece next to a
' piece that is already placed and disabled, checks the colours of the sides that touch, and opens
' a calculseul window filled with the numbers those sides carry. It tries three anchor positions
' in turn: anchor to the left of the piece, anchor to the right, then anchor below. Each later
' attempt runs only when the earlier ones found nothing, so at most one window opens per release.
' Before each call to couleur_triangle or chiffrage the handler sets couleur1 or chiffre, and
' right after it reads couleur or chiffreg/chiffred/chiffreh, so those shared form fields must
' stay in step with the calls. A colour mismatch or an exact overlap sends the piece back to
' triangle1_2's position and ends the handler.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The placement stages communicate only through form-level fields (trg*, trd*, trh*,
    ''' chiffre*), not through locals or return values. Any early Exit Sub therefore leaves those
    ''' fields as the stages before it set them, and leaves no window open, because calc, calc2 and
    ''' calc3 are created only after every rejection check has passed.
    ''' </summary>
    Private Sub triangle1_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle1_5.MouseUpEvent
        ' One window variable exists per anchor stage. Because the stages exclude each other
        ' through trg1 and trg2, at most one of these is ever assigned.
        Dim calc As calculseul
        Dim calc2 As calculseul
        Dim calc3 As calculseul
        ' A right click swaps the visible control to triangle1_6, and the rest of this handler does
        ' not run.
        If e.button = 2 Then
            triangle1_5.Visible = False
            triangle1_6.Visible = True
            ' Without BringToFront, triangle1_6 could be drawn beneath overlapping sibling
            ' controls on Panel1 even though it is now visible.
            triangle1_6.BringToFront()
            Exit Sub

        End If
        If e.button = 1 Then
            ' Only a left release clears the drag flag. Other buttons other than the right one
            ' skip this step but still run the placement logic below.
            _mouseDown = False
        End If
        ' These flags are form fields, so they keep the values from the previous release. All nine
        ' are zeroed here because the later stages decide which window rows to fill, or to show as
        ' "/", purely from them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers on this piece's own left, right and bottom sides. They are
        ' reassigned on every release, and each is later paired with the number on the
        ' neighbouring side it touches.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1b = 5
        ' This scans 61 × 3 = 183 names, "triangle1_2" through "triangle61_6", using only even
        ' suffixes. Only controls with these names can serve as anchors or neighbours.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each generated name is matched by comparing control names. A name with no
                ' matching control on Panel1 is simply skipped, so gaps in the numbering are
                ' harmless.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate anchor must be disabled and must sit above socle1 by at
                        ' least triangle1_1's height. The neighbour scans further down do not
                        ' apply this height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" is eight characters long, so Mid from position 9 keeps
                            ' the numeric suffix. For example, "triangle12_4" gives couleur1 =
                            ' "coul12_4d", which names the anchor's right-hand side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The piece counts as near when it is within 10 pixels on both axes of
                            ' the spot 30 pixels right of the anchor. For example, with an anchor
                            ' at Top 100, Left 200 and the piece at Top 105, Left 236, both
                            ' differences are 5 and 6, so the piece snaps to Top 100, Left 230.
                            If triangle1_5.Top - ctrl.Top <= 10 And triangle1_5.Top - ctrl.Top >= -10 And triangle1_5.Left - (ctrl.Left + 30) <= 10 And triangle1_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' The touching side of the anchor is accepted when couleur is 2 or
                                ' 4. Any other value ends the handler below with the piece sent
                                ' back.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage is called with chiffre naming the same side that
                                    ' was colour-checked. The result is taken from chiffred, which
                                    ' pairs with this piece's left number chiffre1g.
                                    chiffre2d = chiffred
                                    ' Snapping makes the position exact. That matters because the
                                    ' neighbour checks and the overlap check below compare
                                    ' coordinates with equality, not with a tolerance.
                                    triangle1_5.Top = ctrl.Top
                                    triangle1_5.Left = ctrl.Left + 30
                                    ' Neighbours in every scan here must be disabled, so after
                                    ' this line triangle1_5 satisfies the same test. The scan does
                                    ' not stop here: later names are still tested, against the
                                    ' snapped position.
                                    triangle1_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece returns to triangle1_2's
                                    ' position and the handler ends. No window opens and the
                                    ' counter does not change.
                                    triangle1_5.Top = triangle1_2.Top
                                    triangle1_5.Left = triangle1_2.Left

                                    Exit Sub
                                End If


                            End If
                        End If

                    End If
                Next
            Next
        Next


        ' With the anchor on the left, this looks for a disabled piece exactly 30 pixels to the
        ' right. Its left side ("g") must show colour 1 or 4 to match this piece's right side.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The offset must be exact. For example, a piece snapped to Left
                                ' 230 needs a neighbour at Left 260 and the same Top; a neighbour
                                ' at 261 is ignored rather than rejected.
                                If triangle1_5.Left + 30 = ctrl2.Left And triangle1_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 marks that a right-hand pair exists, which fills
                                        ' the second row of the window instead of leaving "/".
                                        trd1 = 1


                                    Else
                                        ' A neighbour that touches exactly but has the wrong
                                        ' colour undoes the whole placement. Enabled is restored
                                        ' here because the anchor step had already disabled the
                                        ' piece.
                                        triangle1_5.Top = triangle1_2.Top
                                        triangle1_5.Left = triangle1_2.Left
                                        triangle1_5.Enabled = True

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' This looks for a piece exactly 53 pixels lower in the same column. Its top side ("h")
        ' must show colour 3 or 4, and its number is paired with chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' For example, a piece snapped to Top 100, Left 230 matches only a
                                ' neighbour at Top 153, Left 230.
                                If triangle1_5.Top + 53 = ctrl3.Top And triangle1_5.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle1_5.Top = triangle1_2.Top
                                        triangle1_5.Left = triangle1_2.Left
                                        triangle1_5.Enabled = True

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' This scans odd-suffixed names ("_1", "_3", "_5"). If a disabled one sits at exactly the
        ' same Top and Left, the drop is refused even when every colour matched.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle1_5 is itself odd-suffixed and was just disabled, so it
                            ' would always match its own position without this name exclusion.
                            If triangle1_5.Top = ctrl4.Top And triangle1_5.Left = ctrl4.Left And ctrl4.Name <> "triangle1_5" Then
                                triangle1_5.Enabled = True
                                triangle1_5.Top = triangle1_2.Top
                                triangle1_5.Left = triangle1_2.Left
                                ' Enabled is set to True both before and after the move back, so
                                ' the piece ends up draggable again.
                                triangle1_5.Enabled = True

                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next
        ' The window is shown before its labels are filled. Every label set below is taken from
        ' the snapshot of chiffre fields made during this release.
        If trg1 = 1 Then
            calc = New calculseul
            calc.Show()
            ' operation selects the sign shown: 1 for "+", 2 for "-", 3 for "x", 4 for ":". Any
            ' other value leaves the first row unset.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first. For example, with chiffre2d = 4
                ' and chiffre1g = 6 the row reads "6 - 4". When the numbers are equal, chiffre1g
                ' is placed first.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d

                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. This picks the order of the two factors at random.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, so the row never reads as a smaller
                ' number divided by a larger one.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d

                End If
                calc.signe1.Text = ":"

            End If

            ' The second row pairs the right neighbour's left-side number (chiffre3g) with this
            ' piece's right number, chiffre1d (3). The ordering rules per operation are the same
            ' as in the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g

                    End If
                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g

                    End If
                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"

                End If
            End If

            ' The third row pairs the lower neighbour's top-side number (chiffre4h) with this
            ' piece's bottom number, chiffre1b (5).
            If trh1 = 1 Then

                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4h
                    calc.chiffre6.Text = chiffre1b
                    calc.signe3.Text = "+"


                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h

                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h

                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h

                    End If
                    calc.signe3.Text = ":"

                End If

            End If
            ' Rows with no neighbour show "/" and have their answer box disabled, so only the rows
            ' that really touch can be filled in.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            ' total is disabled only when both optional rows are absent, which leaves the first
            ' row as the only sum.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each operand of every filled row gets the prefix
            ' nombrechiffre followed by " x". Rows that show "/" are left without the prefix.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ' Second attempt, run only when no anchor was found on the left. The piece is now tried 30
        ' pixels to the left of an anchor, against the anchor's left side ("g").
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This is the same ±10 window, mirrored. For example, with an
                                ' anchor at Left 200 and the piece at Left 165, Left - 170 = -5,
                                ' so the piece snaps to Left 170.
                                If triangle1_5.Top - ctrl.Top <= 10 And triangle1_5.Top - ctrl.Top >= -10 And triangle1_5.Left - (ctrl.Left - 30) <= 10 And triangle1_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle1_5.Top = ctrl.Top
                                        triangle1_5.Left = ctrl.Left - 30
                                        triangle1_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this branch. It is a form field,
                                        ' so it is not reset at the start of the next release.
                                        gauche = 1
                                    Else
                                        triangle1_5.Top = triangle1_2.Top
                                        triangle1_5.Left = triangle1_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The anchor is now on the right, so the extra neighbour is looked for exactly 30
            ' pixels further left. Its right side ("d", colour 2 or 4) pairs with this piece's
            ' left number chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle1_5.Left - 30 = ctrl2.Left And triangle1_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle1_5.Top = triangle1_2.Top
                                            triangle1_5.Left = triangle1_2.Left
                                            triangle1_5.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The lower neighbour check is identical to the first attempt, with the result
            ' recorded in trh2 instead.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle1_5.Top + 53 = ctrl3.Top And triangle1_5.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle1_5.Top = triangle1_2.Top
                                            triangle1_5.Left = triangle1_2.Left
                                            triangle1_5.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' This overlap check repeats the earlier one for the new position. It must run again
            ' because the piece moved to a different spot.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_5.Top = ctrl4.Top And triangle1_5.Left = ctrl4.Left And ctrl4.Name <> "triangle1_5" Then
                                    triangle1_5.Enabled = True
                                    triangle1_5.Top = triangle1_2.Top
                                    triangle1_5.Left = triangle1_2.Left
                                    triangle1_5.Enabled = True

                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' This fills a window like the first attempt, but the roles of the sides are swapped.
            ' The first row pairs the anchor's left number chiffre2g with this piece's right
            ' number chiffre1d.
            If trg2 = 1 Then
                calc2 = New calculseul
                calc2.Show()
                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction again puts the larger number first. For example, with chiffre2g
                    ' = 2 and chiffre1d = 3 the row reads "3 - 2".
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g

                    End If
                    calc2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g

                    End If
                    calc2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = ":"

                End If
                ' The second row here comes from the neighbour on the far left. Its right-side
                ' number chiffre3d is paired with chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d

                        End If
                        calc2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d

                        End If
                        calc2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d

                        End If
                        calc2.signe2.Text = ":"

                    End If

                End If
                ' The third row uses chiffre4h from this attempt's own lower-neighbour check,
                ' because chiffre4h is overwritten whenever trh2 is set.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4h
                        calc2.chiffre6.Text = chiffre1b
                        calc2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h

                        End If
                        calc2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h

                        End If
                        calc2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h

                        End If
                        calc2.signe3.Text = ":"

                    End If


                End If
                ' The placeholder and disabling rules match the first attempt and are driven by
                ' trd2 and trh2.
                If trd2 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False
                End If
                ' The multiplier prefixes follow the same rule as the first window and use this
                ' attempt's flags.
                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If


                End If
            End If
        End If
        ' Third attempt, used only when neither side anchor matched. The piece is tried 53 pixels
        ' above an anchor whose top side ("h") must show colour 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The window is centred 53 pixels above the anchor. For example,
                                ' with the piece at Top 50 and the anchor at Top 100, 50 - 100 +
                                ' 53 = 3, so it snaps to Top 47 at the anchor's Left.
                                If triangle1_5.Top - ctrl.Top + 53 <= 10 And triangle1_5.Top - ctrl.Top + 53 >= -10 And triangle1_5.Left - ctrl.Left <= 10 And triangle1_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The anchor's top-side number goes into chiffre2h, which
                                        ' the first row pairs with this piece's bottom number
                                        ' chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle1_5.Top = ctrl.Top - 53
                                        triangle1_5.Left = ctrl.Left
                                        triangle1_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle1_5.Top = triangle1_2.Top
                                        triangle1_5.Left = triangle1_2.Left

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After snapping above the anchor, this checks for a disabled piece exactly 30 pixels
            ' to the left. Its right side must show colour 2 or 4.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle1_5.Left - 30 = ctrl2.Left And triangle1_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle1_5.Top = triangle1_2.Top
                                            triangle1_5.Left = triangle1_2.Left
                                            triangle1_5.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' This checks for a piece exactly 30 pixels to the right, whose left side must show
            ' colour 1 or 4. A match also sets trd3, the same flag as the left-hand check.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle1_5.Left + 30 = ctrl3.Left And triangle1_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle1_5.Top = triangle1_2.Top
                                            triangle1_5.Left = triangle1_2.Left
                                            triangle1_5.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' This is the overlap check for the third position. It runs before any window is
            ' created, so a refusal leaves nothing open.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_5.Top = ctrl4.Top And triangle1_5.Left = ctrl4.Left And ctrl4.Name <> "triangle1_5" Then
                                    triangle1_5.Enabled = True
                                    triangle1_5.Top = triangle1_2.Top
                                    triangle1_5.Left = triangle1_2.Left
                                    triangle1_5.Enabled = True

                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' The first row pairs chiffre2h with chiffre1b, and the larger-first and random-order
            ' rules apply as before.
            If trg3 = 1 Then
                calc3 = New calculseul
                calc3.Show()
                If operation = 1 Then
                    calc3.chiffre1.Text = chiffre2h
                    calc3.chiffre2.Text = chiffre1b
                    calc3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h

                    End If
                    calc3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h

                    End If
                    calc3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h

                    End If
                    calc3.signe1.Text = ":"

                End If
                ' The second row reads chiffre3d, the value the left-hand neighbour check stores.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d

                        End If
                        calc3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d

                        End If
                        calc3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d

                        End If
                        calc3.signe2.Text = ":"

                    End If

                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4h
                        calc3.chiffre6.Text = chiffre1b
                        calc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h

                        End If
                        calc3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h

                        End If
                        calc3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h

                        End If
                        calc3.signe3.Text = ":"

                    End If


                End If
                ' Rows without a neighbour flag get "/" and a disabled answer box, as in the other
                ' two windows.
                If trd3 = 0 Then
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calc3.total.Text = "/"
                    calc3.total.Enabled = False
                End If
                ' The prefixes are added only to rows whose flags are set, as in the other two
                ' windows.
                If chiffremultiple = 1 Then
                    calc3.m1.Text = nombrechiffre & " x"
                    calc3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc3.m3.Text = nombrechiffre & " x"
                        calc3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"
                        calc3.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' No anchor was found in any attempt, so the piece goes back to triangle1_2's position.
        ' Its Enabled state is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle1_5.Top = triangle1_2.Top
            triangle1_5.Left = triangle1_2.Left
        End If
        ' The counter rises once per accepted drop, whichever attempt succeeded. Drops that ended
        ' in a rejection returned earlier and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If



    End Sub

End Class
