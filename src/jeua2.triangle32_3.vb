' Handles the mouse-up of the triangle32_3 tile on Panel1 by snapping it against an already placed
' tile, checking that the touching edges match in colour, and opening a calculseul form filled
' with the numbers read from those edges. There are three attachment modes, tried in order: tile
' to the right of an anchor (trg1), to its left (trg2) or above it (trg3). Each later mode runs
' only if the earlier ones did not attach. Once attached, the handler checks the neighbours on the
' other sides and raises the trd and trh flags, then rejects any drop that lands exactly on an
' odd-numbered placed tile. All of this depends on shared class fields: couleur1 and chiffre name
' the edge to look up, and couleur_triangle and chiffrage are called right after they are set,
' before couleur, chiffred, chiffreg or chiffreh are read.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs once per button release on triangle32_3; every early Exit Sub below leaves the tile at
    ''' triangle32_2's position and skips both the calculation form and the placement counter.
    ''' </summary>
    Private Sub triangle32_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle32_3.MouseUpEvent
        ' The right button hides this tile and brings triangle32_4 to the front. The snap checks
        ' below do not run for triangle32_3.
        If e.button = 2 Then
            triangle32_3.Visible = False
            triangle32_4.Visible = True
            triangle32_4.BringToFront()
            Exit Sub
        End If
        ' Button 1 is the left button in this control's event arguments; only that release clears
        ' _mouseDown, while other buttons fall through to the snap checks with the flag untouched.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags record which attachment mode matched (trg1, trg2, trg3) and whether a
        ' side neighbour (trd) or a lower neighbour (trh) was found for that mode; they must start
        ' at 0 because the later mode checks and form rows are chosen purely from them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These three values are paired with each neighbour's edge number on the calculation form:
        ' chiffre1g with a right or left anchor, chiffre1d with the second-row neighbour, and
        ' chiffre1b with the tile below.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1b = 1

        ' Mode 1 scans every control named triangle1_2 through triangle61_6 (even suffixes only)
        ' and takes as anchor a placed, disabled one; the inner For Each matches by name, so a
        ' name with no control is simply skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed tiles whose Top lies above the base by more than one tile
                        ' height can serve as anchors; for example, with socle1.Top 600 and
                        ' triangle1_1.Height 53, an anchor needs Top below 547.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "12_4" and couleur1 becomes "coul12_4d", the
                            ' right edge key of that anchor.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels either way of the slot 30 pixels
                            ' right of the anchor: anchor at Left 200, Top 100 and tile dropped at
                            ' Left 236, Top 95 gives 236 - 230 = 6 and 95 - 100 = -5, so it
                            ' matches and snaps to 230, 100.
                            If triangle32_3.Top - ctrl.Top <= 10 And triangle32_3.Top - ctrl.Top >= -10 And triangle32_3.Left - (ctrl.Left + 30) <= 10 And triangle32_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's right edge must have colour 1 or 4; any other
                                ' colour sends the tile back at once. The scan does not stop after
                                ' a match, so a later anchor also within range moves the tile
                                ' again and overwrites chiffre2d.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage is run on the same edge key and its chiffred
                                    ' result is kept as the number for the first row of the form.
                                    chiffre2d = chiffred
                                    triangle32_3.Top = ctrl.Top
                                    triangle32_3.Left = ctrl.Left + 30
                                    ' Disabling marks triangle32_3 as placed, which is the same
                                    ' test every scan here uses to recognise placed tiles on
                                    ' Panel1.
                                    triangle32_3.Enabled = False

                                    trg1 = 1
                                Else
                                    ' At this point the tile has not been disabled yet, so
                                    ' restoring triangle32_2's position is enough to put it back.
                                    triangle32_3.Top = triangle32_2.Top
                                    triangle32_3.Left = triangle32_2.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the tile snapped, look for a placed even tile exactly 30 pixels to its right at the
        ' same Top; exact equality works because placed tiles sit on snapped coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right-hand neighbour touches triangle32_3 with its left
                                ' edge, so its "g" key is read, and only colours 2 or 4 are
                                ' accepted there.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle32_3.Left + 30 = ctrl2.Left And triangle32_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 enables the second row of the form, pairing
                                        ' chiffre3g with chiffre1d.
                                        trd1 = 1
                                    Else
                                        ' A colour mismatch undoes the snap made above: the tile
                                        ' returns to triangle32_2's spot and is re-enabled so it
                                        ' counts as unplaced again.
                                        triangle32_3.Top = triangle32_2.Top
                                        triangle32_3.Left = triangle32_2.Left
                                        triangle32_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The lower neighbour must sit exactly 53 pixels below at the same Left, and its "h" edge
        ' must have colour 3 or 4; a match stores chiffre4h and raises trh1 for the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle32_3.Top + 53 = ctrl3.Top And triangle32_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle32_3.Top = triangle32_2.Top
                                        triangle32_3.Left = triangle32_2.Left
                                        triangle32_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Rejects a drop landing exactly on a placed odd-suffix tile (triangle1_1 through
        ' triangle61_5). The name test excludes triangle32_3 itself, which is odd-suffixed and now
        ' disabled. The check runs after the neighbour checks, so an overlap discards any match
        ' already found.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle32_3.Top = ctrl4.Top And triangle32_3.Left = ctrl4.Left And ctrl4.Name <> "triangle32_3" Then

                                ' Enabled is set both before and after the move, so the tile ends
                                ' up unplaced whatever state the snap left it in.
                                triangle32_3.Enabled = True
                                triangle32_3.Top = triangle32_2.Top
                                triangle32_3.Left = triangle32_2.Left
                                triangle32_3.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Opens a modeless calculseul form; Show returns at once, so the labels are filled while
        ' the form is already visible.
        If trg1 = 1 Then
            Dim f5 As New calculseul()
            f5.Show()
            ' operation picks the sign: 1 gives "+", 2 "-", 3 "x" and 4 ":"; any other value
            ' leaves the first row's labels as calculseul sets them.
            If operation = 1 Then
                f5.chiffre1.Text = chiffre2d
                f5.chiffre2.Text = chiffre1g
                f5.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division the operand that compares greater goes first; with
                ' chiffre2d 7 and chiffre1g 3 the row reads 7 - 3 rather than 3 - 7.
                If chiffre2d > chiffre1g Then
                    f5.chiffre1.Text = chiffre2d
                    f5.chiffre2.Text = chiffre1g
                Else
                    f5.chiffre1.Text = chiffre1g
                    f5.chiffre2.Text = chiffre2d
                End If
                f5.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer, and since Rnd is below 1, Int(2 * Rnd() + 1)
                ' is always 1 or 2; for example, Rnd 0.7 gives Int(2.4) = 2, which puts chiffre1g
                ' first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    f5.chiffre1.Text = chiffre2d
                    f5.chiffre2.Text = chiffre1g
                Else
                    f5.chiffre1.Text = chiffre1g
                    f5.chiffre2.Text = chiffre2d
                End If
                f5.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    f5.chiffre1.Text = chiffre2d
                    f5.chiffre2.Text = chiffre1g
                Else
                    f5.chiffre1.Text = chiffre1g
                    f5.chiffre2.Text = chiffre2d
                End If
                f5.signe1.Text = ":"
            End If

            ' The second row uses the same operator rules, this time pairing the right neighbour's
            ' left-edge number with chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    f5.chiffre3.Text = chiffre3g
                    f5.chiffre4.Text = chiffre1d
                    f5.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        f5.chiffre3.Text = chiffre3g
                        f5.chiffre4.Text = chiffre1d
                    Else
                        f5.chiffre3.Text = chiffre1d
                        f5.chiffre4.Text = chiffre3g
                    End If
                    f5.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        f5.chiffre3.Text = chiffre3g
                        f5.chiffre4.Text = chiffre1d
                    Else
                        f5.chiffre3.Text = chiffre1d
                        f5.chiffre4.Text = chiffre3g
                    End If
                    f5.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        f5.chiffre3.Text = chiffre3g
                        f5.chiffre4.Text = chiffre1d
                    Else
                        f5.chiffre3.Text = chiffre1d
                        f5.chiffre4.Text = chiffre3g
                    End If
                    f5.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the lower neighbour's number chiffre4h with chiffre1b, ordered
            ' the same way as the rows above.
            If trh1 = 1 Then
                If operation = 1 Then
                    f5.chiffre5.Text = chiffre4h
                    f5.chiffre6.Text = chiffre1b
                    f5.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        f5.chiffre5.Text = chiffre4h
                        f5.chiffre6.Text = chiffre1b
                    Else
                        f5.chiffre5.Text = chiffre1b
                        f5.chiffre6.Text = chiffre4h
                    End If
                    f5.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        f5.chiffre5.Text = chiffre4h
                        f5.chiffre6.Text = chiffre1b
                    Else
                        f5.chiffre5.Text = chiffre1b
                        f5.chiffre6.Text = chiffre4h
                    End If
                    f5.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        f5.chiffre5.Text = chiffre4h
                        f5.chiffre6.Text = chiffre1b
                    Else
                        f5.chiffre5.Text = chiffre1b
                        f5.chiffre6.Text = chiffre4h
                    End If
                    f5.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour shows slashes and its result box is disabled, so the user
            ' only answers rows that exist.
            If trd1 = 0 Then
                f5.chiffre3.Text = "/"
                f5.chiffre4.Text = "/"
                f5.resultat2.Text = "/"
                f5.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                f5.chiffre5.Text = "/"
                f5.chiffre6.Text = "/"
                f5.resultat3.Text = "/"
                f5.resultat3.Enabled = False
            End If

            ' total is disabled only when both the second and third rows are missing, so a single
            ' extra row is enough to keep it active.
            If trd1 = 0 And trh1 = 0 Then
                f5.total.Text = "/"
                f5.total.Enabled = False
            End If

            ' When chiffremultiple is 1, every row in use gets a multiplier label made from
            ' nombrechiffre followed by " x"; missing rows keep their slashes and no label.
            If chiffremultiple = 1 Then
                f5.m1.Text = nombrechiffre & " x"
                f5.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    f5.m3.Text = nombrechiffre & " x"
                    f5.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    f5.m5.Text = nombrechiffre & " x"
                    f5.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If

        ' Mode 2 runs only when mode 1 found no anchor and mirrors it: the tile attaches 30 pixels
        ' to the left of a placed tile, whose left edge "g" must have colour 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10-pixel tolerance as mode 1, measured against ctrl.Left -
                                ' 30; anchor at Left 200 and tile dropped at Left 165 gives 165 -
                                ' 170 = -5, which matches.
                                If triangle32_3.Top - ctrl.Top <= 10 And triangle32_3.Top - ctrl.Top >= -10 And triangle32_3.Left - (ctrl.Left - 30) <= 10 And triangle32_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle32_3.Top = ctrl.Top
                                        triangle32_3.Left = ctrl.Left - 30
                                        triangle32_3.Enabled = False

                                        trg2 = 1
                                        ' gauche is set to 1 only in this mode; this handler does
                                        ' not read it again.
                                        gauche = 1
                                    Else
                                        triangle32_3.Top = triangle32_2.Top
                                        triangle32_3.Left = triangle32_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After a left attachment, the second-row neighbour is a placed tile exactly 30 pixels
            ' further left, touching with its right edge "d", which needs colour 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle32_3.Left - 30 = ctrl2.Left And triangle32_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle32_3.Top = triangle32_2.Top
                                            triangle32_3.Left = triangle32_2.Left
                                            triangle32_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' The tile exactly 53 pixels below is checked on its "h" edge as in mode 1, and fills
            ' chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle32_3.Top + 53 = ctrl3.Top And triangle32_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle32_3.Top = triangle32_2.Top
                                            triangle32_3.Left = triangle32_2.Left
                                            triangle32_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap rejection as mode 1, applied after the left attachment and its
            ' neighbour checks.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle32_3.Top = ctrl4.Top And triangle32_3.Left = ctrl4.Left And ctrl4.Name <> "triangle32_3" Then
                                    triangle32_3.Enabled = True
                                    triangle32_3.Top = triangle32_2.Top
                                    triangle32_3.Left = triangle32_2.Left
                                    triangle32_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form for mode 2 pairs chiffre2g with chiffre1d in the first row, chiffre3d with
            ' chiffre1g in the second, and chiffre4h with chiffre1b in the third, following the
            ' operator rules used in mode 1.
            If trg2 = 1 Then
                Dim f4 As New calculseul()
                f4.Show()
                If operation = 1 Then
                    f4.chiffre1.Text = chiffre2g
                    f4.chiffre2.Text = chiffre1d
                    f4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        f4.chiffre1.Text = chiffre2g
                        f4.chiffre2.Text = chiffre1d
                    Else
                        f4.chiffre1.Text = chiffre1d
                        f4.chiffre2.Text = chiffre2g
                    End If
                    f4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        f4.chiffre1.Text = chiffre2g
                        f4.chiffre2.Text = chiffre1d
                    Else
                        f4.chiffre1.Text = chiffre1d
                        f4.chiffre2.Text = chiffre2g
                    End If
                    f4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        f4.chiffre1.Text = chiffre2g
                        f4.chiffre2.Text = chiffre1d
                    Else
                        f4.chiffre1.Text = chiffre1d
                        f4.chiffre2.Text = chiffre2g
                    End If
                    f4.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        f4.chiffre3.Text = chiffre3d
                        f4.chiffre4.Text = chiffre1g
                        f4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            f4.chiffre3.Text = chiffre3d
                            f4.chiffre4.Text = chiffre1g
                        Else
                            f4.chiffre3.Text = chiffre1g
                            f4.chiffre4.Text = chiffre3d
                        End If
                        f4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            f4.chiffre3.Text = chiffre3d
                            f4.chiffre4.Text = chiffre1g
                        Else
                            f4.chiffre3.Text = chiffre1g
                            f4.chiffre4.Text = chiffre3d
                        End If
                        f4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            f4.chiffre3.Text = chiffre3d
                            f4.chiffre4.Text = chiffre1g
                        Else
                            f4.chiffre3.Text = chiffre1g
                            f4.chiffre4.Text = chiffre3d
                        End If
                        f4.signe2.Text = ":"
                    End If

                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        f4.chiffre5.Text = chiffre4h
                        f4.chiffre6.Text = chiffre1b
                        f4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            f4.chiffre5.Text = chiffre4h
                            f4.chiffre6.Text = chiffre1b
                        Else
                            f4.chiffre5.Text = chiffre1b
                            f4.chiffre6.Text = chiffre4h
                        End If
                        f4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            f4.chiffre5.Text = chiffre4h
                            f4.chiffre6.Text = chiffre1b
                        Else
                            f4.chiffre5.Text = chiffre1b
                            f4.chiffre6.Text = chiffre4h
                        End If
                        f4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            f4.chiffre5.Text = chiffre4h
                            f4.chiffre6.Text = chiffre1b
                        Else
                            f4.chiffre5.Text = chiffre1b
                            f4.chiffre6.Text = chiffre4h
                        End If
                        f4.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked with slashes and disabled exactly as in mode 1, using
                ' the trd2 and trh2 flags.
                If trd2 = 0 Then
                    f4.chiffre3.Text = "/"
                    f4.chiffre4.Text = "/"
                    f4.resultat2.Text = "/"
                    f4.resultat2.Enabled = False
                End If


                If trh2 = 0 Then
                    f4.chiffre5.Text = "/"
                    f4.chiffre6.Text = "/"
                    f4.resultat3.Text = "/"
                    f4.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    f4.total.Text = "/"
                    f4.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    f4.m1.Text = nombrechiffre & " x"
                    f4.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        f4.m3.Text = nombrechiffre & " x"
                        f4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        f4.m5.Text = nombrechiffre & " x"
                        f4.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Mode 3 runs only when neither side attachment matched: the tile goes directly above an
        ' anchor, whose "h" edge must have colour 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Accepts a drop within 10 pixels of the slot 53 pixels above the
                                ' anchor: anchor Top 300 and tile Top 250 gives 250 - 300 + 53 =
                                ' 3, so the tile snaps to Top 247 at the anchor's Left.
                                If triangle32_3.Top - ctrl.Top + 53 <= 10 And triangle32_3.Top - ctrl.Top + 53 >= -10 And triangle32_3.Left - ctrl.Left <= 10 And triangle32_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle32_3.Top = ctrl.Top - 53
                                        triangle32_3.Left = ctrl.Left
                                        triangle32_3.Enabled = False

                                        trg3 = 1
                                    Else
                                        triangle32_3.Top = triangle32_2.Top
                                        triangle32_3.Left = triangle32_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Above an anchor, the left neighbour sits exactly 30 pixels left and is tested on its
            ' "d" edge, accepting colour 1 or 4 and storing chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle32_3.Left - 30 = ctrl2.Left And triangle32_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle32_3.Top = triangle32_2.Top
                                            triangle32_3.Left = triangle32_2.Left
                                            triangle32_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right neighbour, exactly 30 pixels right and tested on its "g" edge for colour 2
            ' or 4, raises the same trd3 flag and stores chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle32_3.Left + 30 = ctrl3.Left And triangle32_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle32_3.Top = triangle32_2.Top
                                            triangle32_3.Left = triangle32_2.Left
                                            triangle32_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap rejection as the other modes, run after the mode 3 neighbour checks.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle32_3.Top = ctrl4.Top And triangle32_3.Left = ctrl4.Left And ctrl4.Name <> "triangle32_3" Then

                                    triangle32_3.Enabled = True
                                    triangle32_3.Top = triangle32_2.Top
                                    triangle32_3.Left = triangle32_2.Left
                                    triangle32_3.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form for mode 3 pairs chiffre2h with chiffre1b in the first row, and the second
            ' row uses chiffre3d with chiffre1g whichever side raised trd3.
            If trg3 = 1 Then
                Dim f6 As New calculseul()
                f6.Show()
                If operation = 1 Then
                    f6.chiffre1.Text = chiffre2h
                    f6.chiffre2.Text = chiffre1b
                    f6.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        f6.chiffre1.Text = chiffre2h
                        f6.chiffre2.Text = chiffre1b
                    Else
                        f6.chiffre1.Text = chiffre1b
                        f6.chiffre2.Text = chiffre2h
                    End If
                    f6.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        f6.chiffre1.Text = chiffre2h
                        f6.chiffre2.Text = chiffre1b
                    Else
                        f6.chiffre1.Text = chiffre1b
                        f6.chiffre2.Text = chiffre2h
                    End If
                    f6.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        f6.chiffre1.Text = chiffre2h
                        f6.chiffre2.Text = chiffre1b
                    Else
                        f6.chiffre1.Text = chiffre1b
                        f6.chiffre2.Text = chiffre2h
                    End If
                    f6.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        f6.chiffre3.Text = chiffre3d
                        f6.chiffre4.Text = chiffre1g
                        f6.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            f6.chiffre3.Text = chiffre3d
                            f6.chiffre4.Text = chiffre1g
                        Else
                            f6.chiffre3.Text = chiffre1g
                            f6.chiffre4.Text = chiffre3d
                        End If
                        f6.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            f6.chiffre3.Text = chiffre3d
                            f6.chiffre4.Text = chiffre1g
                        Else
                            f6.chiffre3.Text = chiffre1g
                            f6.chiffre4.Text = chiffre3d
                        End If
                        f6.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            f6.chiffre3.Text = chiffre3d
                            f6.chiffre4.Text = chiffre1g
                        Else
                            f6.chiffre3.Text = chiffre1g
                            f6.chiffre4.Text = chiffre3d
                        End If
                        f6.signe2.Text = ":"
                    End If
                End If

                ' The third row is filled only when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        f6.chiffre5.Text = chiffre4h
                        f6.chiffre6.Text = chiffre1b
                        f6.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            f6.chiffre5.Text = chiffre4h
                            f6.chiffre6.Text = chiffre1b
                        Else
                            f6.chiffre5.Text = chiffre1b
                            f6.chiffre6.Text = chiffre4h
                        End If
                        f6.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            f6.chiffre5.Text = chiffre4h
                            f6.chiffre6.Text = chiffre1b
                        Else
                            f6.chiffre5.Text = chiffre1b
                            f6.chiffre6.Text = chiffre4h
                        End If
                        f6.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            f6.chiffre5.Text = chiffre4h
                            f6.chiffre6.Text = chiffre1b
                        Else
                            f6.chiffre5.Text = chiffre1b
                            f6.chiffre6.Text = chiffre4h
                        End If
                        f6.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then
                    f6.chiffre3.Text = "/"
                    f6.chiffre4.Text = "/"
                    f6.resultat2.Text = "/"
                    f6.resultat2.Enabled = False
                End If

                ' In this branch no scan above raises trh3, so this block is what fills the third
                ' row with slashes and disables resultat3.
                If trh3 = 0 Then
                    f6.chiffre5.Text = "/"
                    f6.chiffre6.Text = "/"
                    f6.resultat3.Text = "/"
                    f6.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    f6.total.Text = "/"
                    f6.total.Enabled = False
                End If

                ' Multiplier labels follow the same rule as in the other modes, using trd3 and
                ' trh3.
                If chiffremultiple = 1 Then
                    f6.m1.Text = nombrechiffre & " x"
                    f6.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        f6.m3.Text = nombrechiffre & " x"
                        f6.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        f6.m5.Text = nombrechiffre & " x"
                        f6.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If

        ' A successful attachment in any mode adds one to compteurtriangle and shows the new count
        ' in compteur; rejected drops left earlier through Exit Sub and are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' A drop with no anchor in range in any mode returns the tile to triangle32_2's position;
        ' its Enabled state is left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle32_3.Top = triangle32_2.Top
            triangle32_3.Left = triangle32_2.Left
        End If


    End Sub
End Class
