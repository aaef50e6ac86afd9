' Handles the mouse release on tile triangle15_2. A right click swaps it for triangle15_3; any
' other release tries to fit the tile against tiles already placed, and it either snaps into a
' slot or goes back to triangle15_1's position. Three anchors are tried in turn, stopping at the
' first that lies within 10 pixels: a placed tile 30 pixels to the left, one 30 pixels to the
' right, then one 53 pixels above. A placed tile is any named control in Panel1 whose Enabled is
' False. Before calling couleur_triangle and chiffrage, the code sets couleur1 and chiffre, and it
' reads their results from couleur and chiffred, chiffreg or chiffreb. After a snap, the remaining
' edges are checked against exactly aligned neighbours, and a calculseul window is filled with one
' operation per matched edge.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs for every mouse button on triangle15_2. Only the right button returns before the
    ''' placement logic. The shared flags, edge values and counter used below are fields outside
    ''' this method, so this handler must reset the ones it relies on before searching.
    ''' </summary>
    Private Sub triangle15_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle15_2.MouseUpEvent
        ' The right button (2) hides this tile and shows triangle15_3 on top in its place. The
        ' handler leaves here, so the placement tests below do not run for triangle15_2.
        If e.button = 2 Then
            triangle15_2.Visible = False
            triangle15_3.Visible = True
            triangle15_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A button value other than 1 or 2 leaves that
        ' flag as it was but still goes through all the placement tests below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags hold the outcome of this drop. trg1, trg2 and trg3 mark which anchor
        ' snapped the tile (left, right or above). trd and trh mark the two extra edges matched
        ' after that anchor. They start at 0 because they are shared fields that still hold the
        ' previous drop's values.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This tile's own edge numbers. chiffre1g is always paired with a tile on the left,
        ' chiffre1d with a tile on the right, and chiffre1h with a tile 53 pixels above. They are
        ' set here so every drop uses the same values whatever another handler left in them.
        chiffre1g = 4
        chiffre1d = 5
        chiffre1h = 4
        ' Attempt one looks for a placed tile on the left to hang this one on. Only odd suffixes
        ' _1, _3 and _5 of tiles 1 to 61 are candidates. Each name is looked up by scanning
        ' Panel1.Controls, so a name with no matching control is skipped without error.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate counts only if it is placed (Enabled False) and this tile
                        ' was dropped above socle1.Top minus one tile height. A drop lower than
                        ' that can never snap in any attempt, so it ends at the final send-home
                        ' step.
                        If ctrl.Enabled = False And triangle15_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the eight letters of "triangle", so
                            ' triangle15_1 gives couleur1 = "coul15_1d". The length 12 only caps
                            ' the suffix, which is at most four characters here. couleur is read
                            ' right after couleur_triangle() runs for that edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window requires the drop to be within 10 pixels in both
                            ' axes of the slot 30 pixels right of the candidate. Example:
                            ' candidate at Left 100, Top 200. A drop at Left 137, Top 195 gives
                            ' 137 - 130 = 7 and 195 - 200 = -5, both inside ±10, so the tile snaps
                            ' to Left 130, Top 200. A drop at Left 141 misses by 11.
                            If triangle15_2.Top - ctrl.Top <= 10 And triangle15_2.Top - ctrl.Top >= -10 And triangle15_2.Left - (ctrl.Left + 30) <= 10 And triangle15_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Facing the candidate's d edge, only couleur 2 or 4 is accepted.
                                ' Any other value sends the tile home and ends the handler, so no
                                ' window opens and the counter does not move.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage() works on the name just put in chiffre. Its
                                    ' result is taken from chiffred and kept in chiffre2d as the
                                    ' first operand of row one.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot is what lets the later neighbour
                                    ' and occupancy tests use plain equality on Left and Top.
                                    triangle15_2.Top = ctrl.Top
                                    triangle15_2.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, the same state every
                                    ' search here uses to recognise placed tiles. The loops keep
                                    ' running after a snap, so later candidates are compared with
                                    ' the snapped position.
                                    triangle15_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejection at the anchor stage only moves the tile.
                                    ' Throughout this handler, triangle15_1's position serves as
                                    ' the place a rejected tile returns to.
                                    triangle15_2.Top = triangle15_1.Top
                                    triangle15_2.Left = triangle15_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Once the left anchor is found, the right side is checked. A match is a placed odd tile
        ' whose Left is exactly 30 more and whose Top is equal; no ±10 window applies. An empty
        ' slot simply leaves trd1 at 0, which later blanks row two of the window.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's edge name is built the same way with a g ending,
                                ' e.g. triangle16_1 gives "coul16_1g". That edge must have couleur
                                ' 3 or 4.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle15_2.Left + 30 = ctrl2.Left And triangle15_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A colour mismatch with an aligned neighbour undoes the
                                        ' snap. The tile goes home, and Enabled returns to True so
                                        ' the searches no longer treat it as placed. The handler
                                        ' then ends before any window is created.
                                        triangle15_2.Top = triangle15_1.Top
                                        triangle15_2.Left = triangle15_1.Left
                                        triangle15_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This is the third edge for attempt one. It looks for a placed odd tile exactly 53 pixels
        ' higher (Top - 53) at the same Left, whose b edge must have couleur 1 or 4. Its number is
        ' kept in chiffre4b for row three.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle15_2.Top - 53 = ctrl3.Top And triangle15_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle15_2.Top = triangle15_1.Top
                                        triangle15_2.Left = triangle15_1.Left
                                        triangle15_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The occupancy check runs whether or not an anchor was found. If another placed even tile
        ' (_2, _4, _6) already sits at exactly this tile's Top and Left, the drop is cancelled and
        ' the tile goes home. The name test stops the tile from matching itself, since a snap has
        ' just disabled it.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle15_2.Top = ctrl4.Top And triangle15_2.Left = ctrl4.Left And ctrl4.Name <> "triangle15_2" Then
                                triangle15_2.Enabled = True
                                triangle15_2.Top = triangle15_1.Top
                                triangle15_2.Left = triangle15_1.Left
                                triangle15_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Only a snapped drop gets a calculation window. A new calculseul is created and shown on
        ' every such drop, then its rows are filled: row one always, and rows two and three only
        ' when their edge matched.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation chooses the sign for every row. Addition keeps the neighbour's number
            ' first: chiffre2d = 3 with chiffre1g = 4 reads 3 + 4.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the value that compares greater first, so the written
                ' difference is not negative. chiffre2d = 7 gives 7 - 4, and chiffre2d = 2 gives 4
                ' - 2. Equal values take the Else branch, which shows the same two numbers.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order is random. Rnd returns a value in [0, 1), so 2 *
                ' Rnd() + 1 lies in [1, 3), and Int gives 1 or 2. A result of 1 keeps the
                ' neighbour first; 2 swaps the operands. Randomize reseeds from the system timer
                ' before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction, so the value that
                ' compares greater is written as the dividend: 8 and 4 give 8 : 4 in either
                ' arrival order.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row two pairs the right neighbour's value chiffre3g with this tile's chiffre1d,
            ' using the same per-operation ordering as row one.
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
                    ' Each row makes its own random draw, so in one multiplication window the
                    ' three rows can come out in different operand orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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
            ' Row three pairs the upper tile's value chiffre4b with this tile's chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If
            ' An edge with no neighbour shows "/" in both operand boxes and in its result box.
            ' That result box is disabled, leaving only the present rows to be answered.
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
            ' The total box is blanked and disabled only when both extra rows are missing. One
            ' extra row is enough to keep it active.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each present row's m labels get nombrechiffre followed by
            ' " x", so nombrechiffre = 3 shows "3 x". The labels of missing rows are left as
            ' calculseul set them.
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
        ' Attempt two runs only when no tile on the left took this one. It looks for a placed odd
        ' tile to the right, with the drop within ±10 pixels of the slot 30 pixels left of it, and
        ' compares against that tile's g edge (couleur 3 or 4).
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle15_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: candidate at Left 160, Top 200. A drop at Left 125, Top
                                ' 204 gives 125 - 130 = -5 and 4, both inside the window, so the
                                ' tile snaps to Left 130, Top 200.
                                If triangle15_2.Top - ctrl.Top <= 10 And triangle15_2.Top - ctrl.Top >= -10 And triangle15_2.Left - (ctrl.Left - 30) <= 10 And triangle15_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle15_2.Top = ctrl.Top
                                        triangle15_2.Left = ctrl.Left - 30
                                        triangle15_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and nothing in
                                        ' this handler sets it back.
                                        gauche = 1
                                    Else
                                        triangle15_2.Top = triangle15_1.Top
                                        triangle15_2.Left = triangle15_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a right-hand anchor, the other side to check is the left. It needs a placed
            ' odd tile exactly 30 pixels to the left whose d edge has couleur 2 or 4; that tile's
            ' number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle15_2.Left - 30 = ctrl2.Left And triangle15_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle15_2.Top = triangle15_1.Top
                                            triangle15_2.Left = triangle15_1.Left
                                            triangle15_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same upper-tile check as in attempt one, recorded in trh2. chiffre4b can
            ' be shared because this attempt runs only when attempt one found no anchor and so
            ' never reached its own upper check.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle15_2.Top - 53 = ctrl3.Top And triangle15_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle15_2.Top = triangle15_1.Top
                                            triangle15_2.Left = triangle15_1.Left
                                            triangle15_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The occupancy check is repeated for attempt two. It runs even when trg2 is 0, when
            ' the tile has not been moved by this attempt.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_2.Top = ctrl4.Top And triangle15_2.Left = ctrl4.Left And ctrl4.Name <> "triangle15_2" Then
                                    triangle15_2.Enabled = True
                                    triangle15_2.Top = triangle15_1.Top
                                    triangle15_2.Left = triangle15_1.Left
                                    triangle15_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In attempt two's window, row one pairs the right anchor's chiffre2g with chiffre1d.
            ' Row two pairs the left neighbour's chiffre3d with chiffre1g, and row three pairs
            ' chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 9 against chiffre1d = 5 reads 9 - 5, while chiffre2g =
                    ' 1 reads 5 - 1.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If
                ' Row two is filled only when trd2 = 1. Otherwise the "/" blanking further down is
                ' the only thing written to those boxes.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                ' Row three uses the same upper-tile operands as in attempt one, gated by trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked by the same rules as in attempt one, tested on trd2 and
                ' trh2.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule as in attempt one, using attempt
                ' two's edge flags.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Attempt three runs only when neither side anchor worked. It looks for a placed odd tile
        ' above, with the drop within ±10 pixels of the slot 53 pixels below it, and matches that
        ' tile's b edge (couleur 1 or 4).
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle15_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: candidate at Top 100, Left 60. A drop at Top 160, Left
                                ' 58 gives 160 - 100 - 53 = 7 and 58 - 60 = -2, so the tile snaps
                                ' to Top 153, Left 60.
                                If triangle15_2.Top - ctrl.Top - 53 <= 10 And triangle15_2.Top - ctrl.Top - 53 >= -10 And triangle15_2.Left - ctrl.Left <= 10 And triangle15_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle15_2.Top = ctrl.Top + 53
                                        triangle15_2.Left = ctrl.Left
                                        triangle15_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle15_2.Top = triangle15_1.Top
                                        triangle15_2.Left = triangle15_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After an upper anchor, the two side edges are checked. The left neighbour comes
            ' first (d edge, couleur 2 or 4, trd3), then the right neighbour; both use exact
            ' 30-pixel offsets.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle15_2.Left - 30 = ctrl2.Left And triangle15_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle15_2.Top = triangle15_1.Top
                                            triangle15_2.Left = triangle15_1.Left
                                            triangle15_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right neighbour's g edge must have couleur 3 or 4, and its number is kept in
            ' chiffre4g for row three.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle15_2.Left + 30 = ctrl3.Left And triangle15_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle15_2.Top = triangle15_1.Top
                                            triangle15_2.Left = triangle15_1.Left
                                            triangle15_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The occupancy check is repeated for attempt three, with the same cancel-and-return
            ' behaviour.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_2.Top = ctrl4.Top And triangle15_2.Left = ctrl4.Left And ctrl4.Name <> "triangle15_2" Then
                                    triangle15_2.Enabled = True
                                    triangle15_2.Top = triangle15_1.Top
                                    triangle15_2.Left = triangle15_1.Left
                                    triangle15_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In attempt three's window, row one pairs the upper tile's chiffre2b with chiffre1h.
            ' Row two pairs the left neighbour's chiffre3d with chiffre1g, and row three pairs the
            ' right neighbour's chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' Example: chiffre3d = 6 against chiffre1g = 4 reads 6 - 4 for subtraction
                        ' and 6 : 4 for division.
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                ' Row three is filled only when the right neighbour matched (trh3 = 1).
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' The blanking rules are the same as in the other attempts, applied with trd3 and
                ' trh3.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                ' The multiplier labels follow the shared rule, gated by attempt three's edge
                ' flags.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' When no attempt found an anchor, the tile returns to triangle15_1's position. No snap
        ' set Enabled to False on this path, so the tile stays movable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle15_2.Top = triangle15_1.Top
            triangle15_2.Left = triangle15_1.Left
        End If
        ' Every rejection above exits before reaching this point, and at most one of trg1, trg2
        ' and trg3 can be 1. So each accepted drop raises compteurtriangle by exactly one, and
        ' compteur shows the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
