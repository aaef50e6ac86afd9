' Handles the release of the tile triangle58_5 on the jeua3 form. A release with button value 2
' swaps it for triangle58_6; any other release tries to fit the tile against tiles already placed
' in Panel1 and, if it fits, opens a calculseul window of arithmetic rows. Placed tiles are
' recognised by Enabled = False and by names of the form "triangle<n>_<m>". Each edge's colour and
' number come from string keys put in couleur1 and chiffre before calling couleur_triangle and
' chiffrage, and the results are read back from couleur and chiffreg/chiffred/chiffreh. Three
' anchoring cases are tried in a fixed order (anchor on the left, anchor on the right, anchor
' below), and the first one that snaps the tile decides which window-filling block runs. A colour
' mismatch or an overlap sends the tile back to triangle58_2's position and ends the handler,
' while a success increments compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Order matters: the right-click test runs first, then the neighbour flags are cleared, then
    ''' the three placement cases. A case is only tried when every earlier one left its trg flag at
    ''' 0, so at most one calculseul window is opened per release.
    ''' </summary>
    Private Sub triangle58_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle58_5.MouseUpEvent

        ' Only one of these is assigned on a given release, because the three window-building
        ' blocks are guarded by the exclusive conditions trg1 = 1, trg1 = 0 with trg2 = 1, and
        ' both 0 with trg3 = 1.
        Dim calc1 As calculseul
        Dim calc2 As calculseul
        Dim calc3 As calculseul

        ' Button value 2 swaps this tile for triangle58_6, brought to the front. The rest of the
        ' handler does not run for triangle58_5.
        If e.button = 2 Then

            triangle58_5.Visible = False

            triangle58_6.Visible = True

            triangle58_6.BringToFront()
            Exit Sub


        End If

        If e.button = 1 Then

            ' On a release with button value 1, _mouseDown is cleared. The placement logic below
            ' runs for every button value other than 2.
            _mouseDown = False


        End If

        ' These flags are not declared in this handler, so values left by an earlier release are
        ' cleared first; every "If trgN = 1" test below depends on starting from 0.
        trg1 = 0

        trd1 = 0

        trh1 = 0

        trg2 = 0

        trd2 = 0

        trh2 = 0

        trg3 = 0

        trd3 = 0

        trh3 = 0

        ' These are fixed numbers for this tile's own edges. Each is paired with the number of the
        ' edge it touches when the rows are filled: chiffre1g with a tile on the left, chiffre1d
        ' with a tile on the right, chiffre1b with a tile below.
        chiffre1g = 8

        chiffre1d = 1

        chiffre1b = 1


        'triangle disposé à gauche, premier chiffrage

        For a = 1 To 61

            ' Candidate anchors are the tiles with an even suffix. a from 1 to 61 and b in 2, 4, 6
            ' give up to 183 names, and each name is compared against every control in Panel1, so
            ' the cost grows with both counts.
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b


                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control counts as a tile already on the board. The second
                        ' test only accepts anchors whose Top lies more than one tile height above
                        ' socle1; for example, with socle1.Top 600 and a height of 50, the
                        ' anchor's Top must be below 550.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 strips the 8-letter "triangle" prefix, so
                            ' "triangle12_4" gives the key "coul12_4d". The anchor's "d" key is
                            ' used because this tile is being laid 30 px to its right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur_triangle is called for every disabled anchor, including ones
                            ' out of range; only the couleur value read after the proximity test
                            ' below is used.
                            couleur_triangle()

                            ' Snap window: both offsets from the slot at (ctrl.Left + 30,
                            ' ctrl.Top) must lie within ±10 px. With an anchor at Left 200, Top
                            ' 100, a drop at Left 236, Top 95 gives 236 - 230 = 6 and 95 - 100 =
                            ' -5, so it matches.
                            If triangle58_5.Top - ctrl.Top <= 10 And triangle58_5.Top - ctrl.Top >= -10 And triangle58_5.Left - (ctrl.Left + 30) <= 10 And triangle58_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only colour 3 or 4 on the anchor's edge accepts the tile. Any
                                ' other value for an anchor inside the window rejects the whole
                                ' drop, even if another anchor would have fitted.
                                If couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()

                                    ' chiffrage works from the key in chiffre; its result is read
                                    ' from chiffred and kept as chiffre2d for row 1 of the window.
                                    chiffre2d = chiffred

                                    ' The tile is snapped exactly onto the slot, so the later
                                    ' neighbour checks can compare positions with exact equality
                                    ' instead of a window.
                                    triangle58_5.Top = ctrl.Top

                                    triangle58_5.Left = ctrl.Left + 30

                                    ' Disabling marks this tile as placed, which is the same test
                                    ' the scans use for other tiles. Later rejection branches set
                                    ' Enabled back to True.
                                    triangle58_5.Enabled = False

                                    ' The loop does not stop here. Another anchor found later in
                                    ' the scan within range of the moved tile overwrites chiffre2d
                                    ' and the position.
                                    trg1 = 1
                                Else

                                    ' On rejection the tile goes back to the position of
                                    ' triangle58_2, and neither the counter nor a window is
                                    ' updated.
                                    triangle58_5.Top = triangle58_2.Top

                                    triangle58_5.Left = triangle58_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next

        Next

        'triangle disposé à gauche, multiplicatif

        If trg1 = 1 Then

            ' Second edge: with the tile now fixed, look for a placed tile exactly 30 px to its
            ' right that shares its Top.
            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' The neighbour's "g" key is read because that neighbour sits on
                                ' this tile's right.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' Only an exact match counts: a tile at Left 230, Top 100 needs a
                                ' neighbour at Left 260, Top 100. A neighbour 1 px off is ignored
                                ' rather than rejected.
                                If triangle58_5.Left + 30 = ctrl2.Left And triangle58_5.Top = ctrl2.Top Then

                                    ' A neighbour in the slot must have colour 2 or 4. Otherwise
                                    ' the already-snapped tile is pulled back and re-enabled, and
                                    ' the anchor value found above is discarded with it.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        chiffre3g = chiffreg

                                        ' trd1 turns on row 2 of the window, which pairs chiffre3g
                                        ' with chiffre1d.
                                        trd1 = 1
                                    Else

                                        triangle58_5.Top = triangle58_2.Top

                                        triangle58_5.Left = triangle58_2.Left

                                        triangle58_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' 3e chiffre

        If trg1 = 1 Then

            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls


                        If ctrl3.Name = triangle3 Then


                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                ' Third edge: a placed tile exactly 53 px lower at the same Left.
                                ' For example, a tile at Top 100 needs the neighbour's Top at 153.
                                If triangle58_5.Top + 53 = ctrl3.Top And triangle58_5.Left = ctrl3.Left Then

                                    ' Any colour from 1 to 4 is accepted here; a value outside
                                    ' that range still rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()

                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else

                                        triangle58_5.Top = triangle58_2.Top

                                        triangle58_5.Left = triangle58_2.Left

                                        triangle58_5.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' retour situation


        For h = 1 To 61

            ' Odd suffixes 1, 3 and 5 form the other tile family, which includes this tile itself;
            ' that is why the name test below is needed.
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls


                    If ctrl4.Name = triangle4 Then


                        If ctrl4.Enabled = False Then


                            ' A different placed odd-suffix tile at the very same position means
                            ' the slot is taken. The drop is undone before any window is opened,
                            ' so the neighbour values just gathered are not used.
                            If triangle58_5.Top = ctrl4.Top And triangle58_5.Left = ctrl4.Left And ctrl4.Name <> "triangle58_5" Then


                                triangle58_5.Enabled = True

                                triangle58_5.Top = triangle58_2.Top

                                triangle58_5.Left = triangle58_2.Left


                                triangle58_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next


        Next


        ' FIN  triangle disposé à gauche, premier chiffrage


        ' calcul juste ou faux simple

        If trg1 = 1 Then



            ' A new calculseul window is created for each successful placement. Row 1 (chiffre1,
            ' signe1, chiffre2) is always filled, from the anchor edge and chiffre1g.
            calc1 = New calculseul

            calc1.Show()

            ' operation selects the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            ' With any other value this row's numbers and sign are left as the new window has
            ' them.
            If operation = 1 Then

                calc1.chiffre1.Text = chiffre2d

                calc1.chiffre2.Text = chiffre1g

                calc1.signe1.Text = "+"


            ElseIf operation = 2 Then

                ' Subtraction and division put the larger value first; on a tie, the Else branch
                ' puts chiffre1g first. For example, chiffre2d 3 and chiffre1g 8 give "8 - 3".
                If chiffre2d > chiffre1g Then

                    calc1.chiffre1.Text = chiffre2d

                    calc1.chiffre2.Text = chiffre1g

                    calc1.signe1.Text = "-"


                Else

                    calc1.chiffre1.Text = chiffre1g

                    calc1.chiffre2.Text = chiffre2d

                    calc1.signe1.Text = "-"


                End If

            ElseIf operation = 3 Then

                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()

                ' Rnd is in [0, 1), so 2 * Rnd() + 1 is in [1, 3) and Int yields 1 or 2. For
                ' example, Rnd 0.7 gives 2.4, then 2, which puts chiffre1g first; the two results
                ' only change the order in which the product is shown.
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then

                    calc1.chiffre1.Text = chiffre2d

                    calc1.chiffre2.Text = chiffre1g

                    calc1.signe1.Text = "x"


                    calc1.signe1.Text = "x"


                Else

                    calc1.chiffre1.Text = chiffre1g

                    calc1.chiffre2.Text = chiffre2d

                    calc1.signe1.Text = "x"


                End If

            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then

                    calc1.chiffre1.Text = chiffre2d

                    calc1.chiffre2.Text = chiffre1g

                    calc1.signe1.Text = ":"


                Else

                    calc1.chiffre1.Text = chiffre1g

                    calc1.chiffre2.Text = chiffre2d

                    calc1.signe1.Text = ":"


                End If

            End If

            ' Row 2 is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's chiffre3g with chiffre1d under the same sign and ordering rules as row
            ' 1.
            If trd1 = 1 Then

                If operation = 1 Then

                    calc1.chiffre3.Text = chiffre3g

                    calc1.chiffre4.Text = chiffre1d

                    calc1.signe2.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        calc1.chiffre3.Text = chiffre3g

                        calc1.chiffre4.Text = chiffre1d

                        calc1.signe2.Text = "-"


                    Else

                        calc1.chiffre3.Text = chiffre1d

                        calc1.chiffre4.Text = chiffre3g

                        calc1.signe2.Text = "-"


                    End If

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        calc1.chiffre3.Text = chiffre3g

                        calc1.chiffre4.Text = chiffre1d

                        calc1.signe2.Text = "x"


                        calc1.signe2.Text = "x"


                    Else

                        calc1.chiffre3.Text = chiffre1d

                        calc1.chiffre4.Text = chiffre3g

                        calc1.signe2.Text = "x"


                    End If

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        calc1.chiffre3.Text = chiffre3g

                        calc1.chiffre4.Text = chiffre1d

                        calc1.signe2.Text = ":"


                    Else

                        calc1.chiffre3.Text = chiffre1d

                        calc1.chiffre4.Text = chiffre3g

                        calc1.signe2.Text = ":"


                    End If

                End If
            End If

            ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b, again using the
            ' operation rules of row 1.
            If trh1 = 1 Then

                If operation = 1 Then

                    calc1.chiffre5.Text = chiffre4h

                    calc1.chiffre6.Text = chiffre1b

                    calc1.signe3.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then

                        calc1.chiffre5.Text = chiffre4h

                        calc1.chiffre6.Text = chiffre1b

                        calc1.signe3.Text = "-"


                    Else

                        calc1.chiffre5.Text = chiffre1b

                        calc1.chiffre6.Text = chiffre4h

                        calc1.signe3.Text = "-"


                    End If

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        calc1.chiffre5.Text = chiffre4h

                        calc1.chiffre6.Text = chiffre1b

                        calc1.signe3.Text = "x"


                        calc1.signe3.Text = "x"


                    Else

                        calc1.chiffre5.Text = chiffre1b

                        calc1.chiffre6.Text = chiffre4h

                        calc1.signe3.Text = "x"


                    End If

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then

                        calc1.chiffre5.Text = chiffre4h

                        calc1.chiffre6.Text = chiffre1b

                        calc1.signe3.Text = ":"


                    Else

                        calc1.chiffre5.Text = chiffre1b

                        calc1.chiffre6.Text = chiffre4h

                        calc1.signe3.Text = ":"


                    End If

                End If
            End If

            ' Rows without a matched neighbour show "/" and their result boxes are disabled, so no
            ' answer can be typed there.
            If trd1 = 0 Then

                calc1.chiffre3.Text = "/"

                calc1.chiffre4.Text = "/"

                calc1.resultat2.Text = "/"

                calc1.resultat2.Enabled = False


            End If

            If trh1 = 0 Then

                calc1.chiffre5.Text = "/"

                calc1.chiffre6.Text = "/"

                calc1.resultat3.Text = "/"

                calc1.resultat3.Enabled = False


            End If

            ' When only row 1 is present, the total box is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then

                calc1.total.Text = "/"

                calc1.total.Enabled = False


            End If


            ' When chiffremultiple is 1, each filled operand gets a prefix of nombrechiffre
            ' followed by " x". m3 to m6 are only labelled for rows that exist.
            If chiffremultiple = 1 Then

                calc1.m1.Text = nombrechiffre & " x"

                calc1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    calc1.m3.Text = nombrechiffre & " x"

                    calc1.m4.Text = nombrechiffre & " x"


                End If

                If trh1 = 1 Then

                    calc1.m5.Text = nombrechiffre & " x"

                    calc1.m6.Text = nombrechiffre & " x"


                End If
            End If

        End If


        '2e chiffre maintenant

        If trg1 = 0 Then


            ' Second case, reached only when no anchor fitted on the left: the tile is tried 30 px
            ' to the left of a placed tile.
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                ' Here the anchor meets this tile with its "g" edge, so that key
                                ' is read, and colour 2 or 4 is required.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' The same ±10 px window is centred on (ctrl.Left - 30, ctrl.Top).
                                ' An anchor at Left 200, Top 100 accepts drops whose Left is 160
                                ' to 180 and whose Top is 90 to 110.
                                If triangle58_5.Top - ctrl.Top <= 10 And triangle58_5.Top - ctrl.Top >= -10 And triangle58_5.Left - (ctrl.Left - 30) <= 10 And triangle58_5.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle58_5.Top = ctrl.Top

                                        triangle58_5.Left = ctrl.Left - 30

                                        triangle58_5.Enabled = False

                                        trg2 = 1

                                        ' gauche is set to 1 only on this placement path, and it
                                        ' is not cleared at the start of the handler.
                                        gauche = 1
                                    Else

                                        triangle58_5.Top = triangle58_2.Top

                                        triangle58_5.Left = triangle58_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next

            Next

            ' 3e chiffre

            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    ' The tile's free side is now its left, so the neighbour
                                    ' sought lies exactly 30 px to the left. It is read through
                                    ' its "d" key, needs colour 3 or 4, and its value feeds row 2
                                    ' as chiffre3d.
                                    If triangle58_5.Left - 30 = ctrl2.Left And triangle58_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else

                                            triangle58_5.Top = triangle58_2.Top

                                            triangle58_5.Left = triangle58_2.Left

                                            triangle58_5.Enabled = True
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


                ' 3e chiffre

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls


                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    ' The lower neighbour is checked as in the first case and also
                                    ' writes chiffre4h, enabling row 3 through trh2.
                                    If triangle58_5.Top + 53 = ctrl3.Top And triangle58_5.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()

                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else

                                            triangle58_5.Top = triangle58_2.Top

                                            triangle58_5.Left = triangle58_2.Left

                                            triangle58_5.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '1emier triangle disposé à gauche

            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then


                                ' This is the same overlap rejection as in the first case, applied
                                ' after all neighbour values of this case have been gathered.
                                If triangle58_5.Top = ctrl4.Top And triangle58_5.Left = ctrl4.Left And ctrl4.Name <> "triangle58_5" Then


                                    triangle58_5.Enabled = True

                                    triangle58_5.Top = triangle58_2.Top

                                    triangle58_5.Left = triangle58_2.Left


                                    triangle58_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If

                    Next
                Next


            Next

            If trg2 = 1 Then


                ' calc2 pairs chiffre2g with chiffre1d in row 1, chiffre3d with chiffre1g in row 2
                ' and chiffre4h with chiffre1b in row 3, with the same sign and ordering rules.
                calc2 = New calculseul

                calc2.Show()

                If operation = 1 Then

                    calc2.chiffre1.Text = chiffre2g

                    calc2.chiffre2.Text = chiffre1d

                    calc2.signe1.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then

                        calc2.chiffre1.Text = chiffre2g

                        calc2.chiffre2.Text = chiffre1d

                        calc2.signe1.Text = "-"


                    Else

                        calc2.chiffre1.Text = chiffre1d

                        calc2.chiffre2.Text = chiffre2g

                        calc2.signe1.Text = "-"


                    End If

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        calc2.chiffre1.Text = chiffre2g

                        calc2.chiffre2.Text = chiffre1d

                        calc2.signe1.Text = "x"


                        calc2.signe1.Text = "x"


                    Else

                        calc2.chiffre1.Text = chiffre1d

                        calc2.chiffre2.Text = chiffre2g

                        calc2.signe1.Text = "x"


                    End If

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        calc2.chiffre1.Text = chiffre2g

                        calc2.chiffre2.Text = chiffre1d

                        calc2.signe1.Text = ":"


                    Else

                        calc2.chiffre1.Text = chiffre1d

                        calc2.chiffre2.Text = chiffre2g

                        calc2.signe1.Text = ":"


                    End If

                End If

                If trd2 = 1 Then

                    If operation = 1 Then

                        calc2.chiffre3.Text = chiffre3d

                        calc2.chiffre4.Text = chiffre1g

                        calc2.signe2.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calc2.chiffre3.Text = chiffre3d

                            calc2.chiffre4.Text = chiffre1g

                            calc2.signe2.Text = "-"


                        Else

                            calc2.chiffre3.Text = chiffre1g

                            calc2.chiffre4.Text = chiffre3d

                            calc2.signe2.Text = "-"


                        End If

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            calc2.chiffre3.Text = chiffre3d

                            calc2.chiffre4.Text = chiffre1g

                            calc2.signe2.Text = "x"


                            calc2.signe2.Text = "x"


                        Else

                            calc2.chiffre3.Text = chiffre1g

                            calc2.chiffre4.Text = chiffre3d

                            calc2.signe2.Text = "x"


                        End If

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calc2.chiffre3.Text = chiffre3d

                            calc2.chiffre4.Text = chiffre1g

                            calc2.signe2.Text = ":"


                        Else

                            calc2.chiffre3.Text = chiffre1g

                            calc2.chiffre4.Text = chiffre3d

                            calc2.signe2.Text = ":"


                        End If

                    End If
                End If


                If trh2 = 1 Then

                    If operation = 1 Then

                        calc2.chiffre5.Text = chiffre4h

                        calc2.chiffre6.Text = chiffre1b

                        calc2.signe3.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calc2.chiffre5.Text = chiffre4h

                            calc2.chiffre6.Text = chiffre1b

                            calc2.signe3.Text = "-"


                        Else

                            calc2.chiffre5.Text = chiffre1b

                            calc2.chiffre6.Text = chiffre4h

                            calc2.signe3.Text = "-"


                        End If

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            calc2.chiffre5.Text = chiffre4h

                            calc2.chiffre6.Text = chiffre1b

                            calc2.signe3.Text = "x"


                            calc2.signe3.Text = "x"


                        Else

                            calc2.chiffre5.Text = chiffre1b

                            calc2.chiffre6.Text = chiffre4h

                            calc2.signe3.Text = "x"


                        End If

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calc2.chiffre5.Text = chiffre4h

                            calc2.chiffre6.Text = chiffre1b

                            calc2.signe3.Text = ":"


                        Else

                            calc2.chiffre5.Text = chiffre1b

                            calc2.chiffre6.Text = chiffre4h

                            calc2.signe3.Text = ":"


                        End If

                    End If
                End If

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

        '3e chiffre maintenant


        If trg1 = 0 And trg2 = 0 Then


            ' Third case, tried only when neither side placement succeeded: the tile is set on top
            ' of a placed tile, 53 px above it.
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                ' The window surrounds the slot 53 px above the anchor. With an
                                ' anchor Top of 300, a drop at Top 250 gives 250 - 300 + 53 = 3,
                                ' inside ±10; the Left must also be within 10 px of the anchor's
                                ' Left.
                                If triangle58_5.Top - ctrl.Top + 53 <= 10 And triangle58_5.Top - ctrl.Top + 53 >= -10 And triangle58_5.Left - ctrl.Left <= 10 And triangle58_5.Left - ctrl.Left >= -10 Then

                                    ' The anchor's "h" key accepts colours 1 to 4, like the
                                    ' lower-neighbour checks of the other cases.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()

                                        chiffre2h = chiffreh

                                        ' The tile is snapped to exactly 53 px above the anchor,
                                        ' at the anchor's Left.
                                        triangle58_5.Top = ctrl.Top - 53

                                        triangle58_5.Left = ctrl.Left

                                        triangle58_5.Enabled = False

                                        trg3 = 1
                                    Else

                                        triangle58_5.Top = triangle58_2.Top

                                        triangle58_5.Left = triangle58_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next

            Next

            ' 2e chiffre

            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    ' Neighbour exactly 30 px to the left, read through its "d"
                                    ' key (colour 3 or 4) into chiffre3d.
                                    If triangle58_5.Left - 30 = ctrl2.Left And triangle58_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else

                                            triangle58_5.Top = triangle58_2.Top

                                            triangle58_5.Left = triangle58_2.Left

                                            triangle58_5.Enabled = True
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


                ' 3e chiffre

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    ' Neighbour exactly 30 px to the right, read through its "g"
                                    ' key (colour 2 or 4) into chiffre3g. It sets the same trd3
                                    ' flag as the left-side check.
                                    If triangle58_5.Left + 30 = ctrl3.Left And triangle58_5.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()

                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else

                                            triangle58_5.Top = triangle58_2.Top

                                            triangle58_5.Left = triangle58_2.Left

                                            triangle58_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

            End If

            '1emier triangle disposé à gauche

            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then


                                If triangle58_5.Top = ctrl4.Top And triangle58_5.Left = ctrl4.Left And ctrl4.Name <> "triangle58_5" Then


                                    triangle58_5.Enabled = True

                                    triangle58_5.Top = triangle58_2.Top

                                    triangle58_5.Left = triangle58_2.Left


                                    triangle58_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If

                    Next
                Next


            Next

            If trg3 = 1 Then


                ' calc3 shows chiffre2h against chiffre1b in row 1 and chiffre3d against chiffre1g
                ' in row 2, under the same operation rules.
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

                        calc3.signe1.Text = "-"


                    Else

                        calc3.chiffre1.Text = chiffre1b

                        calc3.chiffre2.Text = chiffre2h

                        calc3.signe1.Text = "-"


                    End If

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        calc3.chiffre1.Text = chiffre2h

                        calc3.chiffre2.Text = chiffre1b

                        calc3.signe1.Text = "x"


                        calc3.signe1.Text = "x"


                    Else

                        calc3.chiffre1.Text = chiffre1b

                        calc3.chiffre2.Text = chiffre2h

                        calc3.signe1.Text = "x"


                    End If

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then

                        calc3.chiffre1.Text = chiffre2h

                        calc3.chiffre2.Text = chiffre1b

                        calc3.signe1.Text = ":"


                    Else

                        calc3.chiffre1.Text = chiffre1b

                        calc3.chiffre2.Text = chiffre2h

                        calc3.signe1.Text = ":"


                    End If

                End If

                If trd3 = 1 Then

                    If operation = 1 Then

                        calc3.chiffre3.Text = chiffre3d

                        calc3.chiffre4.Text = chiffre1g

                        calc3.signe2.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calc3.chiffre3.Text = chiffre3d

                            calc3.chiffre4.Text = chiffre1g

                            calc3.signe2.Text = "-"


                        Else

                            calc3.chiffre3.Text = chiffre1g

                            calc3.chiffre4.Text = chiffre3d

                            calc3.signe2.Text = "-"


                        End If

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            calc3.chiffre3.Text = chiffre3d

                            calc3.chiffre4.Text = chiffre1g

                            calc3.signe2.Text = "x"


                            calc3.signe2.Text = "x"


                        Else

                            calc3.chiffre3.Text = chiffre1g

                            calc3.chiffre4.Text = chiffre3d

                            calc3.signe2.Text = "x"


                        End If

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calc3.chiffre3.Text = chiffre3d

                            calc3.chiffre4.Text = chiffre1g

                            calc3.signe2.Text = ":"


                        Else

                            calc3.chiffre3.Text = chiffre1g

                            calc3.chiffre4.Text = chiffre3d

                            calc3.signe2.Text = ":"


                        End If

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

                            calc3.signe3.Text = "-"


                        Else

                            calc3.chiffre5.Text = chiffre1b

                            calc3.chiffre6.Text = chiffre4h

                            calc3.signe3.Text = "-"


                        End If

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            calc3.chiffre5.Text = chiffre4h

                            calc3.chiffre6.Text = chiffre1b

                            calc3.signe3.Text = "x"


                            calc3.signe3.Text = "x"


                        Else

                            calc3.chiffre5.Text = chiffre1b

                            calc3.chiffre6.Text = chiffre4h

                            calc3.signe3.Text = "x"


                        End If

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calc3.chiffre5.Text = chiffre4h

                            calc3.chiffre6.Text = chiffre1b

                            calc3.signe3.Text = ":"


                        Else

                            calc3.chiffre5.Text = chiffre1b

                            calc3.chiffre6.Text = chiffre4h

                            calc3.signe3.Text = ":"


                        End If

                    End If
                End If

                ' As in the other windows, rows 2 and 3 fall back to "/" with their result boxes
                ' disabled while their flags stay at 0.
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

        ' This line is reached only when no rejection ended the handler. Each successful placement
        ' adds exactly one to compteurtriangle, whichever case applied, and the new count is shown
        ' in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then


            compteurtriangle = compteurtriangle + 1

            compteur.Text = compteurtriangle

        End If

        ' No anchor came within range in any case, so the tile returns to triangle58_2's position.
        ' Enabled was never cleared on this path, so it needs no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle58_5.Top = triangle58_2.Top

            triangle58_5.Left = triangle58_2.Left


        End If


    End Sub

End Class
