' Handles the mouse release on the draggable triangle tile triangle46_6 inside Panel1. A right
' click swaps it for triangle46_1. A left release tries to snap it against a tile that has already
' been placed, which the code marks by setting Enabled to False. Three snap positions are tried in
' a fixed order: to the right of a placed odd-numbered tile, then to its left, then below it. Each
' later attempt runs only if the earlier ones found nothing. Once the tile snaps, exact-offset
' checks read the colours and numbers of further placed neighbours through the shared fields
' couleur1/couleur and chiffre/chiffred/chiffreg/chiffreb, which couleur_triangle and chiffrage
' work on. A successful snap opens a calculseul form holding one to three number pairs with the
' operator chosen by operation, and it raises the placed-tile counter; a colour mismatch or an
' overlap sends the tile back to triangle46_1's position.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The handler runs on every button release of the tile's TransPicture control; e.button is 2
    ''' for the right button and 1 for the left, as the branches below use them.
    ''' </summary>
    Private Sub triangle46_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle46_6.MouseUpEvent
        ' Right button swaps this tile for triangle46_1 and shows that one on top. The rest of the
        ' handler does not run for this release.
        If e.button = 2 Then
            triangle46_6.Visible = False
            triangle46_1.Visible = True
            triangle46_1.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; a release with any other button value still runs
        ' all the snapping logic below without touching that flag.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are not declared in this handler, so they hold values between events;
        ' they must be zeroed here, or a flag left at 1 by an earlier drop would make the later
        ' blocks fill and show forms for neighbours that were not found this time.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own numbers for its "g", "d" and "h" sides; each one is paired
        ' below with the number read from the touching side of a neighbour.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1h = 6
        ' Builds every candidate name triangle1_1 to triangle61_5 with an odd suffix, and scans
        ' all of Panel1.Controls for each name; the cost is therefore 183 full passes over the
        ' panel's controls per attempt.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The height test allows a snap only when the tile was dropped above
                        ' socle1's top by more than one tile height; a drop lower than that
                        ' matches nothing here and falls through to the reset near the end.
                        If ctrl.Enabled = False And triangle46_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the eight-letter "triangle" prefix; for
                            ' example "triangle12_3" gives "12_3", so couleur1 becomes
                            ' "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call, because the couleur value
                            ' tested below is whatever couleur_triangle leaves after working on
                            ' that name.
                            couleur_triangle()
                            ' The test allows ±10 pixels on each axis against the spot 30 pixels
                            ' to the right of the placed tile. Example: the placed tile is at Top
                            ' 100 and Left 110, so the target is Left 140; a drop at Top 105 and
                            ' Left 142 passes, since 5 and 2 are both within 10.
                            If (triangle46_6.Top - ctrl.Top <= 10 And triangle46_6.Top - ctrl.Top >= -10) And (triangle46_6.Left - (ctrl.Left + 30) <= 10 And triangle46_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' On this side any couleur from 1 to 4 is accepted; any other
                                ' value rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage leaves its result in chiffred, which later calls
                                    ' overwrite, so the value is copied into chiffre2d at once.
                                    chiffre2d = chiffred
                                    ' The tile snaps to the exact grid offset (same Top, Left plus
                                    ' 30). The neighbour tests that follow compare positions with
                                    ' strict equality, so they depend on this snap having happened
                                    ' first.
                                    triangle46_6.Top = ctrl.Top
                                    triangle46_6.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, so other tiles'
                                    ' handlers scanning for disabled controls will treat it as a
                                    ' neighbour.
                                    triangle46_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the tile returns to triangle46_1's spot
                                    ' and the handler stops. Enabled is not touched here because
                                    ' the tile has not been disabled on this path.
                                    triangle46_6.Top = triangle46_1.Top
                                    triangle46_6.Left = triangle46_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' After a right-side snap, this looks for a placed odd tile exactly 30 pixels further
        ' right; if none is there, trd1 stays 0 and the second pair is left blank.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour on the right touches this tile with its "g" side,
                                ' so that colour is looked up.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: after a snap to Left 140 and Top 100, only a placed
                                ' tile at exactly Left 170 and Top 100 counts.
                                If triangle46_6.Left + 30 = ctrl2.Left And triangle46_6.Top = ctrl2.Top Then
                                    ' The "g" side accepts only couleur 1 or 4, a narrower set
                                    ' than the "d" side accepts.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here must re-enable the tile as well as move
                                        ' it back, because the snap above had already disabled it.
                                        triangle46_6.Top = triangle46_1.Top
                                        triangle46_6.Left = triangle46_1.Left
                                        triangle46_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Looks for a placed odd tile exactly 53 pixels higher at the same Left; its "b" side
        ' meets this tile's "h" number.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle46_6.Top - 53 = ctrl3.Top And triangle46_6.Left = ctrl3.Left Then
                                    ' The "b" side accepts only couleur 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle46_6.Top = triangle46_1.Top
                                        triangle46_6.Left = triangle46_1.Left
                                        triangle46_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check against every placed even-numbered tile at exactly the same position. It
        ' runs even when trg1 is 0, and an overlap exits before the form is shown and before the
        ' other two snap attempts are tried.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test leaves the tile out of its own match, because
                            ' triangle46_6 is itself one of the even names being scanned.
                            If triangle46_6.Top = ctrl4.Top And triangle46_6.Left = ctrl4.Left And ctrl4.Name <> "triangle46_6" Then
                                triangle46_6.Enabled = True
                                triangle46_6.Top = triangle46_1.Top
                                triangle46_6.Left = triangle46_1.Left
                                triangle46_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' Each successful drop creates a new calculseul form. Show does not block, so the
            ' fields below are filled after the form is already visible.
            Dim a1 As New calculseul
            a1.Show()
            ' operation selects the exercise: 1 gives "+" with values in fixed order, 2 gives "-",
            ' 3 gives "x" and 4 gives ":"; any other value leaves signe1 and the first pair unset.
            If operation = 1 Then
                a1.chiffre1.Text = chiffre2d
                a1.chiffre2.Text = chiffre1g
                a1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, whichever value compares greater is written first.
                If chiffre2d > chiffre1g Then
                    a1.chiffre1.Text = chiffre2d
                    a1.chiffre2.Text = chiffre1g
                Else
                    a1.chiffre1.Text = chiffre1g
                    a1.chiffre2.Text = chiffre2d
                End If
                a1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 falls in
                ' [1, 3) and Int gives 1 or 2. For example, Rnd 0.7 gives Int(2.4) = 2, which
                ' swaps the order of the pair.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    a1.chiffre1.Text = chiffre2d
                    a1.chiffre2.Text = chiffre1g
                Else
                    a1.chiffre1.Text = chiffre1g
                    a1.chiffre2.Text = chiffre2d
                End If
                a1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    a1.chiffre1.Text = chiffre2d
                    a1.chiffre2.Text = chiffre1g
                Else
                    a1.chiffre1.Text = chiffre1g
                    a1.chiffre2.Text = chiffre2d
                End If
                a1.signe1.Text = ":"
            End If
            ' The second row holds the right neighbour's "g" number paired with this tile's "d"
            ' number, using the same operator rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    a1.chiffre3.Text = chiffre3g
                    a1.chiffre4.Text = chiffre1d
                    a1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        a1.chiffre3.Text = chiffre3g
                        a1.chiffre4.Text = chiffre1d
                    Else
                        a1.chiffre3.Text = chiffre1d
                        a1.chiffre4.Text = chiffre3g
                    End If
                    a1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        a1.chiffre3.Text = chiffre3g
                        a1.chiffre4.Text = chiffre1d
                    Else
                        a1.chiffre3.Text = chiffre1d
                        a1.chiffre4.Text = chiffre3g
                    End If
                    a1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        a1.chiffre3.Text = chiffre3g
                        a1.chiffre4.Text = chiffre1d
                    Else
                        a1.chiffre3.Text = chiffre1d
                        a1.chiffre4.Text = chiffre3g
                    End If
                    a1.signe2.Text = ":"
                End If
            End If
            ' The third row holds the upper neighbour's "b" number paired with this tile's "h"
            ' number.
            If trh1 = 1 Then
                If operation = 1 Then
                    a1.chiffre5.Text = chiffre4b
                    a1.chiffre6.Text = chiffre1h
                    a1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        a1.chiffre5.Text = chiffre4b
                        a1.chiffre6.Text = chiffre1h
                    Else
                        a1.chiffre5.Text = chiffre1h
                        a1.chiffre6.Text = chiffre4b
                    End If
                    a1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        a1.chiffre5.Text = chiffre4b
                        a1.chiffre6.Text = chiffre1h
                    Else
                        a1.chiffre5.Text = chiffre1h
                        a1.chiffre6.Text = chiffre4b
                    End If
                    a1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        a1.chiffre5.Text = chiffre4b
                        a1.chiffre6.Text = chiffre1h
                    Else
                        a1.chiffre5.Text = chiffre1h
                        a1.chiffre6.Text = chiffre4b
                    End If
                    a1.signe3.Text = ":"
                End If
            End If
            ' A missing neighbour gets "/" in its row, and its result box is disabled so it cannot
            ' be filled in.
            If trd1 = 0 Then
                a1.chiffre3.Text = "/"
                a1.chiffre4.Text = "/"
                a1.resultat2.Text = "/"
                a1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                a1.chiffre5.Text = "/"
                a1.chiffre6.Text = "/"
                a1.resultat3.Text = "/"
                a1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, that is, when the
            ' exercise has a single pair.
            If trd1 = 0 And trh1 = 0 Then
                a1.total.Text = "/"
                a1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row also shows the multiplier label taken
            ' from nombrechiffre; the rows for missing neighbours get no label.
            If chiffremultiple = 1 Then
                a1.m1.Text = nombrechiffre & " x"
                a1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    a1.m3.Text = nombrechiffre & " x"
                    a1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    a1.m5.Text = nombrechiffre & " x"
                    a1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt: the tile sits 30 pixels to the left of a placed odd tile and touches
        ' that tile's "g" side. This runs only when the right-side attempt found nothing.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle46_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 pixel tolerance, now measured against ctrl.Left minus
                                ' 30. Example: a placed tile at Left 110 targets Left 80, so a
                                ' drop at Left 75 passes.
                                If triangle46_6.Top - ctrl.Top <= 10 And triangle46_6.Top - ctrl.Top >= -10 And (triangle46_6.Left - (ctrl.Left - 30) <= 10 And triangle46_6.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle46_6.Top = ctrl.Top
                                        triangle46_6.Left = ctrl.Left - 30
                                        triangle46_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only here, and this handler never
                                        ' resets it.
                                        gauche = 1
                                    Else
                                        triangle46_6.Top = triangle46_1.Top
                                        triangle46_6.Left = triangle46_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a placed odd tile exactly 30 pixels further left; its "d" side, which
            ' accepts couleur 1 to 4, meets this tile's "g" number.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle46_6.Left - 30 = ctrl2.Left And triangle46_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle46_6.Top = triangle46_1.Top
                                            triangle46_6.Left = triangle46_1.Left
                                            triangle46_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' As in the first attempt, the tile 53 pixels above supplies its "b" number for the
            ' third row.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle46_6.Top - 53 = ctrl3.Top And triangle46_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle46_6.Top = triangle46_1.Top
                                            triangle46_6.Left = triangle46_1.Left
                                            triangle46_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap rule as before; it exits and resets the tile before any form opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_6.Top = ctrl4.Top And triangle46_6.Left = ctrl4.Left And ctrl4.Name <> "triangle46_6" Then
                                    triangle46_6.Enabled = True
                                    triangle46_6.Top = triangle46_1.Top
                                    triangle46_6.Left = triangle46_1.Left
                                    triangle46_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Pairs for this orientation: the snapped tile's "g" number with this tile's "d"
            ' number, the left neighbour's "d" number with this tile's "g" number, and the upper
            ' neighbour's "b" number with this tile's "h" number.
            If trg2 = 1 Then
                Dim a2 As New calculseul
                a2.Show()
                If operation = 1 Then
                    a2.chiffre1.Text = chiffre2g
                    a2.chiffre2.Text = chiffre1d
                    a2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        a2.chiffre1.Text = chiffre2g
                        a2.chiffre2.Text = chiffre1d
                    Else
                        a2.chiffre1.Text = chiffre1d
                        a2.chiffre2.Text = chiffre2g
                    End If
                    a2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        a2.chiffre1.Text = chiffre2g
                        a2.chiffre2.Text = chiffre1d
                    Else
                        a2.chiffre1.Text = chiffre1d
                        a2.chiffre2.Text = chiffre2g
                    End If
                    a2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        a2.chiffre1.Text = chiffre2g
                        a2.chiffre2.Text = chiffre1d
                    Else
                        a2.chiffre1.Text = chiffre1d
                        a2.chiffre2.Text = chiffre2g
                    End If
                    a2.signe1.Text = ":"
                End If
                ' The second row uses chiffre3d from the left neighbour, filled only when trd2 was
                ' set above.
                If trd2 = 1 Then
                    If operation = 1 Then
                        a2.chiffre3.Text = chiffre3d
                        a2.chiffre4.Text = chiffre1g
                        a2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            a2.chiffre3.Text = chiffre3d
                            a2.chiffre4.Text = chiffre1g
                        Else
                            a2.chiffre3.Text = chiffre1g
                            a2.chiffre4.Text = chiffre3d
                        End If
                        a2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            a2.chiffre3.Text = chiffre3d
                            a2.chiffre4.Text = chiffre1g
                        Else
                            a2.chiffre3.Text = chiffre1g
                            a2.chiffre4.Text = chiffre3d
                        End If
                        a2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            a2.chiffre3.Text = chiffre3d
                            a2.chiffre4.Text = chiffre1g
                        Else
                            a2.chiffre3.Text = chiffre1g
                            a2.chiffre4.Text = chiffre3d
                        End If
                        a2.signe2.Text = ":"
                    End If
                End If
                ' The third row has the same shape as in the first attempt and reuses chiffre4b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        a2.chiffre5.Text = chiffre4b
                        a2.chiffre6.Text = chiffre1h
                        a2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            a2.chiffre5.Text = chiffre4b
                            a2.chiffre6.Text = chiffre1h
                        Else
                            a2.chiffre5.Text = chiffre1h
                            a2.chiffre6.Text = chiffre4b
                        End If
                        a2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            a2.chiffre5.Text = chiffre4b
                            a2.chiffre6.Text = chiffre1h
                        Else
                            a2.chiffre5.Text = chiffre1h
                            a2.chiffre6.Text = chiffre4b
                        End If
                        a2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            a2.chiffre5.Text = chiffre4b
                            a2.chiffre6.Text = chiffre1h
                        Else
                            a2.chiffre5.Text = chiffre1h
                            a2.chiffre6.Text = chiffre4b
                        End If
                        a2.signe3.Text = ":"
                    End If
                End If
                ' Rows for missing neighbours are blanked and locked the same way as in the first
                ' form.
                If trd2 = 0 Then
                    a2.chiffre3.Text = "/"
                    a2.chiffre4.Text = "/"
                    a2.resultat2.Text = "/"
                    a2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    a2.chiffre5.Text = "/"
                    a2.chiffre6.Text = "/"
                    a2.resultat3.Text = "/"
                    a2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    a2.total.Text = "/"
                    a2.total.Enabled = False
                End If
                ' Multiplier labels again go only on rows that hold values.
                If chiffremultiple = 1 Then
                    a2.m1.Text = nombrechiffre & " x"
                    a2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        a2.m3.Text = nombrechiffre & " x"
                        a2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        a2.m5.Text = nombrechiffre & " x"
                        a2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt: the tile sits directly below a placed odd tile, 53 pixels lower at the
        ' same Left. This runs only when neither side attempt matched.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle46_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: a placed tile at Top 100 and Left 110 gives a target of
                                ' Top 153; a drop at Top 160 and Left 105 passes, because 160 -
                                ' 100 - 53 = 7 and 105 - 110 = -5.
                                If triangle46_6.Top - ctrl.Top - 53 <= 10 And triangle46_6.Top - ctrl.Top - 53 >= -10 And (triangle46_6.Left - ctrl.Left <= 10 And triangle46_6.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle46_6.Top = ctrl.Top + 53
                                        triangle46_6.Left = ctrl.Left
                                        triangle46_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle46_6.Top = triangle46_1.Top
                                        triangle46_6.Left = triangle46_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Below the snapped tile, the neighbour 30 pixels to the left supplies its "d" number
            ' for the second row.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' This exact match again depends on the snap having set Top
                                    ' and Left to the grid values.
                                    If triangle46_6.Left - 30 = ctrl2.Left And triangle46_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle46_6.Top = triangle46_1.Top
                                            triangle46_6.Left = triangle46_1.Left
                                            triangle46_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The neighbour 30 pixels to the right supplies its "g" number, which accepts only
            ' couleur 1 or 4, for the third row.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle46_6.Left + 30 = ctrl3.Left And triangle46_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle46_6.Top = triangle46_1.Top
                                            triangle46_6.Left = triangle46_1.Left
                                            triangle46_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The last overlap check before this orientation's form.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_6.Top = ctrl4.Top And triangle46_6.Left = ctrl4.Left And ctrl4.Name <> "triangle46_6" Then
                                    triangle46_6.Enabled = True
                                    triangle46_6.Top = triangle46_1.Top
                                    triangle46_6.Left = triangle46_1.Left
                                    triangle46_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Pairs here: the upper tile's "b" number with this tile's "h" number, the left
            ' neighbour's "d" number with this tile's "g" number, and the right neighbour's "g"
            ' number with this tile's "d" number.
            If trg3 = 1 Then
                Dim a3 As New calculseul
                a3.Show()
                If operation = 1 Then
                    a3.chiffre1.Text = chiffre2b
                    a3.chiffre2.Text = chiffre1h
                    a3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        a3.chiffre1.Text = chiffre2b
                        a3.chiffre2.Text = chiffre1h
                    Else
                        a3.chiffre1.Text = chiffre1h
                        a3.chiffre2.Text = chiffre2b
                    End If
                    a3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        a3.chiffre1.Text = chiffre2b
                        a3.chiffre2.Text = chiffre1h
                    Else
                        a3.chiffre1.Text = chiffre1h
                        a3.chiffre2.Text = chiffre2b
                    End If
                    a3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        a3.chiffre1.Text = chiffre2b
                        a3.chiffre2.Text = chiffre1h
                    Else
                        a3.chiffre1.Text = chiffre1h
                        a3.chiffre2.Text = chiffre2b
                    End If
                    a3.signe1.Text = ":"
                End If
                ' The second row is filled only when trd3 was set by the left-neighbour scan.
                If trd3 = 1 Then
                    If operation = 1 Then
                        a3.chiffre3.Text = chiffre3d
                        a3.chiffre4.Text = chiffre1g
                        a3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            a3.chiffre3.Text = chiffre3d
                            a3.chiffre4.Text = chiffre1g
                        Else
                            a3.chiffre3.Text = chiffre1g
                            a3.chiffre4.Text = chiffre3d
                        End If
                        a3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            a3.chiffre3.Text = chiffre3d
                            a3.chiffre4.Text = chiffre1g
                        Else
                            a3.chiffre3.Text = chiffre1g
                            a3.chiffre4.Text = chiffre3d
                        End If
                        a3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            a3.chiffre3.Text = chiffre3d
                            a3.chiffre4.Text = chiffre1g
                        Else
                            a3.chiffre3.Text = chiffre1g
                            a3.chiffre4.Text = chiffre3d
                        End If
                        a3.signe2.Text = ":"
                    End If
                End If
                ' The third row uses chiffre4g from the right neighbour.
                If trh3 = 1 Then
                    If operation = 1 Then
                        a3.chiffre5.Text = chiffre4g
                        a3.chiffre6.Text = chiffre1d
                        a3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            a3.chiffre5.Text = chiffre4g
                            a3.chiffre6.Text = chiffre1d
                        Else
                            a3.chiffre5.Text = chiffre1d
                            a3.chiffre6.Text = chiffre4g
                        End If
                        a3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            a3.chiffre5.Text = chiffre4g
                            a3.chiffre6.Text = chiffre1d
                        Else
                            a3.chiffre5.Text = chiffre1d
                            a3.chiffre6.Text = chiffre4g
                        End If
                        a3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            a3.chiffre5.Text = chiffre4g
                            a3.chiffre6.Text = chiffre1d
                        Else
                            a3.chiffre5.Text = chiffre1d
                            a3.chiffre6.Text = chiffre4g
                        End If
                        a3.signe3.Text = ":"
                    End If
                End If
                ' Missing neighbours produce "/" rows with their result boxes disabled, the same
                ' as in the other forms.
                If trd3 = 0 Then
                    a3.chiffre3.Text = "/"
                    a3.chiffre4.Text = "/"
                    a3.resultat2.Text = "/"
                    a3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    a3.chiffre5.Text = "/"
                    a3.chiffre6.Text = "/"
                    a3.resultat3.Text = "/"
                    a3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    a3.total.Text = "/"
                    a3.total.Enabled = False
                End If
                ' Multiplier labels follow the same rule as in the other two forms.
                If chiffremultiple = 1 Then
                    a3.m1.Text = nombrechiffre & " x"
                    a3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        a3.m3.Text = nombrechiffre & " x"
                        a3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        a3.m5.Text = nombrechiffre & " x"
                        a3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' If no attempt snapped, for example after a drop too close to socle1, the tile returns to
        ' triangle46_1's position; it was never disabled, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle46_6.Top = triangle46_1.Top
            triangle46_6.Left = triangle46_1.Left
        End If
        ' The counter goes up once per successful drop, whichever orientation matched, and
        ' compteur shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
