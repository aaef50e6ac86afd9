' Handles the release of the tile triangle11_5 on Panel1. A right click swaps it for triangle11_6.
' Otherwise the tile is tried against placed tiles with even-numbered names in three modes, each
' tried only if the earlier ones found no anchor: right of an anchor, then left of one, then above
' one. A snap then triggers searches for further placed neighbours on the remaining sides and a
' check that no placed odd-numbered tile already holds the spot. Any colour mismatch or overlap
' sends the tile back to triangle11_2's position. The code always sets couleur1 right before
' couleur_triangle and reads couleur right after, and likewise sets chiffre before chiffrage and
' reads chiffreg, chiffred or chiffreh after. A successful drop opens a calculseul form and bumps
' compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form


    Private Sub triangle11_5_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle11_5.MouseUpEvent
        ' A right click swaps this tile for triangle11_6. The handler leaves here, so no check below
        ' runs.
        If e.button = 2 Then
            triangle11_5.Visible = False
            triangle11_6.Visible = True
            triangle11_6.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown; any other non-right button still falls through to the
        ' placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not declared in this method, so they must be cleared on every release.
        ' Otherwise results from an earlier drop would still look like a snap here. trg1, trg2 and
        ' trg3 mark which mode snapped; the trd and trh flags mark a side neighbour and a lower
        ' neighbour found in that mode.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own edge values. chiffre1g is paired with a neighbour on its left,
        ' chiffre1d with a neighbour on its right, and chiffre1b with a neighbour 53 pixels below.
        chiffre1g = 8
        chiffre1d = 5
        chiffre1b = 1
        ' Mode 1 tries to place the tile 30 pixels to the right of an anchor. The loops build 183
        ' names, triangle1_2 through triangle61_6, and each name is found by scanning every
        ' control in Panel1.Controls.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & CStr(a) & "_" & CStr(b)


                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must be disabled, which is the state this handler gives a tile
                        ' once it is placed. Its Top must also be above socle1.Top minus
                        ' triangle1_1's height, so tiles in that strip just above socle1, or
                        ' lower, are ignored here.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" has 8 characters, so Mid from position 9 returns the
                            ' index part, and the length of 12 just runs to the end. For example,
                            ' "triangle23_4" gives "23_4", so couleur1 becomes "coul23_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a ±10 pixel tolerance around the point 30 pixels right of
                            ' the anchor. With the anchor at Left 100, Top 200 and the tile at
                            ' Left 135, Top 205, the gaps are 135 - 130 = 5 and 205 - 200 = 5, so
                            ' it matches.
                            If triangle11_5.Top - ctrl.Top <= 10 And triangle11_5.Top - ctrl.Top >= -10 And triangle11_5.Left - (ctrl.Left + 30) <= 10 And triangle11_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's "d" side accepts this tile only when couleur is 3
                                ' or 4. Any other code rejects the drop on the spot.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile snaps to exact coordinates so that the later
                                    ' neighbour and overlap searches, which use exact equality,
                                    ' can match.
                                    triangle11_5.Top = ctrl.Top
                                    triangle11_5.Left = ctrl.Left + 30
                                    ' The tile is now disabled like the other placed tiles. That
                                    ' is why the overlap check below has to exclude triangle11_5
                                    ' by name.
                                    triangle11_5.Enabled = False
                                    trg1 = 1
                                Else

                                    ' On rejection the tile goes back to triangle11_2's position.
                                    ' Exit Sub skips the counter and the calculseul form.
                                    triangle11_5.Top = triangle11_2.Top
                                    triangle11_5.Left = triangle11_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' Once an anchor sits to the left, this looks for a placed tile exactly 30 pixels to the
        ' right at the same Top. The socle1 height limit does not apply to neighbours.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)


                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' For the right-hand neighbour, the "g" suffix selects its facing
                                ' side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                If triangle11_5.Left + 30 = ctrl2.Left And triangle11_5.Top = ctrl2.Top Then

                                    ' A neighbour on the right fits only with couleur 2 or 4. Its
                                    ' value lands in chiffre3g, which is later paired with
                                    ' chiffre1d.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        triangle11_5.Top = triangle11_2.Top
                                        triangle11_5.Left = triangle11_2.Left

                                        ' The tile was disabled at the snap, so it is re-enabled
                                        ' here. That lets it be dragged again after being sent
                                        ' back.
                                        triangle11_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This looks for a placed tile exactly 53 pixels below, at the same Left, using its "h"
        ' side.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"


                                couleur_triangle()
                                If triangle11_5.Top + 53 = ctrl3.Top And triangle11_5.Left = ctrl3.Left Then
                                    ' The lower neighbour fits only with couleur 1 or 4. Its value
                                    ' goes to chiffre4h, which is paired with chiffre1b.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else

                                        triangle11_5.Top = triangle11_2.Top
                                        triangle11_5.Left = triangle11_2.Left
                                        triangle11_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next

            Next
        End If

        ' The overlap check scans the odd-numbered names (_1, _3, _5). It runs whether or not mode
        ' 1 snapped. If a placed one shares the tile's exact position, the drop is undone.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test keeps the tile from matching its own position after it
                            ' was disabled by a snap.
                            If triangle11_5.Top = ctrl4.Top And triangle11_5.Left = ctrl4.Left And ctrl4.Name <> "triangle11_5" Then
                                triangle11_5.Enabled = True
                                triangle11_5.Top = triangle11_2.Top
                                triangle11_5.Left = triangle11_2.Left
                                triangle11_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This opens a calculseul form with up to three operations. Row 1 pairs the anchor's value
        ' with this tile's facing edge, and rows 2 and 3 do the same for any side and lower
        ' neighbours.
        If trg1 = 1 Then

            Dim traitview As New calculseul
            traitview.Show()
            ' operation values 1 to 4 pick +, -, x or :. Any other value leaves row 1's fields
            ' untouched.
            If operation = 1 Then

                traitview.chiffre1.Text = chiffre2d
                traitview.chiffre2.Text = chiffre1g
                traitview.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For subtraction the larger value goes first. With chiffre2d = 3 and chiffre1g =
                ' 8, chiffre1 shows 8 and chiffre2 shows 3, so the result is never negative.
                If chiffre2d > chiffre1g Then
                    traitview.chiffre1.Text = chiffre2d
                    traitview.chiffre2.Text = chiffre1g
                Else
                    traitview.chiffre1.Text = chiffre1g
                    traitview.chiffre2.Text = chiffre2d

                End If
                traitview.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the operand order is random. Rnd returns a value in [0, 1),
                ' so Int(2 * Rnd() + 1) is 1 or 2. For example, 0.7 gives Int(2.4) = 2, which puts
                ' chiffre1g first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    traitview.chiffre1.Text = chiffre2d
                    traitview.chiffre2.Text = chiffre1g
                Else
                    traitview.chiffre1.Text = chiffre1g
                    traitview.chiffre2.Text = chiffre2d
                End If
                traitview.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' For division the larger value is also placed first, the same way as for
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    traitview.chiffre1.Text = chiffre2d
                    traitview.chiffre2.Text = chiffre1g
                Else
                    traitview.chiffre1.Text = chiffre1g
                    traitview.chiffre2.Text = chiffre2d
                End If
                traitview.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a right-hand neighbour was accepted. It uses chiffre3g
            ' against this tile's chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    traitview.chiffre3.Text = chiffre3g
                    traitview.chiffre4.Text = chiffre1d
                    traitview.signe2.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre3g > chiffre1d Then
                        traitview.chiffre3.Text = chiffre3g
                        traitview.chiffre4.Text = chiffre1d
                    Else
                        traitview.chiffre3.Text = chiffre1d
                        traitview.chiffre4.Text = chiffre3g
                    End If
                    traitview.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        traitview.chiffre3.Text = chiffre3g
                        traitview.chiffre4.Text = chiffre1d
                    Else
                        traitview.chiffre3.Text = chiffre1d
                        traitview.chiffre4.Text = chiffre3g
                    End If
                    traitview.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        traitview.chiffre3.Text = chiffre3g
                        traitview.chiffre4.Text = chiffre1d
                    Else
                        traitview.chiffre3.Text = chiffre1d
                        traitview.chiffre4.Text = chiffre3g
                    End If
                    traitview.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when a lower neighbour was accepted. It uses chiffre4h against
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    traitview.chiffre5.Text = chiffre4h
                    traitview.chiffre6.Text = chiffre1b
                    traitview.signe3.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre4h > chiffre1b Then
                        traitview.chiffre5.Text = chiffre4h
                        traitview.chiffre6.Text = chiffre1b
                    Else
                        traitview.chiffre5.Text = chiffre1b
                        traitview.chiffre6.Text = chiffre4h
                    End If
                    traitview.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        traitview.chiffre5.Text = chiffre4h
                        traitview.chiffre6.Text = chiffre1b
                    Else
                        traitview.chiffre5.Text = chiffre1b
                        traitview.chiffre6.Text = chiffre4h
                    End If
                    traitview.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        traitview.chiffre5.Text = chiffre4h
                        traitview.chiffre6.Text = chiffre1b
                    Else
                        traitview.chiffre5.Text = chiffre1b
                        traitview.chiffre6.Text = chiffre4h

                    End If
                    traitview.signe3.Text = ":"
                End If
            End If

            ' Rows without a neighbour show "/" and have their result box disabled.
            If trd1 = 0 Then
                traitview.chiffre3.Text = "/"
                traitview.chiffre4.Text = "/"
                traitview.resultat2.Text = "/"
                traitview.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                traitview.chiffre5.Text = "/"
                traitview.chiffre6.Text = "/"
                traitview.resultat3.Text = "/"
                traitview.resultat3.Enabled = False
            End If
            ' When only row 1 exists, the total box is disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                traitview.total.Text = "/"
                traitview.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets the label nombrechiffre followed
            ' by " x". Rows 2 and 3 get it only if they exist.
            If chiffremultiple = 1 Then
                traitview.m1.Text = nombrechiffre & " x"
                traitview.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    traitview.m3.Text = nombrechiffre & " x"
                    traitview.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    traitview.m5.Text = nombrechiffre & " x"
                    traitview.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Mode 2 runs only if mode 1 found no anchor. It tries to place the tile 30 pixels left of
        ' an anchor, so the anchor's "g" side faces this tile's right edge.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)


                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This is the same ±10 tolerance, now around ctrl.Left - 30. With
                                ' the anchor at Left 100, a tile at Left 75 gives 75 - 70 = 5,
                                ' which matches.
                                If triangle11_5.Top - ctrl.Top <= 10 And triangle11_5.Top - ctrl.Top >= -10 And triangle11_5.Left - (ctrl.Left - 30) <= 10 And triangle11_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's value goes to chiffre2g and is later paired
                                        ' with chiffre1d, the edge that faces it.
                                        chiffre2g = chiffreg
                                        triangle11_5.Top = ctrl.Top
                                        triangle11_5.Left = ctrl.Left - 30
                                        triangle11_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set but never read in this method.
                                        gauche = 1
                                    Else

                                        triangle11_5.Top = triangle11_2.Top
                                        triangle11_5.Left = triangle11_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the anchor on the right, the side neighbour is searched exactly 30 pixels to
            ' the left. It must offer a "d" side with couleur 3 or 4.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle11_5.Left - 30 = ctrl2.Left And triangle11_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' This left neighbour's value is later paired with
                                            ' chiffre1g.
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else

                                            triangle11_5.Top = triangle11_2.Top
                                            triangle11_5.Left = triangle11_2.Left
                                            triangle11_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            ' The lower-neighbour search is the same as in mode 1, with the same offset, side and
            ' accepted codes.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()
                                    If triangle11_5.Top + 53 = ctrl3.Top And triangle11_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else

                                            triangle11_5.Top = triangle11_2.Top
                                            triangle11_5.Left = triangle11_2.Left
                                            triangle11_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' This overlap check repeats the mode 1 check after the mode 2 snap, which can move
            ' the tile.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle11_5.Top = ctrl4.Top And triangle11_5.Left = ctrl4.Left And ctrl4.Name <> "triangle11_5" Then
                                    triangle11_5.Enabled = True

                                    triangle11_5.Top = triangle11_2.Top
                                    triangle11_5.Left = triangle11_2.Left
                                    triangle11_5.Enabled = True
                                    Exit Sub


                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form is filled as in mode 1, but row 1 pairs chiffre2g with chiffre1d and row 2
            ' pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then

                Dim traitview As New calculseul
                traitview.Show()
                If operation = 1 Then
                    traitview.chiffre1.Text = chiffre2g
                    traitview.chiffre2.Text = chiffre1d
                    traitview.signe1.Text = "+"
                ElseIf operation = 2 Then


                    ' The larger of the two goes first for subtraction. For example, chiffre2g = 2
                    ' against chiffre1d = 5 shows "5 - 2".
                    If chiffre2g > chiffre1d Then
                        traitview.chiffre1.Text = chiffre2g
                        traitview.chiffre2.Text = chiffre1d
                    Else
                        traitview.chiffre1.Text = chiffre1d
                        traitview.chiffre2.Text = chiffre2g
                    End If
                    traitview.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        traitview.chiffre1.Text = chiffre2g
                        traitview.chiffre2.Text = chiffre1d
                    Else
                        traitview.chiffre1.Text = chiffre1d
                        traitview.chiffre2.Text = chiffre2g
                    End If
                    traitview.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        traitview.chiffre1.Text = chiffre2g
                        traitview.chiffre2.Text = chiffre1d
                    Else
                        traitview.chiffre1.Text = chiffre1d
                        traitview.chiffre2.Text = chiffre2g
                    End If
                    traitview.signe1.Text = ":"
                End If
                ' Row 2 depends on trd2 here. It does not depend on the mode 1 flags, which are
                ' still 0 at this point.
                If trd2 = 1 Then
                    If operation = 1 Then
                        traitview.chiffre3.Text = chiffre3d
                        traitview.chiffre4.Text = chiffre1g
                        traitview.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            traitview.chiffre3.Text = chiffre3d
                            traitview.chiffre4.Text = chiffre1g
                        Else
                            traitview.chiffre3.Text = chiffre1g
                            traitview.chiffre4.Text = chiffre3d
                        End If
                        traitview.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            traitview.chiffre3.Text = chiffre3d
                            traitview.chiffre4.Text = chiffre1g
                        Else
                            traitview.chiffre3.Text = chiffre1g
                            traitview.chiffre4.Text = chiffre3d
                        End If
                        traitview.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            traitview.chiffre3.Text = chiffre3d
                            traitview.chiffre4.Text = chiffre1g
                        Else
                            traitview.chiffre3.Text = chiffre1g
                            traitview.chiffre4.Text = chiffre3d
                        End If
                        traitview.signe2.Text = ":"
                    End If
                End If
                ' Row 3 reuses chiffre4h, which holds only the value found by this mode's lower
                ' search, because mode 1 did not snap.
                If trh2 = 1 Then
                    If operation = 1 Then
                        traitview.chiffre5.Text = chiffre4h
                        traitview.chiffre6.Text = chiffre1b
                        traitview.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            traitview.chiffre5.Text = chiffre4h
                            traitview.chiffre6.Text = chiffre1b
                        Else
                            traitview.chiffre5.Text = chiffre1b
                            traitview.chiffre6.Text = chiffre4h
                        End If
                        traitview.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            traitview.chiffre5.Text = chiffre4h
                            traitview.chiffre6.Text = chiffre1b
                        Else
                            traitview.chiffre5.Text = chiffre1b
                            traitview.chiffre6.Text = chiffre4h

                        End If
                        traitview.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            traitview.chiffre5.Text = chiffre4h
                            traitview.chiffre6.Text = chiffre1b
                        Else
                            traitview.chiffre5.Text = chiffre1b
                            traitview.chiffre6.Text = chiffre4h
                        End If
                        traitview.signe3.Text = ":"
                    End If
                End If
                ' Rows without neighbours are slashed and disabled, as in mode 1.
                If trd2 = 0 Then
                    traitview.chiffre3.Text = "/"
                    traitview.chiffre4.Text = "/"
                    traitview.resultat2.Text = "/"
                    traitview.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    traitview.chiffre5.Text = "/"
                    traitview.chiffre6.Text = "/"
                    traitview.resultat3.Text = "/"
                    traitview.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    traitview.total.Text = "/"
                    traitview.total.Enabled = False
                End If
                ' The nombrechiffre labels follow the same per-row rule as in mode 1.
                If chiffremultiple = 1 Then
                    traitview.m1.Text = nombrechiffre & " x"
                    traitview.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        traitview.m3.Text = nombrechiffre & " x"
                        traitview.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        traitview.m5.Text = nombrechiffre & " x"
                        traitview.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Mode 3 runs only when neither side mode snapped. It tries to place the tile 53 pixels
        ' above an anchor, whose "h" side faces this tile's lower edge.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()


                                ' The gap from the point 53 pixels above the anchor must be within
                                ' ±10. With the anchor at Top 300 and the tile at Top 250, 250 -
                                ' 300 + 53 = 3 passes. Left must also be within 10 of the anchor's
                                ' Left.
                                If triangle11_5.Top - ctrl.Top + 53 <= 10 And triangle11_5.Top - ctrl.Top + 53 >= -10 And triangle11_5.Left - ctrl.Left <= 10 And triangle11_5.Left - ctrl.Left >= -10 Then

                                    ' The anchor's "h" side accepts only couleur 1 or 4. Its value
                                    ' goes to chiffre2h, which is paired with chiffre1b.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()

                                        chiffre2h = chiffreh
                                        ' The tile snaps exactly 53 pixels above the anchor, at
                                        ' the anchor's Left.
                                        triangle11_5.Top = ctrl.Top - 53
                                        triangle11_5.Left = ctrl.Left
                                        triangle11_5.Enabled = False
                                        trg3 = 1
                                    Else

                                        triangle11_5.Top = triangle11_2.Top
                                        triangle11_5.Left = triangle11_2.Left
                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If
                    Next
                Next
            Next

            ' After the mode 3 snap, this searches for a left neighbour exactly 30 pixels to the
            ' left with a "d" side of couleur 3 or 4.
            If trg3 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle11_5.Left - 30 = ctrl2.Left And triangle11_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            triangle11_5.Top = triangle11_2.Top
                                            triangle11_5.Left = triangle11_2.Left
                                            triangle11_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next


            End If

            ' This searches for a right neighbour exactly 30 pixels to the right with a "g" side
            ' of couleur 2 or 4. Its value goes to chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle11_5.Left + 30 = ctrl3.Left And triangle11_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else

                                            triangle11_5.Top = triangle11_2.Top
                                            triangle11_5.Left = triangle11_2.Left
                                            triangle11_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If


            ' The final overlap check for mode 3 uses the same rule as the earlier ones.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle11_5.Top = ctrl4.Top And triangle11_5.Left = ctrl4.Left And ctrl4.Name <> "triangle11_5" Then
                                    triangle11_5.Enabled = True

                                    triangle11_5.Top = triangle11_2.Top
                                    triangle11_5.Left = triangle11_2.Left
                                    triangle11_5.Enabled = True

                                    Exit Sub


                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for mode 3 has row 1 pairing chiffre2h with this tile's chiffre1b.
            If trg3 = 1 Then
                Dim traitview As New calculseul
                traitview.Show()

                If operation = 1 Then
                    traitview.chiffre1.Text = chiffre2h
                    traitview.chiffre2.Text = chiffre1b
                    traitview.signe1.Text = "+"
                ElseIf operation = 2 Then


                    ' The larger value goes first for subtraction. For example, chiffre2h = 6
                    ' against chiffre1b = 1 shows "6 - 1".
                    If chiffre2h > chiffre1b Then
                        traitview.chiffre1.Text = chiffre2h
                        traitview.chiffre2.Text = chiffre1b
                    Else
                        traitview.chiffre1.Text = chiffre1b
                        traitview.chiffre2.Text = chiffre2h

                    End If
                    traitview.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        traitview.chiffre1.Text = chiffre2h
                        traitview.chiffre2.Text = chiffre1b
                    Else
                        traitview.chiffre1.Text = chiffre1b
                        traitview.chiffre2.Text = chiffre2h
                    End If
                    traitview.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        traitview.chiffre1.Text = chiffre2h
                        traitview.chiffre2.Text = chiffre1b
                    Else
                        traitview.chiffre1.Text = chiffre1b
                        traitview.chiffre2.Text = chiffre2h
                    End If
                    traitview.signe1.Text = ":"
                End If
                ' Row 2 here pairs chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        traitview.chiffre3.Text = chiffre3d
                        traitview.chiffre4.Text = chiffre1g
                        traitview.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            traitview.chiffre3.Text = chiffre3d
                            traitview.chiffre4.Text = chiffre1g
                        Else
                            traitview.chiffre3.Text = chiffre1g
                            traitview.chiffre4.Text = chiffre3d
                        End If
                        traitview.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            traitview.chiffre3.Text = chiffre3d
                            traitview.chiffre4.Text = chiffre1g
                        Else
                            traitview.chiffre3.Text = chiffre1g
                            traitview.chiffre4.Text = chiffre3d
                        End If
                        traitview.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            traitview.chiffre3.Text = chiffre3d
                            traitview.chiffre4.Text = chiffre1g
                        Else
                            traitview.chiffre3.Text = chiffre1g
                            traitview.chiffre4.Text = chiffre3d
                        End If
                        traitview.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        traitview.chiffre5.Text = chiffre4h
                        traitview.chiffre6.Text = chiffre1b
                        traitview.signe3.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre4h > chiffre1b Then
                            traitview.chiffre5.Text = chiffre4h
                            traitview.chiffre6.Text = chiffre1b
                        Else
                            traitview.chiffre5.Text = chiffre1b
                            traitview.chiffre6.Text = chiffre4h
                        End If
                        traitview.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            traitview.chiffre5.Text = chiffre4h
                            traitview.chiffre6.Text = chiffre1b
                        Else
                            traitview.chiffre5.Text = chiffre1b
                            traitview.chiffre6.Text = chiffre4h
                        End If
                        traitview.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            traitview.chiffre5.Text = chiffre4h
                            traitview.chiffre6.Text = chiffre1b
                        Else
                            traitview.chiffre5.Text = chiffre1b
                            traitview.chiffre6.Text = chiffre4h
                        End If
                        traitview.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are slashed and their result boxes disabled.
                If trd3 = 0 Then
                    traitview.chiffre3.Text = "/"
                    traitview.chiffre4.Text = "/"
                    traitview.resultat2.Text = "/"
                    traitview.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    traitview.chiffre5.Text = "/"
                    traitview.chiffre6.Text = "/"
                    traitview.resultat3.Text = "/"
                    traitview.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    traitview.total.Text = "/"
                    traitview.total.Enabled = False
                End If
                ' The nombrechiffre labels follow the same per-row rule as in the other modes.
                If chiffremultiple = 1 Then
                    traitview.m1.Text = nombrechiffre & " x"
                    traitview.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        traitview.m3.Text = nombrechiffre & " x"
                        traitview.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        traitview.m5.Text = nombrechiffre & " x"
                        traitview.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If


        ' The counter advances only on drops that got through every check, because each rejection
        ' path has already left through Exit Sub.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle


        End If
        ' When no mode found an anchor in range, the tile goes back to triangle11_2's position. It
        ' stays enabled, since it was never disabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle11_5.Top = triangle11_2.Top
            triangle11_5.Left = triangle11_2.Left

        End If

    End Sub
End Class
