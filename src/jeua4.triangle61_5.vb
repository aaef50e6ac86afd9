' Handles the mouse release on the tile control triangle61_5. A right click swaps it for
' triangle61_6. Any other release checks the tile against tiles already fixed in Panel1, then
' either locks it next to one of them or sends it back to the spot where triangle61_2 sits. Three
' placements are tried in a fixed order: to the right of a fixed tile, to its left, then above it.
' Each placement then looks for more touching tiles, keeping its state in the form-level flags
' trg, trd and trh and in the chiffre fields, which it fills through couleur1, couleur_triangle,
' chiffre and chiffrage. A kept placement opens a calculseul form with up to three arithmetic rows
' that pair this tile's edge numbers with those of its neighbours, and it raises the
' compteurtriangle count shown in compteur.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle61_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle61_5.MouseUpEvent
        ' Button codes follow the VB convention: 1 is left, 2 is right. A right click hides this
        ' tile and shows triangle61_6 on top, and the placement code below does not run for
        ' triangle61_5.
        If e.button = 2 Then
            triangle61_5.Visible = False
            triangle61_6.Visible = True
            triangle61_6.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only button 1 clears _mouseDown. Button 2 has already left the handler above, and
            ' any other button code still runs the whole placement logic below with _mouseDown
            ' unchanged.
            _mouseDown = False
        End If
        ' All nine flags are cleared on every release because the later sections use them to
        ' choose which placement phase runs and which rows of the calculation form are filled. A
        ' flag left at 1 from an earlier release would skip the second and third phases or show
        ' stale rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own numbers for its left (g), right (d) and bottom (b) edges. The
        ' pairing below bears this out: chiffre1g meets a neighbour on the left, chiffre1d meets
        ' one 30 px to the right, and chiffre1b meets one 53 px lower. Each number is paired with
        ' the touching edge number of a neighbour.
        chiffre1g = 6
        chiffre1d = 5
        chiffre1b = 1
        ' Phase 1 tries to lock the tile just to the right of a fixed tile. It builds every name
        ' from triangle1_2 to triangle61_6 with the suffixes 2, 4 and 6, which gives 183 names.
        ' Each name is found by a full pass over Panel1.Controls, so a name with no control behind
        ' it simply matches nothing.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as anchors, since disabling is how this
                        ' handler marks a tile as fixed. The anchor's top must also lie above
                        ' socle1.Top minus one tile height. For example, with socle1.Top = 500 and
                        ' a tile height of 60, only anchors with Top < 440 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_4" gives "coul12_4d". The trailing letter picks which
                            ' edge of the neighbour is looked up: d here, g and h in the other
                            ' checks.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call, and couleur is read right
                            ' after it. The three statements must stay in this order for the test
                            ' below to see the code for this neighbour.
                            couleur_triangle()
                            ' This is a ±10 px window around the spot 30 px to the right of the
                            ' anchor. With the anchor at Left 100, Top 200 and the tile at Left
                            ' 125, Top 207, the differences are -5 and 7, so the tile matches. At
                            ' Left 145 the difference is 15 and the tile does not match.
                            If triangle61_5.Top - ctrl.Top <= 10 And triangle61_5.Top - ctrl.Top >= -10 And triangle61_5.Left - (ctrl.Left + 30) <= 10 And triangle61_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 3 or 4 on the anchor's right edge accept the tile.
                                ' Any other code inside the window sends the tile home and ends
                                ' the handler, so no form opens and the counter is not raised.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' As with couleur_triangle, chiffre must be set before
                                    ' chiffrage is called, and chiffred is read straight after it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is set exactly onto the anchor's grid, because the
                                    ' neighbour checks that follow use exact equality with no
                                    ' tolerance. If a second fixed tile also falls in the window
                                    ' later in the scan, the tile is snapped again and chiffre2d
                                    ' is overwritten, so the last match in scan order wins.
                                    triangle61_5.Top = ctrl.Top
                                    triangle61_5.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as fixed for the scans. Each
                                    ' rejection path after this point sets Enabled back to True so
                                    ' the tile is no longer counted as fixed.
                                    triangle61_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection in the first step only moves the tile back to
                                    ' where triangle61_2 sits. Enabled is not touched, because
                                    ' this path is reached before the tile has been disabled for
                                    ' this anchor.
                                    triangle61_5.Top = triangle61_2.Top
                                    triangle61_5.Left = triangle61_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The second step looks for a fixed tile that sits exactly 30 px to the right of the tile
        ' just snapped, at the same Top. The tile's right edge (chiffre1d) will be paired with
        ' that neighbour's left edge.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's key uses g, its left edge, which is the
                                ' edge that touches this tile's right edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle61_5.Left + 30 = ctrl2.Left And triangle61_5.Top = ctrl2.Top Then
                                    ' Only codes 2 or 4 accept the right-hand neighbour. Any other
                                    ' code undoes the whole placement: the tile goes home, is
                                    ' enabled again, and no form is shown.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 decides whether row 2 of the calculation form is
                                        ' filled with chiffre3g and chiffre1d or blanked with "/".
                                        trd1 = 1
                                    Else
                                        triangle61_5.Top = triangle61_2.Top
                                        triangle61_5.Left = triangle61_2.Left
                                        triangle61_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The third step looks for a fixed tile exactly 53 px below the snapped tile at the same
        ' Left. Its h edge is paired with this tile's bottom number chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle61_5.Top + 53 = ctrl3.Top And triangle61_5.Left = ctrl3.Left Then
                                    ' Any code from 1 to 4 accepts the lower neighbour. A code
                                    ' outside that range, such as 0, undoes the placement in the
                                    ' same way as the other rejections.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle61_5.Top = triangle61_2.Top
                                        triangle61_5.Left = triangle61_2.Left
                                        triangle61_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This overlap check scans the odd-suffix names (_1, _3, _5). It runs whether or not phase
        ' 1 placed the tile. If the tile sits exactly on a disabled tile of that set, the tile is
        ' sent home and the handler ends before any form opens.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes the tile itself. triangle61_5 has an odd
                            ' suffix and is disabled once placed, so without this test it would
                            ' always match its own position and be rejected.
                            If triangle61_5.Top = ctrl4.Top And triangle61_5.Left = ctrl4.Left And ctrl4.Name <> "triangle61_5" Then
                                ' Enabled is restored before the move, so a tile rejected here is
                                ' not left marked as fixed.
                                triangle61_5.Enabled = True
                                triangle61_5.Top = triangle61_2.Top
                                triangle61_5.Left = triangle61_2.Left
                                triangle61_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul form is created and shown on each successful phase-1 placement. Its
        ' labels are filled after Show, row by row.
        If trg1 = 1 Then
            Dim validationg As New calculseul
            validationg.Show()
            ' operation selects the sign shared by all three rows: 1 gives "+", 2 gives "-", 3
            ' gives "x" and 4 gives ":". Any other value leaves the sign and number labels of the
            ' row untouched.
            If operation = 1 Then
                validationg.chiffre1.Text = chiffre2d
                validationg.chiffre2.Text = chiffre1g
                validationg.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division the larger value goes first. With chiffre2d = 2 and
                ' chiffre1g = 6 the row reads 6 - 2, and with chiffre2d = 9 it reads 9 - 6. Equal
                ' values take the Else branch, which gives the same text either way.
                If chiffre2d > chiffre1g Then
                    validationg.chiffre1.Text = chiffre2d
                    validationg.chiffre2.Text = chiffre1g
                Else
                    validationg.chiffre1.Text = chiffre1g
                    validationg.chiffre2.Text = chiffre2d
                End If
                validationg.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. For example, Rnd = 0.7 gives 2.4, which gives 2, so the order is swapped.
                ' This only decides which factor of the product is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    validationg.chiffre1.Text = chiffre2d
                    validationg.chiffre2.Text = chiffre1g
                Else
                    validationg.chiffre1.Text = chiffre1g
                    validationg.chiffre2.Text = chiffre2d
                End If
                validationg.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    validationg.chiffre1.Text = chiffre2d
                    validationg.chiffre2.Text = chiffre1g
                Else
                    validationg.chiffre1.Text = chiffre1g
                    validationg.chiffre2.Text = chiffre2d
                End If
                validationg.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour was accepted. Otherwise the "/"
            ' block further down blanks it.
            If trd1 = 1 Then
                If operation = 1 Then
                    validationg.chiffre3.Text = chiffre3g
                    validationg.chiffre4.Text = chiffre1d
                    validationg.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        validationg.chiffre3.Text = chiffre3g
                        validationg.chiffre4.Text = chiffre1d
                    Else
                        validationg.chiffre3.Text = chiffre1d
                        validationg.chiffre4.Text = chiffre3g
                    End If
                    validationg.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        validationg.chiffre3.Text = chiffre3g
                        validationg.chiffre4.Text = chiffre1d
                    Else
                        validationg.chiffre3.Text = chiffre1d
                        validationg.chiffre4.Text = chiffre3g
                    End If
                    validationg.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        validationg.chiffre3.Text = chiffre3g
                        validationg.chiffre4.Text = chiffre1d
                    Else
                        validationg.chiffre3.Text = chiffre1d
                        validationg.chiffre4.Text = chiffre3g
                    End If
                    validationg.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's chiffre4h with this tile's bottom number
            ' chiffre1b, using the same ordering rules as rows 1 and 2.
            If trh1 = 1 Then
                If operation = 1 Then
                    validationg.chiffre5.Text = chiffre4h
                    validationg.chiffre6.Text = chiffre1b
                    validationg.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        validationg.chiffre5.Text = chiffre4h
                        validationg.chiffre6.Text = chiffre1b
                    Else
                        validationg.chiffre5.Text = chiffre1b
                        validationg.chiffre6.Text = chiffre4h
                    End If
                    validationg.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        validationg.chiffre5.Text = chiffre4h
                        validationg.chiffre6.Text = chiffre1b
                    Else
                        validationg.chiffre5.Text = chiffre1b
                        validationg.chiffre6.Text = chiffre4h
                    End If
                    validationg.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        validationg.chiffre5.Text = chiffre4h
                        validationg.chiffre6.Text = chiffre1b
                    Else
                        validationg.chiffre5.Text = chiffre1b
                        validationg.chiffre6.Text = chiffre4h
                    End If
                    validationg.signe3.Text = ":"
                End If
            End If
            ' A row with no matching neighbour shows "/" in both operands and in its result, and
            ' the result box is disabled so nothing can be entered for it.
            If trd1 = 0 Then
                validationg.chiffre3.Text = "/"
                validationg.chiffre4.Text = "/"
                validationg.resultat2.Text = "/"
                validationg.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                validationg.chiffre5.Text = "/"
                validationg.chiffre6.Text = "/"
                validationg.resultat3.Text = "/"
                validationg.resultat3.Enabled = False
            End If
            ' The total box is blanked only when rows 2 and 3 are both missing. With a single
            ' neighbour row still present, the total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                validationg.total.Text = "/"
                validationg.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's m labels get the nombrechiffre prefix
            ' followed by " x". Rows 2 and 3 get the prefix only if their neighbour was found, so
            ' blanked rows keep their labels.
            If chiffremultiple = 1 Then
                validationg.m1.Text = nombrechiffre & " x"
                validationg.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    validationg.m3.Text = nombrechiffre & " x"
                    validationg.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    validationg.m5.Text = nombrechiffre & " x"
                    validationg.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Phase 2 runs only when phase 1 placed nothing. It tries to lock the tile just to the
        ' left of a fixed tile. The tile's right number chiffre1d now meets that tile's left (g)
        ' edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This window is centred 30 px to the left of the anchor. With the
                                ' anchor at Left 100, the tile matches when its Left is between 60
                                ' and 80, and it is then set to exactly 70.
                                If triangle61_5.Top - ctrl.Top <= 10 And triangle61_5.Top - ctrl.Top >= -10 And triangle61_5.Left - (ctrl.Left - 30) <= 10 And triangle61_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Only codes 2 or 4 on the anchor's left edge accept the tile.
                                    ' Any other code inside the window sends it home and ends the
                                    ' handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle61_5.Top = ctrl.Top
                                        triangle61_5.Left = ctrl.Left - 30
                                        triangle61_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch. It is not
                                        ' cleared with the other flags at the top of the handler.
                                        gauche = 1
                                    Else
                                        triangle61_5.Top = triangle61_2.Top
                                        triangle61_5.Left = triangle61_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the tile now to the left of the anchor, the second step looks for a fixed tile
            ' exactly 30 px further left. Its right (d) edge is paired with this tile's left
            ' number chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle61_5.Left - 30 = ctrl2.Left And triangle61_5.Top = ctrl2.Top Then
                                        ' Codes 3 or 4 accept the left-hand neighbour. Any other
                                        ' code re-enables the tile, sends it home and ends the
                                        ' handler.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle61_5.Top = triangle61_2.Top
                                            triangle61_5.Left = triangle61_2.Left
                                            triangle61_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same 53 px lower-neighbour check as in phase 1, but its result goes into
            ' trh2 so that phase 2's form reads its own flag.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle61_5.Top + 53 = ctrl3.Top And triangle61_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle61_5.Top = triangle61_2.Top
                                            triangle61_5.Left = triangle61_2.Left
                                            triangle61_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap check as after phase 1. It runs even when phase 2 placed
            ' nothing, before phase 3 is tried.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_5.Top = ctrl4.Top And triangle61_5.Left = ctrl4.Left And ctrl4.Name <> "triangle61_5" Then
                                    triangle61_5.Enabled = True
                                    triangle61_5.Top = triangle61_2.Top
                                    triangle61_5.Left = triangle61_2.Left
                                    triangle61_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 of this form pairs the anchor's left number chiffre2g with this tile's right
            ' number chiffre1d, which is the opposite of phase 1.
            If trg2 = 1 Then
                Dim validationg As New calculseul
                validationg.Show()
                If operation = 1 Then
                    validationg.chiffre1.Text = chiffre2g
                    validationg.chiffre2.Text = chiffre1d
                    validationg.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        validationg.chiffre1.Text = chiffre2g
                        validationg.chiffre2.Text = chiffre1d
                    Else
                        validationg.chiffre1.Text = chiffre1d
                        validationg.chiffre2.Text = chiffre2g
                    End If
                    validationg.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        validationg.chiffre1.Text = chiffre2g
                        validationg.chiffre2.Text = chiffre1d
                    Else
                        validationg.chiffre1.Text = chiffre1d
                        validationg.chiffre2.Text = chiffre2g
                    End If
                    validationg.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        validationg.chiffre1.Text = chiffre2g
                        validationg.chiffre2.Text = chiffre1d
                    Else
                        validationg.chiffre1.Text = chiffre1d
                        validationg.chiffre2.Text = chiffre2g
                    End If
                    validationg.signe1.Text = ":"
                End If
                ' Row 2 pairs the left-hand neighbour's right number chiffre3d with this tile's
                ' left number chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        validationg.chiffre3.Text = chiffre3d
                        validationg.chiffre4.Text = chiffre1g
                        validationg.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            validationg.chiffre3.Text = chiffre3d
                            validationg.chiffre4.Text = chiffre1g
                        Else
                            validationg.chiffre3.Text = chiffre1g
                            validationg.chiffre4.Text = chiffre3d
                        End If
                        validationg.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            validationg.chiffre3.Text = chiffre3d
                            validationg.chiffre4.Text = chiffre1g
                        Else
                            validationg.chiffre3.Text = chiffre1g
                            validationg.chiffre4.Text = chiffre3d
                        End If
                        validationg.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            validationg.chiffre3.Text = chiffre3d
                            validationg.chiffre4.Text = chiffre1g
                        Else
                            validationg.chiffre3.Text = chiffre1g
                            validationg.chiffre4.Text = chiffre3d
                        End If
                        validationg.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is built exactly as in phase 1, from chiffre4h and chiffre1b, and is gated
                ' by trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        validationg.chiffre5.Text = chiffre4h
                        validationg.chiffre6.Text = chiffre1b
                        validationg.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            validationg.chiffre5.Text = chiffre4h
                            validationg.chiffre6.Text = chiffre1b
                        Else
                            validationg.chiffre5.Text = chiffre1b
                            validationg.chiffre6.Text = chiffre4h
                        End If
                        validationg.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            validationg.chiffre5.Text = chiffre4h
                            validationg.chiffre6.Text = chiffre1b
                        Else
                            validationg.chiffre5.Text = chiffre1b
                            validationg.chiffre6.Text = chiffre4h
                        End If
                        validationg.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            validationg.chiffre5.Text = chiffre4h
                            validationg.chiffre6.Text = chiffre1b
                        Else
                            validationg.chiffre5.Text = chiffre1b
                            validationg.chiffre6.Text = chiffre4h
                        End If
                        validationg.signe3.Text = ":"
                    End If
                End If
                ' Rows for neighbours that were not found are blanked with "/", and the total is
                ' disabled only when both extra rows are missing.
                If trd2 = 0 Then
                    validationg.chiffre3.Text = "/"
                    validationg.chiffre4.Text = "/"
                    validationg.resultat2.Text = "/"
                    validationg.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    validationg.chiffre5.Text = "/"
                    validationg.chiffre6.Text = "/"
                    validationg.resultat3.Text = "/"
                    validationg.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    validationg.total.Text = "/"
                    validationg.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    validationg.m1.Text = nombrechiffre & " x"
                    validationg.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        validationg.m3.Text = nombrechiffre & " x"
                        validationg.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        validationg.m5.Text = nombrechiffre & " x"
                        validationg.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Phase 3 runs only when neither side placement succeeded. It tries to lock the tile
        ' directly above a fixed tile, so this tile's bottom meets the anchor's h edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The test adds 53 to the vertical difference, which centres the
                                ' window 53 px above the anchor. With the anchor at Top 300, the
                                ' tile matches for Top 237 to 257 and is then set to exactly 247.
                                If triangle61_5.Top - ctrl.Top + 53 <= 10 And triangle61_5.Top - ctrl.Top + 53 >= -10 And triangle61_5.Left - ctrl.Left <= 10 And triangle61_5.Left - ctrl.Left >= -10 Then
                                    ' Any code from 1 to 4 accepts the anchor. A code outside that
                                    ' range sends the tile home without re-enabling it, because it
                                    ' has not been disabled yet for this anchor.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The tile is placed exactly one 53 px step above the
                                        ' anchor, with the same Left, so the exact side checks
                                        ' that follow can match.
                                        triangle61_5.Top = ctrl.Top - 53
                                        triangle61_5.Left = ctrl.Left
                                        triangle61_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle61_5.Top = triangle61_2.Top
                                        triangle61_5.Left = triangle61_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second step looks for a fixed tile exactly 30 px to the left of the raised tile.
            ' Its d edge must carry code 3 or 4, and it sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle61_5.Left - 30 = ctrl2.Left And triangle61_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle61_5.Top = triangle61_2.Top
                                            triangle61_5.Left = triangle61_2.Left
                                            triangle61_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Next, the step looks for a fixed tile exactly 30 px to the right, whose g edge must
            ' carry code 2 or 4. Any other code undoes the placement as in the other steps.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle61_5.Left + 30 = ctrl3.Left And triangle61_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle61_5.Top = triangle61_2.Top
                                            triangle61_5.Left = triangle61_2.Left
                                            triangle61_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the final overlap check against the odd-suffix tiles. Like the earlier two,
            ' it can reject a placement that the neighbour checks had already accepted.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_5.Top = ctrl4.Top And triangle61_5.Left = ctrl4.Left And ctrl4.Name <> "triangle61_5" Then
                                    triangle61_5.Enabled = True
                                    triangle61_5.Top = triangle61_2.Top
                                    triangle61_5.Left = triangle61_2.Left
                                    triangle61_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the anchor's h number chiffre2h with this tile's bottom number
            ' chiffre1b, ordered by the same operation rules as the other forms.
            If trg3 = 1 Then
                Dim validationg As New calculseul
                validationg.Show()
                If operation = 1 Then
                    validationg.chiffre1.Text = chiffre2h
                    validationg.chiffre2.Text = chiffre1b
                    validationg.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        validationg.chiffre1.Text = chiffre2h
                        validationg.chiffre2.Text = chiffre1b
                    Else
                        validationg.chiffre1.Text = chiffre1b
                        validationg.chiffre2.Text = chiffre2h
                    End If
                    validationg.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        validationg.chiffre1.Text = chiffre2h
                        validationg.chiffre2.Text = chiffre1b
                    Else
                        validationg.chiffre1.Text = chiffre1b
                        validationg.chiffre2.Text = chiffre2h
                    End If
                    validationg.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        validationg.chiffre1.Text = chiffre2h
                        validationg.chiffre2.Text = chiffre1b
                    Else
                        validationg.chiffre1.Text = chiffre1b
                        validationg.chiffre2.Text = chiffre2h
                    End If
                    validationg.signe1.Text = ":"
                End If
                ' Row 2 pairs chiffre3d with this tile's left number chiffre1g and is gated by
                ' trd3.
                If trd3 = 1 Then
                    If operation = 1 Then
                        validationg.chiffre3.Text = chiffre3d
                        validationg.chiffre4.Text = chiffre1g
                        validationg.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            validationg.chiffre3.Text = chiffre3d
                            validationg.chiffre4.Text = chiffre1g
                        Else
                            validationg.chiffre3.Text = chiffre1g
                            validationg.chiffre4.Text = chiffre3d
                        End If
                        validationg.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            validationg.chiffre3.Text = chiffre3d
                            validationg.chiffre4.Text = chiffre1g
                        Else
                            validationg.chiffre3.Text = chiffre1g
                            validationg.chiffre4.Text = chiffre3d
                        End If
                        validationg.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            validationg.chiffre3.Text = chiffre3d
                            validationg.chiffre4.Text = chiffre1g
                        Else
                            validationg.chiffre3.Text = chiffre1g
                            validationg.chiffre4.Text = chiffre3d
                        End If
                        validationg.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        validationg.chiffre5.Text = chiffre4h
                        validationg.chiffre6.Text = chiffre1b
                        validationg.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            validationg.chiffre5.Text = chiffre4h
                            validationg.chiffre6.Text = chiffre1b
                        Else
                            validationg.chiffre5.Text = chiffre1b
                            validationg.chiffre6.Text = chiffre4h
                        End If
                        validationg.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            validationg.chiffre5.Text = chiffre4h
                            validationg.chiffre6.Text = chiffre1b
                        Else
                            validationg.chiffre5.Text = chiffre1b
                            validationg.chiffre6.Text = chiffre4h
                        End If
                        validationg.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            validationg.chiffre5.Text = chiffre4h
                            validationg.chiffre6.Text = chiffre1b
                        Else
                            validationg.chiffre5.Text = chiffre1b
                            validationg.chiffre6.Text = chiffre4h
                        End If
                        validationg.signe3.Text = ":"
                    End If
                End If
                ' The blanking rules match the other two phases: a missing row gets "/" and a
                ' disabled result, and the total is disabled only when rows 2 and 3 are both
                ' missing.
                If trd3 = 0 Then
                    validationg.chiffre3.Text = "/"
                    validationg.chiffre4.Text = "/"
                    validationg.resultat2.Text = "/"
                    validationg.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    validationg.chiffre5.Text = "/"
                    validationg.chiffre6.Text = "/"
                    validationg.resultat3.Text = "/"
                    validationg.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    validationg.total.Text = "/"
                    validationg.total.Enabled = False
                End If
                ' The nombrechiffre prefix is applied to row 1 always, and to rows 2 and 3 only
                ' when their flags are set.
                If chiffremultiple = 1 Then
                    validationg.m1.Text = nombrechiffre & " x"
                    validationg.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        validationg.m3.Text = nombrechiffre & " x"
                        validationg.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        validationg.m5.Text = nombrechiffre & " x"
                        validationg.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The count is raised once per release that reached this point with a placement, whichever
        ' phase made it. Any rejection has already left the handler, so rejected drops never
        ' count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no phase matched, the tile was never disabled on this release, so only its position
        ' needs to be reset to triangle61_2's spot.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle61_5.Top = triangle61_2.Top
            triangle61_5.Left = triangle61_2.Left
        End If
    End Sub
End Class
