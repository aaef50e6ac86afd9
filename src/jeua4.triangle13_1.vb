' Handles the release of the draggable tile triangle13_1 on Panel1. It snaps the tile against
' tiles already placed, checks the colour codes of the sides that touch, and on success opens a
' calculseul window with sums built from the touching numbers. Three anchor positions are tried in
' order: right of a placed even-numbered tile, then left of one, then above one; each later search
' runs only when the earlier ones found nothing. State moves through form fields that are set just
' before calls to couleur_triangle and chiffrage and read just after them. A rejected drop returns
' the tile to triangle13_2's position and leaves the handler at once.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Every drop starts from cleared match flags, so nothing from an earlier drop affects the
    ''' pairing below. The order of the three anchor searches decides which side of a neighbour the
    ''' tile is treated as touching.
    ''' </summary>
    Private Sub triangle13_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle13_1.MouseUpEvent
        ' Each variable holds the window for one anchor kind. At most one of them is created per
        ' call, because the second search runs only when trg1 stayed 0, and the third only when
        ' trg1 and trg2 both stayed 0.
        Dim t1 As calculseul, t2 As calculseul, t3 As calculseul
        ' Button 2 swaps this tile for triangle13_2. Exit Sub follows, so the placement checks below
        ' do not run after a right-button release.
        If e.button = 2 Then
            triangle13_1.Visible = False
            triangle13_2.Visible = True
            triangle13_2.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears the drag flag, but the placement logic below runs for
        ' every button other than 2.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The suffix 1, 2 or 3 tells which anchor search set a flag: trg marks the anchor found,
        ' trd a side neighbour matched, trh a lower neighbour matched. The later branches test
        ' these for 0, so all of them must be cleared here.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own numbers for its left, right and bottom sides. Each is paired,
        ' in the window, with the number of whichever placed tile touches that side.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1b = 7
        ' Scans the names triangle1_2 through triangle61_6, taking only even second parts (2, 4,
        ' 6), which gives 183 names. Each name is compared against every control in Panel1.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed tiles (disabled ones) count as anchors, and only those whose
                        ' top lies more than one tile height above socle1's top. For example, with
                        ' socle1.Top = 500 and a tile height of 53, ctrl.Top must be below 447.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "coul12_4d", the name of the anchor's right
                            ' side. couleur_triangle is called with couleur1 holding it, and the
                            ' test below reads couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snaps when the tile lies within 10 pixels, in both axes, of the spot
                            ' 30 pixels right of the anchor. An anchor at Left 100, Top 200
                            ' accepts a drop at Left 135, Top 195, which is then moved to exactly
                            ' Left 130, Top 200.
                            If (triangle13_1.Top - ctrl.Top <= 10) And (triangle13_1.Top - ctrl.Top >= -10) And (triangle13_1.Left - (ctrl.Left + 30) <= 10) And (triangle13_1.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only codes 1 and 4 are accepted on this side. Any other code
                                ' sends the tile back to triangle13_2's position and ends the
                                ' handler, without counting the drop or opening a window.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage is called with chiffre naming the same side. Its
                                    ' chiffred result is kept as the number facing this tile's
                                    ' left side, for row one of the window.
                                    chiffre2d = chiffred
                                    triangle13_1.Top = ctrl.Top
                                    triangle13_1.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, the same state the scans
                                    ' look for in other tiles. This lets later drops use it as an
                                    ' anchor or neighbour.
                                    triangle13_1.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle13_1.Top = triangle13_2.Top
                                    triangle13_1.Left = triangle13_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The tile now sits exactly on the grid, so neighbours are found by exact equality instead
        ' of the 10-pixel window.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    ' Side names are built the same way as above, but with suffix g, because the
                    ' neighbour's left side is the one facing this tile.
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Looks for a placed even tile exactly 30 pixels to the right at
                                ' the same Top. A tile snapped to Left 130 looks for one at Left
                                ' 160.
                                If triangle13_1.Left + 30 = ctrl2.Left And triangle13_1.Top = ctrl2.Top Then
                                    ' The facing left side must have code 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' This number is paired with this tile's right number (9)
                                        ' in row two.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch on a second side undoes the whole placement.
                                        ' The tile goes back to triangle13_2's position and is
                                        ' re-enabled so it can be dragged again.
                                        triangle13_1.Top = triangle13_2.Top
                                        triangle13_1.Left = triangle13_2.Left
                                        triangle13_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Looks for a placed even tile exactly 53 pixels lower at the same Left. Its top side,
        ' suffix h, must have code 2 or 4. A tile at Top 200 needs a neighbour at Top 253.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle13_1.Top + 53 = ctrl3.Top And triangle13_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' This number is paired with this tile's bottom number (7)
                                        ' in row three.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle13_1.Top = triangle13_2.Top
                                        triangle13_1.Left = triangle13_2.Left
                                        triangle13_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Rejects the drop if a placed odd-numbered tile (_1, _3, _5) sits at exactly the same Top
        ' and Left. The name test keeps the tile from matching itself. This check runs whether or
        ' not an anchor was found.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Both coordinates must be equal. After a snap, the position compared
                            ' is the snapped one, not where the mouse left the tile.
                            If triangle13_1.Top = ctrl4.Top And triangle13_1.Left = ctrl4.Left And ctrl4.Name <> "triangle13_1" Then
                                triangle13_1.Enabled = True
                                triangle13_1.Top = triangle13_2.Top
                                triangle13_1.Left = triangle13_2.Left
                                triangle13_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Builds the window for an anchor on the left. Row one always comes from the anchor pair;
        ' rows two and three are filled only for the sides that matched.
        If trg1 = 1 Then
            ' A new window is created on every accepted drop of this branch.
            t1 = New calculseul
            t1.Show()
            ' operation picks the sign: 1 is addition, 2 subtraction, 3 multiplication, 4 division
            ' shown as ":".
            If operation = 1 Then
                t1.chiffre1.Text = chiffre2d
                t1.chiffre2.Text = chiffre1g
                t1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the operand that compares greater goes first, so 6 and 4 give
                ' "6 - 4" rather than "4 - 6".
                If chiffre2d > chiffre1g Then
                    t1.chiffre1.Text = chiffre2d
                    t1.chiffre2.Text = chiffre1g
                Else
                    t1.chiffre1.Text = chiffre1g
                    t1.chiffre2.Text = chiffre2d
                End If
                t1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Int(Rnd() * 2 + 1) yields 1 or 2, since Rnd
                ' returns a value in [0, 1), so the order of the factors is picked at random.
                Randomize()
                mul = Int((Rnd() * 2) + 1)
                If mul = 1 Then
                    t1.chiffre1.Text = chiffre2d
                    t1.chiffre2.Text = chiffre1g
                Else
                    t1.chiffre1.Text = chiffre1g
                    t1.chiffre2.Text = chiffre2d
                End If
                t1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the operand that compares greater first, so 8 and 2 give "8 :
                ' 2".
                If chiffre2d > chiffre1g Then
                    t1.chiffre1.Text = chiffre2d
                    t1.chiffre2.Text = chiffre1g
                Else
                    t1.chiffre1.Text = chiffre1g
                    t1.chiffre2.Text = chiffre2d
                End If
                t1.signe1.Text = ":"
            End If
            ' Row two pairs the right-hand neighbour's number with this tile's right number, using
            ' the same per-operation ordering.
            If trd1 = 1 Then
                If operation = 1 Then
                    t1.chiffre3.Text = chiffre3g
                    t1.chiffre4.Text = chiffre1d
                    t1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        t1.chiffre3.Text = chiffre3g
                        t1.chiffre4.Text = chiffre1d
                    Else
                        t1.chiffre3.Text = chiffre1d
                        t1.chiffre4.Text = chiffre3g
                    End If
                    t1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' The order is picked again independently for each row.
                    Randomize()
                    mul = Int((Rnd() * 2) + 1)
                    If mul = 1 Then
                        t1.chiffre3.Text = chiffre3g
                        t1.chiffre4.Text = chiffre1d
                    Else
                        t1.chiffre3.Text = chiffre1d
                        t1.chiffre4.Text = chiffre3g
                    End If
                    t1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        t1.chiffre3.Text = chiffre3g
                        t1.chiffre4.Text = chiffre1d
                    Else
                        t1.chiffre3.Text = chiffre1d
                        t1.chiffre4.Text = chiffre3g
                    End If
                    t1.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the lower neighbour's number with this tile's bottom number.
            If trh1 = 1 Then
                If operation = 1 Then
                    t1.chiffre5.Text = chiffre4h
                    t1.chiffre6.Text = chiffre1b
                    t1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        t1.chiffre5.Text = chiffre4h
                        t1.chiffre6.Text = chiffre1b
                    Else
                        t1.chiffre5.Text = chiffre1b
                        t1.chiffre6.Text = chiffre4h
                    End If
                    t1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((Rnd() * 2) + 1)
                    If mul = 1 Then
                        t1.chiffre5.Text = chiffre4h
                        t1.chiffre6.Text = chiffre1b
                    Else
                        t1.chiffre5.Text = chiffre1b
                        t1.chiffre6.Text = chiffre4h
                    End If
                    t1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        t1.chiffre5.Text = chiffre4h
                        t1.chiffre6.Text = chiffre1b
                    Else
                        t1.chiffre5.Text = chiffre1b
                        t1.chiffre6.Text = chiffre4h
                    End If
                    t1.signe3.Text = ":"
                End If
            End If
            ' A row with no matching side shows "/" in its operands and result, and its result box
            ' is disabled. Only matched rows keep an enabled result box.
            If trd1 = 0 Then
                t1.chiffre3.Text = "/"
                t1.chiffre4.Text = "/"
                t1.resultat2.Text = "/"
                t1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                t1.chiffre5.Text = "/"
                t1.chiffre6.Text = "/"
                t1.resultat3.Text = "/"
                t1.resultat3.Enabled = False
            End If
            ' When only the anchor row is filled, the total box is disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                t1.total.Text = "/"
                t1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x". Row one always qualifies, since an anchor was found.
            If chiffremultiple = 1 Then
                t1.m1.Text = nombrechiffre & " x"
                t1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    t1.m3.Text = nombrechiffre & " x"
                    t1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    t1.m5.Text = nombrechiffre & " x"
                    t1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second anchor search, reached only when no tile was found on the left. The same even
        ' tiles are tried, with the same height limit above socle1.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's left side (suffix g) is the one that faces this
                                ' tile here.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Uses the same 10-pixel window, now around ctrl.Left - 30. An
                                ' anchor at Left 100 accepts a drop at Left 65 and snaps it to
                                ' Left 70.
                                If (triangle13_1.Top - ctrl.Top <= 10) And (triangle13_1.Top - ctrl.Top >= -10) And (triangle13_1.Left - (ctrl.Left - 30) <= 10) And (triangle13_1.Left - (ctrl.Left - 30) >= -10) Then
                                    ' The facing left side must have code 3 or 4. Anything else
                                    ' returns the tile and ends the handler.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle13_1.Top = ctrl.Top
                                        triangle13_1.Left = ctrl.Left - 30
                                        triangle13_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only when this branch succeeds, and
                                        ' nothing in this handler sets it back to 0.
                                        gauche = 1
                                    Else
                                        triangle13_1.Top = triangle13_2.Top
                                        triangle13_1.Left = triangle13_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the anchor on the right, the side neighbour is looked for exactly 30 pixels to
            ' the left at the same Top.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' The neighbour's right side (suffix d) faces this tile.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle13_1.Left - 30 = ctrl2.Left And triangle13_1.Top = ctrl2.Top Then
                                        ' That side must have code 1 or 4. A mismatch undoes the
                                        ' placement and re-enables the tile.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle13_1.Top = triangle13_2.Top
                                            triangle13_1.Left = triangle13_2.Left
                                            triangle13_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower neighbour check matches the first branch: 53 pixels down, same Left, top
            ' side code 2 or 4.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle13_1.Top + 53 = ctrl3.Top And triangle13_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle13_1.Top = triangle13_2.Top
                                            triangle13_1.Left = triangle13_2.Left
                                            triangle13_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap rejection runs again on the position this branch may have snapped
            ' to.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_1.Top = ctrl4.Top And triangle13_1.Left = ctrl4.Left And ctrl4.Name <> "triangle13_1" Then
                                    triangle13_1.Enabled = True
                                    triangle13_1.Top = triangle13_2.Top
                                    triangle13_1.Left = triangle13_2.Left
                                    triangle13_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Builds the window for an anchor on the right. Row one pairs the anchor's left-side
            ' number with this tile's right number (9).
            If trg2 = 1 Then
                t2 = New calculseul
                t2.Show()
                If operation = 1 Then
                    t2.chiffre1.Text = chiffre2g
                    t2.chiffre2.Text = chiffre1d
                    t2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction and division put the operand that compares greater first, as in
                    ' the first window.
                    If chiffre2g > chiffre1d Then
                        t2.chiffre1.Text = chiffre2g
                        t2.chiffre2.Text = chiffre1d
                    Else
                        t2.chiffre1.Text = chiffre1d
                        t2.chiffre2.Text = chiffre2g
                    End If
                    t2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((Rnd() * 2) + 1)
                    If mul = 1 Then
                        t2.chiffre1.Text = chiffre2g
                        t2.chiffre2.Text = chiffre1d
                    Else
                        t2.chiffre1.Text = chiffre1d
                        t2.chiffre2.Text = chiffre2g
                    End If
                    t2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        t2.chiffre1.Text = chiffre2g
                        t2.chiffre2.Text = chiffre1d
                    Else
                        t2.chiffre1.Text = chiffre1d
                        t2.chiffre2.Text = chiffre2g
                    End If
                    t2.signe1.Text = ":"
                End If
                ' Row two pairs the left neighbour's number with this tile's left number (4).
                If trd2 = 1 Then
                    If operation = 1 Then
                        t2.chiffre3.Text = chiffre3d
                        t2.chiffre4.Text = chiffre1g
                        t2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            t2.chiffre3.Text = chiffre3d
                            t2.chiffre4.Text = chiffre1g
                        Else
                            t2.chiffre3.Text = chiffre1g
                            t2.chiffre4.Text = chiffre3d
                        End If
                        t2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((Rnd() * 2) + 1)
                        If mul = 1 Then
                            t2.chiffre3.Text = chiffre3d
                            t2.chiffre4.Text = chiffre1g
                        Else
                            t2.chiffre3.Text = chiffre1g
                            t2.chiffre4.Text = chiffre3d
                        End If
                        t2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            t2.chiffre3.Text = chiffre3d
                            t2.chiffre4.Text = chiffre1g
                        Else
                            t2.chiffre3.Text = chiffre1g
                            t2.chiffre4.Text = chiffre3d
                        End If
                        t2.signe2.Text = ":"
                    End If
                End If
                ' Row three is built exactly as in the first window.
                If trh2 = 1 Then
                    If operation = 1 Then
                        t2.chiffre5.Text = chiffre4h
                        t2.chiffre6.Text = chiffre1b
                        t2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            t2.chiffre5.Text = chiffre4h
                            t2.chiffre6.Text = chiffre1b
                        Else
                            t2.chiffre5.Text = chiffre1b
                            t2.chiffre6.Text = chiffre4h
                        End If
                        t2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((Rnd() * 2) + 1)
                        If mul = 1 Then
                            t2.chiffre5.Text = chiffre4h
                            t2.chiffre6.Text = chiffre1b
                        Else
                            t2.chiffre5.Text = chiffre1b
                            t2.chiffre6.Text = chiffre4h
                        End If
                        t2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            t2.chiffre5.Text = chiffre4h
                            t2.chiffre6.Text = chiffre1b
                        Else
                            t2.chiffre5.Text = chiffre1b
                            t2.chiffre6.Text = chiffre4h
                        End If
                        t2.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows, and the total when both are unmatched, are shown as "/" and
                ' disabled.
                If trd2 = 0 Then
                    t2.chiffre3.Text = "/"
                    t2.chiffre4.Text = "/"
                    t2.resultat2.Text = "/"
                    t2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    t2.chiffre5.Text = "/"
                    t2.chiffre6.Text = "/"
                    t2.resultat3.Text = "/"
                    t2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    t2.total.Text = "/"
                    t2.total.Enabled = False
                End If
                ' The nombrechiffre labels follow the same rule as the first window.
                If chiffremultiple = 1 Then
                    t2.m1.Text = nombrechiffre & " x"
                    t2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        t2.m3.Text = nombrechiffre & " x"
                        t2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        t2.m5.Text = nombrechiffre & " x"
                        t2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third anchor search, reached only when both side searches failed. The tile is tried
        ' directly above a placed even tile.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The height limit above socle1 applies here too, so a tile cannot be
                            ' stacked on one that has not been placed above the base.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's top side (suffix h) faces this tile. It must have
                                ' code 2 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The test uses Top - ctrl.Top + 53, which is the offset from the
                                ' spot 53 pixels above the anchor. An anchor at Top 200 accepts a
                                ' drop at Top 150 (150 - 200 + 53 = 3) and snaps it to Top 147;
                                ' Left must be within 10 pixels of the anchor's.
                                If (triangle13_1.Top - ctrl.Top + 53 <= 10) And (triangle13_1.Top - ctrl.Top + 53 >= -10) And (triangle13_1.Left - ctrl.Left <= 10) And (triangle13_1.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' After snapping, the tile sits 53 pixels above the
                                        ' anchor, the same vertical spacing used by the neighbour
                                        ' checks.
                                        triangle13_1.Top = ctrl.Top - 53
                                        triangle13_1.Left = ctrl.Left
                                        triangle13_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle13_1.Top = triangle13_2.Top
                                        triangle13_1.Left = triangle13_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The neighbour exactly 30 pixels to the left must offer its right side with code 1 or
            ' 4.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle13_1.Left - 30 = ctrl2.Left And triangle13_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle13_1.Top = triangle13_2.Top
                                            triangle13_1.Left = triangle13_2.Left
                                            triangle13_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The neighbour exactly 30 pixels to the right must offer its left side with code 3 or
            ' 4. A match on either side sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle13_1.Left + 30 = ctrl3.Left And triangle13_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle13_1.Top = triangle13_2.Top
                                            triangle13_1.Left = triangle13_2.Left
                                            triangle13_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap rejection runs once more, on the final position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_1.Top = ctrl4.Top And triangle13_1.Left = ctrl4.Left And ctrl4.Name <> "triangle13_1" Then
                                    triangle13_1.Enabled = True
                                    triangle13_1.Top = triangle13_2.Top
                                    triangle13_1.Left = triangle13_2.Left
                                    triangle13_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Builds the window for an anchor below. Row one pairs the anchor's top number with
            ' this tile's bottom number (7).
            If trg3 = 1 Then
                t3 = New calculseul
                t3.Show()
                If operation = 1 Then
                    t3.chiffre1.Text = chiffre2h
                    t3.chiffre2.Text = chiffre1b
                    t3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        t3.chiffre1.Text = chiffre2h
                        t3.chiffre2.Text = chiffre1b
                    Else
                        t3.chiffre1.Text = chiffre1b
                        t3.chiffre2.Text = chiffre2h
                    End If
                    t3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((Rnd() * 2) + 1)
                    If mul = 1 Then
                        t3.chiffre1.Text = chiffre2h
                        t3.chiffre2.Text = chiffre1b
                    Else
                        t3.chiffre1.Text = chiffre1b
                        t3.chiffre2.Text = chiffre2h
                    End If
                    t3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        t3.chiffre1.Text = chiffre2h
                        t3.chiffre2.Text = chiffre1b
                    Else
                        t3.chiffre1.Text = chiffre1b
                        t3.chiffre2.Text = chiffre2h
                    End If
                    t3.signe1.Text = ":"
                End If
                ' Row two, when trd3 is set, shows chiffre3d against this tile's left number, with
                ' the usual ordering for each operation.
                If trd3 = 1 Then
                    If operation = 1 Then
                        t3.chiffre3.Text = chiffre3d
                        t3.chiffre4.Text = chiffre1g
                        t3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            t3.chiffre3.Text = chiffre3d
                            t3.chiffre4.Text = chiffre1g
                        Else
                            t3.chiffre3.Text = chiffre1g
                            t3.chiffre4.Text = chiffre3d
                        End If
                        t3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((Rnd() * 2) + 1)
                        If mul = 1 Then
                            t3.chiffre3.Text = chiffre3d
                            t3.chiffre4.Text = chiffre1g
                        Else
                            t3.chiffre3.Text = chiffre1g
                            t3.chiffre4.Text = chiffre3d
                        End If
                        t3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            t3.chiffre3.Text = chiffre3d
                            t3.chiffre4.Text = chiffre1g
                        Else
                            t3.chiffre3.Text = chiffre1g
                            t3.chiffre4.Text = chiffre3d
                        End If
                        t3.signe2.Text = ":"
                    End If
                End If
                ' Row three is filled only when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        t3.chiffre5.Text = chiffre4h
                        t3.chiffre6.Text = chiffre1b
                        t3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            t3.chiffre5.Text = chiffre4h
                            t3.chiffre6.Text = chiffre1b
                        Else
                            t3.chiffre5.Text = chiffre1b
                            t3.chiffre6.Text = chiffre4h
                        End If
                        t3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((Rnd() * 2) + 1)
                        If mul = 1 Then
                            t3.chiffre5.Text = chiffre4h
                            t3.chiffre6.Text = chiffre1b
                        Else
                            t3.chiffre5.Text = chiffre1b
                            t3.chiffre6.Text = chiffre4h
                        End If
                        t3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            t3.chiffre5.Text = chiffre4h
                            t3.chiffre6.Text = chiffre1b
                        Else
                            t3.chiffre5.Text = chiffre1b
                            t3.chiffre6.Text = chiffre4h
                        End If
                        t3.signe3.Text = ":"
                    End If
                End If
                ' As in the other windows, absent rows are shown as "/" and disabled. When both
                ' are absent, the total is too.
                If trd3 = 0 Then
                    t3.chiffre3.Text = "/"
                    t3.chiffre4.Text = "/"
                    t3.resultat2.Text = "/"
                    t3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    t3.chiffre5.Text = "/"
                    t3.chiffre6.Text = "/"
                    t3.resultat3.Text = "/"
                    t3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    t3.total.Text = "/"
                    t3.total.Enabled = False
                End If
                ' The nombrechiffre labels follow the same rule as the other two windows.
                If chiffremultiple = 1 Then
                    t3.m1.Text = nombrechiffre & " x"
                    t3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        t3.m3.Text = nombrechiffre & " x"
                        t3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        t3.m5.Text = nombrechiffre & " x"
                        t3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' An accepted anchor counts the drop once, whichever search found it. The counter label
        ' then shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' A drop that touched no anchor goes back to triangle13_2's position. Enabled was not
        ' changed on this path, so the tile keeps its earlier state.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle13_1.Top = triangle13_2.Top
            triangle13_1.Left = triangle13_2.Left
        End If
    End Sub
End Class
