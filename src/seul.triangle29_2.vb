' Handles the release of the draggable triangle tile triangle29_2 on Panel1 and tries to attach it
' to a tile already placed there, in one of three ways in turn: just to the right of a placed
' tile, just to its left, or just below it. Each attempt scans the placed tiles by building their
' names, uses couleur_triangle and chiffrage to read the colour and value of the touching side,
' and snaps the tile into place or sends it back to triangle29_1's position. Once attached, it
' also looks for up to two more placed neighbours and rejects any drop that lands exactly on
' another placed tile. An accepted drop opens a new calculseul form filled with up to three
' operand pairs, each pairing a neighbour's value with one of this tile's own three values, and
' raises the placed-tile counter. The trg, trd and trh flags, the chiffre fields and couleur are
' shared class state that carry results between these steps within one call.
Imports AxTransPicture

Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Every Exit Sub below ends the drop without opening a calculseul form and without touching
    ''' compteurtriangle, so only a drop that reaches the end with an attachment flag set counts as
    ''' placed.
    ''' </summary>
    Private Sub triangle29_2_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle29_2.MouseUpEvent
        ' The right button hides this tile and shows triangle29_3 in its place. The rest of the
        ' handler does not run for triangle29_2.
        If e.button = 2 Then
            triangle29_2.Visible = False
            triangle29_3.Visible = True
            triangle29_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; any other button except the right one still goes
        ' through the placement logic below with _mouseDown left as it was.
        If e.button = 1 Then _mouseDown = False

        ' The nine flags are reset on every release so nothing carries over from an earlier drop:
        ' trg1, trg2 and trg3 record which of the three attachment attempts succeeded, and the trd
        ' and trh flag with the same digit record whether that attempt also found a second and
        ' third neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are this tile's own three side values, fixed for triangle29_2; each later operand
        ' pair matches one of them with the value of the neighbour side it touches, e.g. chiffre1g
        ' pairs with a left-hand neighbour's d value.
        chiffre1g = 3
        chiffre1d = 3
        chiffre1h = 7


        ' The scans only build odd suffixes (1, 3, 5), so triangle29_2, whose suffix is 2, can
        ' never match itself here; a candidate counts only when Enabled is False, which is how
        ' this handler marks a tile as placed.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Drops are only considered when the tile's top is more than one tile
                        ' height above socle1's top; a drop lower than that skips every proximity
                        ' test, and with no flag set the tile returns to triangle29_1 at the end.
                        If ctrl.Enabled = False And triangle29_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 cuts off the eight letters of "triangle" and
                            ' keeps the whole suffix, e.g. "triangle12_3" gives "12_3" and
                            ' couleur1 becomes "coul12_3d".
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle runs for every placed candidate, before the
                            ' distance test; its result is read back from couleur just below.
                            couleur_triangle()
                            ' The accepted window is ten pixels either way around the spot 30
                            ' pixels to the right of the candidate at the same height, e.g. a
                            ' candidate at Left 200, Top 100 accepts a drop with Left from 220 to
                            ' 240 and Top from 90 to 110.
                            If triangle29_2.Top - ctrl.Top <= 10 And triangle29_2.Top - ctrl.Top >= -10 And triangle29_2.Left - (ctrl.Left + 30) <= 10 And triangle29_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 1 or 4 on the candidate's d side allows the
                                ' attachment; any other value rejects the drop as soon as the tile
                                ' is in range, so attempts two and three never run.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage is given the side name through chiffre, and the
                                    ' value is then read from chiffred and kept as the first
                                    ' operand of pair one.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact grid position is needed because the
                                    ' neighbour and overlap tests below compare positions for
                                    ' exact equality.
                                    triangle29_2.Top = ctrl.Top
                                    triangle29_2.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed for any later scan; each
                                    ' rejection after this point turns Enabled back on so the tile
                                    ' can be dragged again.
                                    triangle29_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour puts the tile back on triangle29_1's position
                                    ' and stops, with no counter change and no form.
                                    triangle29_2.Top = triangle29_1.Top
                                    triangle29_2.Left = triangle29_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' The tile now sits at exact coordinates, so the second neighbour must be a placed tile
        ' exactly 30 pixels further right on the same row, and its g side is the one checked.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle29_2.Left + 30 = ctrl2.Left And triangle29_2.Top = ctrl2.Top Then
                                    ' The right neighbour's g side accepts couleur 3 or 4; any
                                    ' other value undoes the whole placement, even though the
                                    ' first attachment matched.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle29_2.Top = triangle29_1.Top
                                        triangle29_2.Left = triangle29_1.Left
                                        triangle29_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The third neighbour must sit exactly 53 pixels higher at the same Left, and its b side
        ' must have couleur 2 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle29_2.Top - 53 = ctrl3.Top And triangle29_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle29_2.Top = triangle29_1.Top
                                        triangle29_2.Left = triangle29_1.Left
                                        triangle29_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Even-suffixed placed tiles are checked for an exact overlap with the drop position; this
        ' runs whether or not trg1 was set, and a hit sends the tile back and stops.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because this scan does include suffix 2;
                            ' once snapped, triangle29_2 is disabled and sits on its own position,
                            ' so without the exclusion every placement would reject itself.
                            If triangle29_2.Top = ctrl4.Top And triangle29_2.Left = ctrl4.Left And ctrl4.Name <> "triangle29_2" Then
                                triangle29_2.Enabled = True
                                triangle29_2.Top = triangle29_1.Top
                                triangle29_2.Left = triangle29_1.Left
                                triangle29_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Each accepted drop opens a new calculseul form, enables Timer2 and sets valide to "1"
        ' before filling the operands.
        If trg1 = 1 Then
            Dim calculseul As New calculseul
            calculseul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x", 4 is ":"; any other value
            ' fills none of these operands or signs for this pair.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division the value that compares greater with > goes first,
                ' e.g. a neighbour value of 5 against this tile's 3 shows "5 - 3"; on equal values
                ' the Else branch puts this tile's value first.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2, and multiplication shows its operands in either order about half the time
                ' each.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If
            ' Pair two is filled only when the right neighbour was found, and it pairs that
            ' neighbour's g value with this tile's chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If
            ' Pair three is filled only when the upper neighbour was found, and it pairs that
            ' neighbour's b value with this tile's chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If
            ' A pair with no neighbour shows "/" in both operands and its result field, and that
            ' result is disabled so it cannot be filled in.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' With only the first pair present, the total field is shown as "/" and disabled as
            ' well.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a filled pair is prefixed with
            ' nombrechiffre followed by " x"; the labels of missing pairs are left untouched.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The second attempt runs only when the first found no attachment and did not exit, and
        ' tries to place the tile immediately left of a placed tile.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle29_2.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the candidate's g side is read, since the tile is being
                                ' placed against that side.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The window is centred 30 pixels left of the candidate, e.g. a
                                ' candidate at Left 200 accepts a drop with Left from 160 to 180
                                ' within ten pixels of its Top.
                                If triangle29_2.Top - ctrl.Top <= 10 And triangle29_2.Top - ctrl.Top >= -10 And triangle29_2.Left - (ctrl.Left - 30) <= 10 And triangle29_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle29_2.Top = ctrl.Top
                                        triangle29_2.Left = ctrl.Left - 30
                                        triangle29_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this left-hand attachment.
                                        gauche = 1
                                    Else
                                        triangle29_2.Top = triangle29_1.Top
                                        triangle29_2.Left = triangle29_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The second neighbour must sit exactly 30 pixels further left on the same row, with
            ' couleur 1 or 4 on its d side.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle29_2.Left - 30 = ctrl2.Left And triangle29_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle29_2.Top = triangle29_1.Top
                                            triangle29_2.Left = triangle29_1.Left
                                            triangle29_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' As in the first attempt, the third neighbour must be exactly 53 pixels higher at the
            ' same Left, with couleur 2 or 4 on its b side.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle29_2.Top - 53 = ctrl3.Top And triangle29_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle29_2.Top = triangle29_1.Top
                                            triangle29_2.Left = triangle29_1.Left
                                            triangle29_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' The same exact-overlap check runs again against even-suffixed placed tiles,
            ' excluding this tile by name.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle29_2.Top = ctrl4.Top And triangle29_2.Left = ctrl4.Left And ctrl4.Name <> "triangle29_2" Then
                                    triangle29_2.Enabled = True
                                    triangle29_2.Top = triangle29_1.Top
                                    triangle29_2.Left = triangle29_1.Left
                                    triangle29_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Pair one now matches the candidate's g value with this tile's chiffre1d, mirroring
            ' the first attempt's pairing of its d value with chiffre1g.
            If trg2 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If
                ' Pair two matches the further-left neighbour's d value with this tile's
                ' chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                ' Pair three again matches the upper neighbour's b value with this tile's
                ' chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' The third attempt runs only when neither side attachment was made, and tries to place
        ' the tile directly below a placed tile.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle29_2.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the candidate's b side is read, since the tile is placed
                                ' beneath it.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The window is centred 53 pixels below the candidate at the same
                                ' Left, e.g. a candidate at Top 100 and Left 200 accepts Top from
                                ' 143 to 163 and Left from 190 to 210.
                                If triangle29_2.Top - ctrl.Top - 53 <= 10 And triangle29_2.Top - ctrl.Top - 53 >= -10 And triangle29_2.Left - ctrl.Left <= 10 And triangle29_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap sets Top to exactly 53 below the candidate,
                                        ' which is the vertical step the exact neighbour tests
                                        ' expect.
                                        triangle29_2.Top = ctrl.Top + 53
                                        triangle29_2.Left = ctrl.Left
                                        triangle29_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle29_2.Top = triangle29_1.Top
                                        triangle29_2.Left = triangle29_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Once below a tile, the second neighbour must be exactly 30 pixels to the left on the
            ' same row, with couleur 1 or 4 on its d side.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle29_2.Left - 30 = ctrl2.Left And triangle29_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle29_2.Top = triangle29_1.Top
                                            triangle29_2.Left = triangle29_1.Left
                                            triangle29_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right-hand neighbour, exactly 30 pixels to the right with couleur 3 or 4 on its
            ' g side, is recorded through trh3 and fills the third pair slot.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle29_2.Left + 30 = ctrl3.Left And triangle29_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle29_2.Top = triangle29_1.Top
                                            triangle29_2.Left = triangle29_1.Left
                                            triangle29_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The exact-overlap check with even-suffixed placed tiles runs a third time for this
            ' attempt.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle29_2.Top = ctrl4.Top And triangle29_2.Left = ctrl4.Left And ctrl4.Name <> "triangle29_2" Then
                                    triangle29_2.Enabled = True
                                    triangle29_2.Top = triangle29_1.Top
                                    triangle29_2.Left = triangle29_1.Left
                                    triangle29_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Pair one matches the upper tile's b value with this tile's chiffre1h.
            If trg3 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = ":"
                End If
                ' Pair two matches the left neighbour's d value with this tile's chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                ' Pair three matches the right neighbour's g value with this tile's chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' When no attempt attached the tile, for example a drop too low or out of range of every
        ' placed tile, it is returned to triangle29_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle29_2.Top = triangle29_1.Top
            triangle29_2.Left = triangle29_1.Left
        End If
        ' The counter rises by one for each accepted drop, whichever attempt made it, and compteur
        ' shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
