' Handles a mouse release on the triangle13_5 tile inside Panel1. A right click swaps it for
' triangle13_6. Any other release tries to snap the tile against a placed tile and then opens a
' calculseul form built from the sides that touch. Placement is tried in three modes, in order:
' beside an anchor on one side (trg1), beside an anchor on the other side (trg2), then above an
' anchor (trg3). Each snap is followed by exact-offset searches for more neighbours 30 pixels
' across and 53 pixels below. Candidates are found by building "triangleN_M" names and scanning
' Panel1.Controls. couleur_triangle() and chiffrage() are called after couleur1 and chiffre are
' set, and their answers are read back from couleur and chiffreg/chiffred/chiffreh. A side
' mismatch, or an overlap with a disabled odd-suffixed tile, puts the tile back on triangle13_2's
' position and leaves the handler.
Imports System.Drawing.Printing
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Past the right-button check, every exit leaves the tile in one of two states: snapped at an
    ''' exact offset from an anchor and disabled, or moved back onto triangle13_2's position. The
    ''' tile's position at release time and the form-level fields are the only inputs.
    ''' </summary>
    Private Sub triangle13_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle13_5.MouseUpEvent
        ' The right button swaps this tile for triangle13_6. The placement logic below does not run,
        ' because the handler leaves here.
        If e.button = 2 Then
            triangle13_5.Visible = False
            triangle13_6.Visible = True
            triangle13_6.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only on a left release; a release of any other button that is not
        ' the right one still falls through to the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' None of these nine flags is declared in this handler, so they keep their values between
        ' releases. Clearing them first stops an earlier placement from making a later branch
        ' believe a side already matched. The trg flags mark the anchor snap, trd a neighbour
        ' across and trh a neighbour below, with suffixes 1, 2 and 3 for the three placement
        ' modes.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed numbers on this tile's three sides. Each is paired with the number read
        ' from the touching side of a neighbour when the calculseul form is filled. For example,
        ' chiffre1g = 9 meets the anchor's chiffre2d in the first mode.
        chiffre1g = 9
        chiffre1d = 7
        chiffre1b = 4
        ' First placement mode. It scans names triangle1_2 to triangle61_6 (even suffixes only,
        ' 183 names) and walks Panel1.Controls for each one. The loop does not stop after a snap,
        ' so later anchors are tested against the tile's new position.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only the anchor search applies this height test: the anchor must be
                        ' disabled and its Top must be more than one triangle1_1 height above
                        ' socle1's Top. The neighbour searches further down accept any disabled
                        ' tile.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle13_6" gives "coul13_6d"; the length of 12 only has to cover
                            ' the rest of the name. couleur_triangle() is called with this name in
                            ' couleur1, and its answer is read from couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: the tile's Top must be within 10 pixels of the anchor's
                            ' Top, and its Left within 10 pixels of the anchor's Left + 30.
                            ' Example: anchor at Left 100, Top 200, and tile released at Left 137,
                            ' Top 195. Then 137 − 130 = 7 and 195 − 200 = −5, so the tile snaps to
                            ' Left 130, Top 200.
                            If triangle13_5.Top - ctrl.Top <= 10 And triangle13_5.Top - ctrl.Top >= -10 And triangle13_5.Left - (ctrl.Left + 30) <= 10 And triangle13_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's side must report couleur 3 or 4 to accept the tile.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage() is called with the same side name in chiffre.
                                    ' Its result for this side is read from chiffred and kept in
                                    ' chiffre2d for row 1 of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap sets exact coordinates, which the later
                                    ' exact-equality neighbour tests and the overlap guard depend
                                    ' on.
                                    triangle13_5.Top = ctrl.Top
                                    triangle13_5.Left = ctrl.Left + 30
                                    ' In every scan here, a disabled control is how a placed tile
                                    ' is recognised. That is why the overlap guard further down
                                    ' has to exclude triangle13_5 by name.
                                    triangle13_5.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A mismatch sends the tile back and ends the handler, so
                                    ' neither the counter nor any form is touched. No flag has
                                    ' been set yet on this path.
                                    triangle13_5.Top = triangle13_2.Top
                                    triangle13_5.Left = triangle13_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' After an anchor snap, look for a placed tile at exactly Left + 30 and the same Top.
        ' There is no 10-pixel window here, only equality. That tile's "g" side must report
        ' couleur 2 or 4.
        If trg1 = 1 Then
            For c = 1 To 61

                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle13_5.Left + 30 = ctrl2.Left And triangle13_5.Top = ctrl2.Top Then
                                    ' On a match, the neighbour's number is read through
                                    ' chiffrage() from chiffreg and stored in chiffre3g, and trd1
                                    ' is set.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On a rejection, the snap is undone and the tile is
                                        ' re-enabled, because the snap disabled it. The handler
                                        ' then ends, so no form opens even though the anchor
                                        ' itself matched.
                                        triangle13_5.Top = triangle13_2.Top
                                        triangle13_5.Left = triangle13_2.Left
                                        triangle13_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next

            Next

        End If
        ' The same kind of search looks for a placed tile whose Top is exactly 53 greater at the
        ' same Left. Its "h" side must report couleur 1 or 4, and a match fills chiffre4h and
        ' trh1.
        If trg1 = 1 Then
            For f = 1 To 61

                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle13_5.Top + 53 = ctrl3.Top And triangle13_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()

                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' A mismatch below also undoes the whole placement,
                                        ' including the anchor snap and any neighbour already
                                        ' found across.
                                        triangle13_5.Top = triangle13_2.Top
                                        triangle13_5.Left = triangle13_2.Left
                                        triangle13_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next

            Next

        End If
        ' Overlap guard: if any disabled tile with an odd suffix (triangle1_1 to triangle61_5)
        ' sits at exactly the tile's position, the placement is undone and the handler ends before
        ' a form is shown. This guard runs even when trg1 = 0, and then it tests the release
        ' position itself.
        For h = 1 To 61

            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test stops the tile from matching itself, since a snap has
                            ' just disabled it.
                            If triangle13_5.Top = ctrl4.Top And triangle13_5.Left = ctrl4.Left And ctrl4.Name <> "triangle13_5" Then
                                triangle13_5.Enabled = True
                                triangle13_5.Top = triangle13_2.Top
                                triangle13_5.Left = triangle13_2.Left

                                triangle13_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next

        Next

        ' Each successful anchor snap opens a new calculseul form. Row 1 (chiffre1, chiffre2,
        ' signe1) pairs the anchor's number with this tile's number. Rows 2 and 3 do the same for
        ' the neighbours found across and below.
        If trg1 = 1 Then

            Dim parametre As New calculseul
            ' Show() displays the form modelessly, so the handler carries on and fills its labels
            ' after it appears.
            parametre.Show()
            ' operation chooses +, -, x or :. Any other value sets nothing in row 1 and leaves the
            ' form's own texts there.
            If operation = 1 Then
                parametre.chiffre1.Text = chiffre2d
                parametre.chiffre2.Text = chiffre1g
                parametre.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For - the value that compares greater goes first, and on a tie chiffre1g goes
                ' first. Example: chiffre2d = 3 against chiffre1g = 9 shows 9 - 3.
                If chiffre2d > chiffre1g Then
                    parametre.chiffre1.Text = chiffre2d
                    parametre.chiffre2.Text = chiffre1g
                Else
                    parametre.chiffre1.Text = chiffre1g
                    parametre.chiffre2.Text = chiffre2d
                End If
                parametre.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' For x the order is random. Rnd() is in [0, 1), so 2 * Rnd() + 1 is in [1, 3) and
                ' Int gives 1 or 2 with about even odds; 1 keeps the anchor's number first.
                ' Randomize with no argument reseeds from the system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then

                    parametre.chiffre1.Text = chiffre2d
                    parametre.chiffre2.Text = chiffre1g
                Else
                    parametre.chiffre1.Text = chiffre1g
                    parametre.chiffre2.Text = chiffre2d
                End If
                parametre.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For : the same greater-first order as for - is used, so 9 meets 6 as 9 : 6.
                If chiffre2d > chiffre1g Then
                    parametre.chiffre1.Text = chiffre2d
                    parametre.chiffre2.Text = chiffre1g
                Else
                    parametre.chiffre1.Text = chiffre1g
                    parametre.chiffre2.Text = chiffre2d
                End If
                parametre.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a neighbour across was found. It uses chiffre3g against
            ' this tile's chiffre1d, with the same sign and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    parametre.chiffre3.Text = chiffre3g
                    parametre.chiffre4.Text = chiffre1d
                    parametre.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre3g = 2 against chiffre1d = 7 shows 7 - 2.
                    If chiffre3g > chiffre1d Then
                        parametre.chiffre3.Text = chiffre3g
                        parametre.chiffre4.Text = chiffre1d

                    Else
                        parametre.chiffre3.Text = chiffre1d
                        parametre.chiffre4.Text = chiffre3g

                    End If
                    parametre.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        parametre.chiffre3.Text = chiffre3g
                        parametre.chiffre4.Text = chiffre1d

                    Else
                        parametre.chiffre3.Text = chiffre1d
                        parametre.chiffre4.Text = chiffre3g
                    End If

                    parametre.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        parametre.chiffre3.Text = chiffre3g
                        parametre.chiffre4.Text = chiffre1d
                    Else
                        parametre.chiffre3.Text = chiffre1d
                        parametre.chiffre4.Text = chiffre3g

                    End If
                    parametre.signe2.Text = ":"
                End If
            End If

            ' Row 3 uses the neighbour below, chiffre4h, against this tile's chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    parametre.chiffre5.Text = chiffre4h
                    parametre.chiffre6.Text = chiffre1b
                    parametre.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre4h = 6 against chiffre1b = 4 shows 6 - 4, and chiffre4h = 4
                    ' also puts chiffre1b first, because the test is strict.
                    If chiffre4h > chiffre1b Then
                        parametre.chiffre5.Text = chiffre4h
                        parametre.chiffre6.Text = chiffre1b

                    Else
                        parametre.chiffre5.Text = chiffre1b
                        parametre.chiffre6.Text = chiffre4h

                    End If
                    parametre.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        parametre.chiffre5.Text = chiffre4h
                        parametre.chiffre6.Text = chiffre1b
                    Else
                        parametre.chiffre5.Text = chiffre1b
                        parametre.chiffre6.Text = chiffre4h

                    End If
                    parametre.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        parametre.chiffre5.Text = chiffre4h
                        parametre.chiffre6.Text = chiffre1b

                    Else
                        parametre.chiffre5.Text = chiffre1b
                        parametre.chiffre6.Text = chiffre4h
                    End If

                    parametre.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in both operands and in its answer box. Disabling
            ' resultat2 or resultat3 leaves only the rows with a real pair open for input.
            If trd1 = 0 Then
                parametre.chiffre3.Text = "/"
                parametre.chiffre4.Text = "/"
                parametre.resultat2.Text = "/"
                parametre.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                parametre.chiffre5.Text = "/"
                parametre.chiffre6.Text = "/"
                parametre.resultat3.Text = "/"
                parametre.resultat3.Enabled = False
            End If
            ' total is blanked and disabled only when both extra rows are empty, that is when the
            ' form holds a single pair. If either extra row is present, total is left as the form
            ' set it.
            If trd1 = 0 And trh1 = 0 Then
                parametre.total.Text = "/"
                parametre.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each shown operand gets the label nombrechiffre & " x", so
            ' nombrechiffre = 3 gives "3 x". m3 to m6 are only set for rows that were filled.
            If chiffremultiple = 1 Then
                parametre.m1.Text = nombrechiffre & " x"
                parametre.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then


                    parametre.m3.Text = nombrechiffre & " x"
                    parametre.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    parametre.m5.Text = nombrechiffre & " x"
                    parametre.m6.Text = nombrechiffre & " x"

                End If
            End If

        End If
        ' Second placement mode, tried only when the first found no anchor. The tile snaps so that
        ' its Left is 30 less than the anchor's, within the same ±10 window. Example: anchor at
        ' Left 100 and tile released at Left 65 gives 65 − 70 = −5, so the tile snaps to Left 70.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle13_5.Top - ctrl.Top <= 10 And triangle13_5.Top - ctrl.Top >= -10 And triangle13_5.Left - (ctrl.Left - 30) <= 10 And triangle13_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Here the anchor is tested on its "g" side, which must report
                                    ' couleur 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g holds the anchor's number. gauche is set to 1
                                        ' only in this mode, and this handler never clears it.
                                        chiffre2g = chiffreg
                                        triangle13_5.Top = ctrl.Top
                                        triangle13_5.Left = ctrl.Left - 30
                                        triangle13_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        triangle13_5.Top = triangle13_2.Top
                                        triangle13_5.Left = triangle13_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' In this mode the neighbour across is a placed tile exactly 30 pixels to the left at
            ' the same Top. It is tested on its "d" side for couleur 3 or 4, and a match fills
            ' chiffre3d and trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle13_5.Left - 30 = ctrl2.Left And triangle13_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A mismatch undoes the snap, re-enables the tile and
                                            ' ends the handler, as in the first mode.
                                            triangle13_5.Top = triangle13_2.Top
                                            triangle13_5.Left = triangle13_2.Left
                                            triangle13_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' The neighbour below is tested as in the first mode (Top + 53, same Left, "h" side,
            ' couleur 1 or 4), and a match fills chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle13_5.Top + 53 = ctrl3.Top And triangle13_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle13_5.Top = triangle13_2.Top
                                            triangle13_5.Left = triangle13_2.Left
                                            triangle13_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If
            ' The same overlap guard runs against the position chosen in this mode.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle13_5.Top = ctrl4.Top And triangle13_5.Left = ctrl4.Left And ctrl4.Name <> "triangle13_5" Then
                                    triangle13_5.Enabled = True
                                    triangle13_5.Top = triangle13_2.Top
                                    triangle13_5.Left = triangle13_2.Left

                                    triangle13_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next
            ' Form for the second mode. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4h with chiffre1b, with the same
            ' sign and ordering rules.
            If trg2 = 1 Then
                Dim parametre As New calculseul
                parametre.Show()
                If operation = 1 Then
                    parametre.chiffre1.Text = chiffre2g
                    parametre.chiffre2.Text = chiffre1d
                    parametre.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 8 against chiffre1d = 7 shows 8 - 7, and chiffre2g = 5
                    ' shows 7 - 5.
                    If chiffre2g > chiffre1d Then
                        parametre.chiffre1.Text = chiffre2g
                        parametre.chiffre2.Text = chiffre1d

                    Else
                        parametre.chiffre1.Text = chiffre1d
                        parametre.chiffre2.Text = chiffre2g

                    End If
                    parametre.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        parametre.chiffre1.Text = chiffre2g
                        parametre.chiffre2.Text = chiffre1d

                    Else
                        parametre.chiffre1.Text = chiffre1d
                        parametre.chiffre2.Text = chiffre2g
                    End If

                    parametre.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        parametre.chiffre1.Text = chiffre2g
                        parametre.chiffre2.Text = chiffre1d
                    Else
                        parametre.chiffre1.Text = chiffre1d
                        parametre.chiffre2.Text = chiffre2g

                    End If
                    parametre.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        parametre.chiffre3.Text = chiffre3d
                        parametre.chiffre4.Text = chiffre1g
                        parametre.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' Example: chiffre3d = 4 against chiffre1g = 9 shows 9 - 4.
                        If chiffre3d > chiffre1g Then
                            parametre.chiffre3.Text = chiffre3d
                            parametre.chiffre4.Text = chiffre1g

                        Else
                            parametre.chiffre3.Text = chiffre1g
                            parametre.chiffre4.Text = chiffre3d

                        End If
                        parametre.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            parametre.chiffre3.Text = chiffre3d
                            parametre.chiffre4.Text = chiffre1g

                        Else
                            parametre.chiffre3.Text = chiffre1g
                            parametre.chiffre4.Text = chiffre3d

                        End If

                        parametre.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            parametre.chiffre3.Text = chiffre3d
                            parametre.chiffre4.Text = chiffre1g

                        Else
                            parametre.chiffre3.Text = chiffre1g
                            parametre.chiffre4.Text = chiffre3d

                        End If
                        parametre.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        parametre.chiffre5.Text = chiffre4h
                        parametre.chiffre6.Text = chiffre1b
                        parametre.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' Row 3 is ordered the same way as in the first mode, since both modes use
                        ' chiffre4h and chiffre1b.
                        If chiffre4h > chiffre1b Then
                            parametre.chiffre5.Text = chiffre4h
                            parametre.chiffre6.Text = chiffre1b

                        Else
                            parametre.chiffre5.Text = chiffre1b
                            parametre.chiffre6.Text = chiffre4h

                        End If
                        parametre.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            parametre.chiffre5.Text = chiffre4h
                            parametre.chiffre6.Text = chiffre1b
                        Else
                            parametre.chiffre5.Text = chiffre1b
                            parametre.chiffre6.Text = chiffre4h

                        End If
                        parametre.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            parametre.chiffre5.Text = chiffre4h
                            parametre.chiffre6.Text = chiffre1b

                        Else
                            parametre.chiffre5.Text = chiffre1b
                            parametre.chiffre6.Text = chiffre4h
                        End If

                        parametre.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and their answer boxes disabled, exactly as in the
                ' first mode.
                If trd2 = 0 Then
                    parametre.chiffre3.Text = "/"
                    parametre.chiffre4.Text = "/"
                    parametre.resultat2.Text = "/"
                    parametre.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    parametre.chiffre5.Text = "/"
                    parametre.chiffre6.Text = "/"
                    parametre.resultat3.Text = "/"
                    parametre.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    parametre.total.Text = "/"
                    parametre.total.Enabled = False
                End If
                ' The prefix labels follow the same rule, driven by trd2 and trh2.
                If chiffremultiple = 1 Then
                    parametre.m1.Text = nombrechiffre & " x"
                    parametre.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then


                        parametre.m3.Text = nombrechiffre & " x"
                        parametre.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        parametre.m5.Text = nombrechiffre & " x"
                        parametre.m6.Text = nombrechiffre & " x"

                    End If
                End If

            End If

        End If
        ' Third placement mode, tried when neither side snap matched: the tile must sit about 53
        ' pixels above the anchor. The window tests Top − anchor.Top + 53 and Left − anchor.Left
        ' within ±10. Example: anchor at Top 300 and tile released at Top 240 gives 240 − 300 + 53
        ' = −7, so the tile snaps to Top 247.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle13_5.Top - ctrl.Top + 53 <= 10 And triangle13_5.Top - ctrl.Top + 53 >= -10 And triangle13_5.Left - ctrl.Left <= 10 And triangle13_5.Left - ctrl.Left >= -10 Then
                                    ' The anchor is tested on its "h" side for couleur 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h holds the anchor's number and is paired with
                                        ' this tile's chiffre1b in row 1.
                                        chiffre2h = chiffreh
                                        triangle13_5.Top = ctrl.Top - 53
                                        triangle13_5.Left = ctrl.Left
                                        triangle13_5.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle13_5.Top = triangle13_2.Top
                                        ' This is the same early return as in the other modes:
                                        ' nothing is counted and no form opens.
                                        triangle13_5.Left = triangle13_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' In this mode a placed tile exactly 30 pixels to the left is tested on its "d" side
            ' for couleur 3 or 4. A match fills chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle13_5.Left - 30 = ctrl2.Left And triangle13_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle13_5.Top = triangle13_2.Top
                                            triangle13_5.Left = triangle13_2.Left
                                            triangle13_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' Next, a placed tile exactly 30 pixels to the right is tested on its "g" side for
            ' couleur 2 or 4. Any mismatch undoes the snap like the other rejections.
            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle13_5.Left + 30 = ctrl3.Left And triangle13_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()

                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle13_5.Top = triangle13_2.Top
                                            triangle13_5.Left = triangle13_2.Left
                                            triangle13_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If
            ' The overlap guard is repeated for the position chosen in this mode.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle13_5.Top = ctrl4.Top And triangle13_5.Left = ctrl4.Left And ctrl4.Name <> "triangle13_5" Then
                                    triangle13_5.Enabled = True
                                    triangle13_5.Top = triangle13_2.Top
                                    triangle13_5.Left = triangle13_2.Left

                                    triangle13_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next
            ' Form for the third mode. Row 1 pairs chiffre2h with chiffre1b, and row 2 pairs
            ' chiffre3d with chiffre1g. Row 3 appears only when trh3 = 1.
            If trg3 = 1 Then
                Dim parametre As New calculseul
                parametre.Show()
                If operation = 1 Then
                    parametre.chiffre1.Text = chiffre2h
                    parametre.chiffre2.Text = chiffre1b
                    parametre.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2h = 2 against chiffre1b = 4 shows 4 - 2.
                    If chiffre2h > chiffre1b Then
                        parametre.chiffre1.Text = chiffre2h
                        parametre.chiffre2.Text = chiffre1b

                    Else
                        parametre.chiffre1.Text = chiffre1b
                        parametre.chiffre2.Text = chiffre2h

                    End If
                    parametre.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        parametre.chiffre1.Text = chiffre2h
                        parametre.chiffre2.Text = chiffre1b

                    Else
                        parametre.chiffre1.Text = chiffre1b
                        parametre.chiffre2.Text = chiffre2h
                    End If

                    parametre.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        parametre.chiffre1.Text = chiffre2h
                        parametre.chiffre2.Text = chiffre1b
                    Else
                        parametre.chiffre1.Text = chiffre1b
                        parametre.chiffre2.Text = chiffre2h

                    End If
                    parametre.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        parametre.chiffre3.Text = chiffre3d
                        parametre.chiffre4.Text = chiffre1g
                        parametre.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' Row 2 follows the same greater-first rule for - and :, comparing
                        ' chiffre3d with chiffre1g.
                        If chiffre3d > chiffre1g Then
                            parametre.chiffre3.Text = chiffre3d
                            parametre.chiffre4.Text = chiffre1g

                        Else
                            parametre.chiffre3.Text = chiffre1g
                            parametre.chiffre4.Text = chiffre3d

                        End If
                        parametre.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            parametre.chiffre3.Text = chiffre3d
                            parametre.chiffre4.Text = chiffre1g

                        Else
                            parametre.chiffre3.Text = chiffre1g
                            parametre.chiffre4.Text = chiffre3d

                        End If

                        parametre.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            parametre.chiffre3.Text = chiffre3d
                            parametre.chiffre4.Text = chiffre1g
                        Else
                            parametre.chiffre3.Text = chiffre1g
                            parametre.chiffre4.Text = chiffre3d

                        End If

                        parametre.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        parametre.chiffre5.Text = chiffre4h
                        parametre.chiffre6.Text = chiffre1b
                        parametre.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            parametre.chiffre5.Text = chiffre4h
                            parametre.chiffre6.Text = chiffre1b

                        Else
                            parametre.chiffre5.Text = chiffre1b
                            parametre.chiffre6.Text = chiffre4h

                        End If
                        parametre.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            parametre.chiffre5.Text = chiffre4h
                            parametre.chiffre6.Text = chiffre1b
                        Else
                            parametre.chiffre5.Text = chiffre1b
                            parametre.chiffre6.Text = chiffre4h

                        End If
                        parametre.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            parametre.chiffre5.Text = chiffre4h
                            parametre.chiffre6.Text = chiffre1b

                        Else
                            parametre.chiffre5.Text = chiffre1b
                            parametre.chiffre6.Text = chiffre4h
                        End If

                        parametre.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are blanked and their answer boxes disabled, as in the
                ' other modes.
                If trd3 = 0 Then
                    parametre.chiffre3.Text = "/"
                    parametre.chiffre4.Text = "/"
                    parametre.resultat2.Text = "/"
                    parametre.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    parametre.chiffre5.Text = "/"
                    parametre.chiffre6.Text = "/"
                    parametre.resultat3.Text = "/"
                    parametre.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    parametre.total.Text = "/"
                    parametre.total.Enabled = False
                End If
                ' The prefix labels follow trd3 and trh3 here.
                If chiffremultiple = 1 Then
                    parametre.m1.Text = nombrechiffre & " x"
                    parametre.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then


                        parametre.m3.Text = nombrechiffre & " x"
                        parametre.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        parametre.m5.Text = nombrechiffre & " x"
                        parametre.m6.Text = nombrechiffre & " x"

                    End If
                End If

            End If

        End If
        ' The placement counter goes up once per successful snap in any mode and is shown in
        ' compteur. The right-click path and every rejection leave the handler before this line,
        ' so they are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no mode matched, the tile returns to triangle13_2's position. This handler disables
        ' the tile only when it snaps, so Enabled is not changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle13_5.Top = triangle13_2.Top
            triangle13_5.Left = triangle13_2.Left
        End If
    End Sub

End Class
