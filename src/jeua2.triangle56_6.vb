' Handles the release of a dragged triangle tile on the board. A right click swaps the tile for
' its counterpart triangle56_1. Any other release tests the drop against the disabled, already
' placed tiles in Panel1, trying three placements in order: just right of a tile, just left of
' one, then just below one. The first placement that fits within 10 pixels snaps the tile, and two
' exact-offset passes then look for further neighbours sharing an edge. Edge colours and numbers
' are exchanged with couleur_triangle and chiffrage through the shared fields couleur1, couleur,
' chiffre and chiffred/chiffreg/chiffreb. A rejected colour or an overlap returns the tile to
' triangle56_1's position; otherwise a calculseul window shows one to three operations on the
' paired edge numbers and the placed-tile counter grows.
Imports System.Math
Imports System.Drawing.Point
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on button release over triangle56_6. The flags trg1 to trh3 record which edges met a
    ''' neighbour, chiffre2x to chiffre4x hold the neighbours' edge numbers, and chiffre1g/d/h hold
    ''' this tile's own numbers. All of these are shared fields rather than locals, and they are
    ''' read later when the calculation window is filled.
    ''' </summary>
    Private Sub triangle56_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle56_6.MouseUpEvent
        ' One window per placement case: form3 for a drop right of a neighbour, form4 for one left
        ' of a neighbour, form5 for one below a neighbour. At most one is created per release,
        ' because trg1 and trg2 make the cases exclude each other.
        Dim form3, form4, form5 As calculseul
        ' Button 2 is the right button. The tile is swapped for triangle56_1 and the drop is not
        ' tested below.
        If e.button = 2 Then
            ' Hiding this tile and showing triangle56_1 in its place swaps the variant, and
            ' BringToFront keeps the shown one above the other board controls. No counter or
            ' window is touched on this path.
            triangle56_6.Visible = False
            triangle56_1.Visible = True
            triangle56_1.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only a left-button release ends the drag. Buttons other than the left and right ones
            ' fall through to the drop test with _mouseDown left as it was.
            _mouseDown = False
        End If
        ' All nine flags are zeroed on every release. They are shared fields, so without this the
        ' case selection below (trg1, then trg2, then trg3) would see matches left over from an
        ' earlier drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers on this tile's own three edges. g pairs with a neighbour's d edge, d with
        ' a neighbour's g edge, and h with a neighbour's b edge. For example, a left neighbour
        ' whose d edge reads 5 gives the pair 5 and 3.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1h = 4
        'séries sur le premier triangle en haut vertical vers le bas à gauche
        For a = 1 To 61
            ' Only odd-numbered tiles (suffix 1, 3 or 5) are candidate neighbours. The 61 by 3
            ' loops build 183 names, and Panel1.Controls is walked in full for each one.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A tile counts only if it is disabled, which is how a placed tile is
                        ' marked (see Enabled = False on snapping). This tile must also be dropped
                        ' higher than one tile height above the top of socle1.
                        If ctrl.Enabled = False And triangle56_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle" and keeps
                            ' the rest, so "triangle12_5" gives "12_5" and couleur1 becomes
                            ' "coul12_5d", the key for that tile's d edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call, because the colour value
                            ' tested next is read from couleur right after it.
                            couleur_triangle()
                            ' Snap test with a 10-pixel tolerance on both axes, centred on the
                            ' spot 30 px right of the neighbour. Example: neighbour at Left 100,
                            ' Top 200 and this tile at Left 137, Top 195 give 137 - 130 = 7 and
                            ' 195 - 200 = -5, both within ±10, so it matches.
                            If triangle56_6.Top - ctrl.Top <= 10 And triangle56_6.Top - ctrl.Top >= -10 And triangle56_6.Left - (ctrl.Left + 30) <= 10 And triangle56_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' In this pairing, colour codes 1 to 4 are all accepted; any other
                                ' value rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffred is read straight after chiffrage and copied to
                                    ' chiffre2d, so later chiffrage calls that reuse the same
                                    ' fields cannot change this pair.
                                    chiffre2d = chiffred
                                    ' Snapping sets the exact offset (neighbour Left + 30, same
                                    ' Top) that the exact-equality tests of the next two passes
                                    ' rely on. Disabling the tile marks it as placed.
                                    triangle56_6.Top = ctrl.Top
                                    triangle56_6.Left = ctrl.Left + 30
                                    triangle56_6.Enabled = False

                                    'deuxième sèrie vers la droite -30px en horizontal
                                    trg1 = 1
                                Else
                                    ' Rejected colour: the tile returns to triangle56_1's position
                                    ' and the handler ends with no window and no counter change.
                                    triangle56_6.Top = triangle56_1.Top
                                    triangle56_6.Left = triangle56_1.Left

                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbour, to the right. Only a tile exactly 30 px further right at the same Top
        ' counts, with no tolerance, because this tile has already been snapped.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle56_6.Left + 30 = ctrl2.Left And triangle56_6.Top = ctrl2.Top Then
                                    ' The neighbour's g edge must carry colour 2 or 4. Any other
                                    ' colour undoes the placement and re-enables the tile, so it
                                    ' is no longer counted as placed.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with this tile's d number,
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        'troisième série vers le bas supérieur + 53px
                                        trd1 = 1
                                    Else
                                        triangle56_6.Top = triangle56_1.Top
                                        triangle56_6.Left = triangle56_1.Left
                                        triangle56_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next

                Next

            Next

        End If
        ' Third neighbour, above, checked only after a right-of snap. A disabled tile exactly 53
        ' px higher with the same Left shares its b edge with this tile's h edge.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b" '"coul12_5d"
                                couleur_triangle()
                                If triangle56_6.Top - 53 = ctrl3.Top And triangle56_6.Left = ctrl3.Left Then
                                    ' Colour 3 or 4 accepts the b edge, and its number goes to
                                    ' chiffre4b to be paired with chiffre1h. Any other colour
                                    ' undoes the placement as in the pass above.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b" '"coul12_5d"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle56_6.Top = triangle56_1.Top
                                        triangle56_6.Left = triangle56_1.Left
                                        triangle56_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next

                Next

            Next

        End If
        ' Overlap check on even-numbered tiles (suffix 2, 4 or 6): if another placed one already
        ' sits exactly at this tile's position, the drop is undone. It runs after the neighbour
        ' passes and before any window opens, so a drop onto an occupied spot shows nothing and is
        ' not counted.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' The name test leaves out this tile itself, which is disabled after
                            ' snapping and would otherwise always match its own position.
                            If triangle56_6.Top = ctrl4.Top And triangle56_6.Left = ctrl4.Left And ctrl4.Name <> "triangle56_6" Then

                                triangle56_6.Enabled = True
                                triangle56_6.Top = triangle56_1.Top
                                triangle56_6.Left = triangle56_1.Left
                                triangle56_6.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' The window is shown first and its fields are written afterwards. Row 1 is always
            ' filled, row 2 only when trd1 is set, and row 3 only when trh1 is set.
            form3 = New calculseul
            form3.Show()

            ' Operation codes as written into signe1: 1 is "+", 2 is "-", 3 is "x" and 4 is ":".
            ' For addition the neighbour's number is shown first.
            If operation = 1 Then
                form3.chiffre1.Text = chiffre2d
                form3.chiffre2.Text = chiffre1g
                form3.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the operand that compares greater first. With chiffre2d = 5 and
                ' chiffre1g = 3 the row reads 5 - 3, and with chiffre2d = 2 it reads 3 - 2. On a
                ' tie, this tile's own number goes first.
                If chiffre2d > chiffre1g Then
                    form3.chiffre1.Text = chiffre2d
                    form3.chiffre2.Text = chiffre1g
                Else
                    form3.chiffre1.Text = chiffre1g
                    form3.chiffre2.Text = chiffre2d
                End If
                form3.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so 2 * Rnd + 1 lies
                ' in [1, 3) and Int gives 1 or 2, which picks which factor of the product is shown
                ' first.
                mul = Int(((2 * Rnd()) + 1))
                If mul = 1 Then
                    form3.chiffre1.Text = chiffre2d
                    form3.chiffre2.Text = chiffre1g
                Else
                    form3.chiffre1.Text = chiffre1g
                    form3.chiffre2.Text = chiffre2d
                End If
                form3.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division follows the same ordering as subtraction, with the greater operand
                ' shown before the ":".
                If chiffre2d > chiffre1g Then
                    form3.chiffre1.Text = chiffre2d
                    form3.chiffre2.Text = chiffre1g
                Else
                    form3.chiffre1.Text = chiffre1g
                    form3.chiffre2.Text = chiffre2d
                End If
                form3.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's g number with this tile's d number, using the same
            ' per-operation ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    form3.chiffre3.Text = chiffre3g
                    form3.chiffre4.Text = chiffre1d
                    form3.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        form3.chiffre3.Text = chiffre3g
                        form3.chiffre4.Text = chiffre1d
                    Else
                        form3.chiffre3.Text = chiffre1d
                        form3.chiffre4.Text = chiffre3g
                    End If
                    form3.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(((2 * Rnd()) + 1))
                    If mul = 1 Then
                        form3.chiffre3.Text = chiffre3g
                        form3.chiffre4.Text = chiffre1d
                    Else
                        form3.chiffre3.Text = chiffre1d
                        form3.chiffre4.Text = chiffre3g
                    End If
                    form3.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        form3.chiffre3.Text = chiffre3g
                        form3.chiffre4.Text = chiffre1d
                    Else
                        form3.chiffre3.Text = chiffre1d
                        form3.chiffre4.Text = chiffre3g
                    End If
                    form3.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's b number with this tile's h number.
            If trh1 = 1 Then
                If operation = 1 Then
                    form3.chiffre5.Text = chiffre4b
                    form3.chiffre6.Text = chiffre1h
                    form3.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        form3.chiffre5.Text = chiffre4b
                        form3.chiffre6.Text = chiffre1h
                    Else
                        form3.chiffre5.Text = chiffre1h
                        form3.chiffre6.Text = chiffre4b
                    End If
                    form3.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(((2 * Rnd()) + 1))
                    If mul = 1 Then
                        form3.chiffre5.Text = chiffre4b
                        form3.chiffre6.Text = chiffre1h
                    Else
                        form3.chiffre5.Text = chiffre1h
                        form3.chiffre6.Text = chiffre4b
                    End If
                    form3.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        form3.chiffre5.Text = chiffre4b
                        form3.chiffre6.Text = chiffre1h
                    Else
                        form3.chiffre5.Text = chiffre1h
                        form3.chiffre6.Text = chiffre4b
                    End If
                    form3.signe3.Text = ":"
                End If
            End If

            ' A row whose edge found no neighbour is filled with "/" and its result box is
            ' disabled, so no answer can be typed there.
            If trd1 = 0 Then
                form3.chiffre3.Text = "/"
                form3.chiffre4.Text = "/"
                form3.resultat2.Text = "/"
                form3.resultat2.Enabled = False
            End If
            If trh1 = 0 Then

                form3.chiffre5.Text = "/"
                form3.chiffre6.Text = "/"
                form3.resultat3.Text = "/"
                form3.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are empty, that is, when row 1
            ' is the sole operation.
            If trd1 = 0 And trh1 = 0 Then
                form3.total.Text = "/"
                form3.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x". Labels of rows marked "/" are left as they are.
            If chiffremultiple = 1 Then
                form3.m1.Text = nombrechiffre & " x"
                form3.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    form3.m3.Text = nombrechiffre & " x"
                    form3.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    form3.m5.Text = nombrechiffre & " x"
                    form3.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second placement case, tried only when no right-of snap happened: the tile is dropped
        ' just left of a placed tile.
        If trg1 = 0 Then

            'triangles horizontaux gauche
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle56_6.Top < socle1.Top - triangle1_1.Height Then
                                '"coul12_5g" haut vers gauche horizontal
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same 10-pixel tolerance, now centred on the spot 30 px left
                                ' of the neighbour. Example: neighbour at Left 100 and this tile
                                ' at Left 62 give 62 - 70 = -8, which is a match.
                                If triangle56_6.Top - ctrl.Top <= 10 And triangle56_6.Top - ctrl.Top >= -10 And triangle56_6.Left - (ctrl.Left - 30) <= 10 And triangle56_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Here the neighbour's g edge meets this tile's d edge, and
                                    ' only colours 2 or 4 are accepted, the same rule as for the g
                                    ' checks of the first case.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle56_6.Top = ctrl.Top

                                        triangle56_6.Left = ctrl.Left - 30
                                        triangle56_6.Enabled = False

                                        'deuxième sèrie vers la gauche -30px en horizontal
                                        trg2 = 1
                                        ' gauche is set to 1 only in this left-side case.
                                        gauche = 1
                                    Else
                                        triangle56_6.Top = triangle56_1.Top
                                        triangle56_6.Left = triangle56_1.Left

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Exact test for a tile 30 px further left. Its d edge meets
                                    ' this tile's g edge, and any colour from 1 to 4 passes.
                                    If triangle56_6.Left - 30 = ctrl2.Left And triangle56_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            'troisième série vers le bas supérieur + 53px
                                            trd2 = 1
                                        Else
                                            triangle56_6.Top = triangle56_1.Top
                                            triangle56_6.Left = triangle56_1.Left
                                            triangle56_6.Enabled = True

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
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' Upper neighbour, 53 px higher at the same Left. Its b number
                                    ' is stored in chiffre4b, the same field the first case uses.
                                    If triangle56_6.Top - 53 = ctrl3.Top And triangle56_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle56_6.Top = triangle56_1.Top
                                            triangle56_6.Left = triangle56_1.Left
                                            triangle56_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next

                    Next

                Next

            End If
            ' The same even-tile overlap check as in the first case, again run before the window
            ' is built.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle56_6.Top = ctrl4.Top And triangle56_6.Left = ctrl4.Left And ctrl4.Name <> "triangle56_6" Then

                                    triangle56_6.Enabled = True
                                    triangle56_6.Top = triangle56_1.Top
                                    triangle56_6.Left = triangle56_1.Left
                                    triangle56_6.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Window rows for the left case: row 1 is chiffre2g with chiffre1d, row 2 is chiffre3d
            ' with chiffre1g, and row 3 is chiffre4b with chiffre1h. Operand order per operation
            ' follows the same rules as form3.
            If trg2 = 1 Then
                form4 = New calculseul
                form4.Show()
                If operation = 1 Then
                    form4.chiffre1.Text = chiffre2g
                    form4.chiffre2.Text = chiffre1d
                    form4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        form4.chiffre1.Text = chiffre2g
                        form4.chiffre2.Text = chiffre1d
                    Else
                        form4.chiffre1.Text = chiffre1d
                        form4.chiffre2.Text = chiffre2g
                    End If
                    form4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(((2 * Rnd()) + 1))
                    If mul = 1 Then
                        form4.chiffre1.Text = chiffre2g
                        form4.chiffre2.Text = chiffre1d
                    Else
                        form4.chiffre1.Text = chiffre1d
                        form4.chiffre2.Text = chiffre2g
                    End If
                    form4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        form4.chiffre1.Text = chiffre2g
                        form4.chiffre2.Text = chiffre1d
                    Else
                        form4.chiffre1.Text = chiffre1d
                        form4.chiffre2.Text = chiffre2g
                    End If
                    form4.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        form4.chiffre3.Text = chiffre3d
                        form4.chiffre4.Text = chiffre1g
                        form4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form4.chiffre3.Text = chiffre3d
                            form4.chiffre4.Text = chiffre1g
                        Else
                            form4.chiffre3.Text = chiffre1g
                            form4.chiffre4.Text = chiffre3d
                        End If
                        form4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(((2 * Rnd()) + 1))
                        If mul = 1 Then
                            form4.chiffre3.Text = chiffre3d
                            form4.chiffre4.Text = chiffre1g
                        Else
                            form4.chiffre3.Text = chiffre1g
                            form4.chiffre4.Text = chiffre3d
                        End If
                        form4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form4.chiffre3.Text = chiffre3d
                            form4.chiffre4.Text = chiffre1g
                        Else
                            form4.chiffre3.Text = chiffre1g
                            form4.chiffre4.Text = chiffre3d
                        End If
                        form4.signe2.Text = ":"
                    End If

                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        form4.chiffre5.Text = chiffre4b
                        form4.chiffre6.Text = chiffre1h
                        form4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            form4.chiffre5.Text = chiffre4b
                            form4.chiffre6.Text = chiffre1h
                        Else
                            form4.chiffre5.Text = chiffre1h
                            form4.chiffre6.Text = chiffre4b
                        End If
                        form4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(((2 * Rnd()) + 1))
                        If mul = 1 Then
                            form4.chiffre5.Text = chiffre4b
                            form4.chiffre6.Text = chiffre1h
                        Else
                            form4.chiffre5.Text = chiffre1h
                            form4.chiffre6.Text = chiffre4b
                        End If
                        form4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            form4.chiffre5.Text = chiffre4b
                            form4.chiffre6.Text = chiffre1h
                        Else
                            form4.chiffre5.Text = chiffre1h
                            form4.chiffre6.Text = chiffre4b
                        End If
                        form4.signe3.Text = ":"
                    End If
                End If
                ' Empty rows and the total are marked "/" and disabled exactly as for form3.
                If trd2 = 0 Then
                    form4.chiffre3.Text = "/"
                    form4.chiffre4.Text = "/"
                    form4.resultat2.Text = "/"
                    form4.resultat2.Enabled = False
                End If
                If trh2 = 0 Then

                    form4.chiffre5.Text = "/"
                    form4.chiffre6.Text = "/"
                    form4.resultat3.Text = "/"
                    form4.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    form4.total.Text = "/"
                    form4.total.Enabled = False
                End If
                ' Operand prefixes depend on chiffremultiple, as for form3.
                If chiffremultiple = 1 Then
                    form4.m1.Text = nombrechiffre & " x"
                    form4.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        form4.m3.Text = nombrechiffre & " x"
                        form4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        form4.m5.Text = nombrechiffre & " x"
                        form4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'triangle passe bas 
        If trg1 = 0 And trg2 = 0 Then

            ' Third placement case, reached only when neither side snap matched: the tile is
            ' dropped just below a placed tile, so this tile's h edge meets the neighbour's b
            ' edge.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle56_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Tolerance test centred on the spot 53 px below the neighbour at
                                ' the same Left. Example: neighbour at Top 200 and this tile at
                                ' Top 258 give 258 - 200 - 53 = 5, within ±10, so it matches.
                                If triangle56_6.Top - ctrl.Top - 53 <= 10 And triangle56_6.Top - ctrl.Top - 53 >= -10 And triangle56_6.Left - ctrl.Left <= 10 And triangle56_6.Left - ctrl.Left >= -10 Then
                                    ' Only colours 3 or 4 accept a b edge, as in the
                                    ' upper-neighbour passes.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Top is set to exactly neighbour + 53, so the exact left
                                        ' and right tests that follow line up.
                                        triangle56_6.Top = ctrl.Top + 53
                                        triangle56_6.Left = ctrl.Left
                                        triangle56_6.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle56_6.Top = triangle56_1.Top
                                        triangle56_6.Left = triangle56_1.Left

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Left neighbour exactly 30 px away at the same Top. Its d
                                    ' edge meets this tile's g edge, and any colour from 1 to 4 is
                                    ' accepted.
                                    If triangle56_6.Left - 30 = ctrl2.Left And triangle56_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            triangle56_6.Top = triangle56_1.Top
                                            triangle56_6.Left = triangle56_1.Left
                                            triangle56_6.Enabled = True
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
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Right neighbour exactly 30 px away. Its g edge meets this
                                    ' tile's d edge and needs colour 2 or 4.
                                    If triangle56_6.Left + 30 = ctrl3.Left And triangle56_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle56_6.Top = triangle56_1.Top
                                            triangle56_6.Left = triangle56_1.Left
                                            triangle56_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap check again: a clash undoes the below-snap before form5 is created.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle56_6.Top = ctrl4.Top And triangle56_6.Left = ctrl4.Left And ctrl4.Name <> "triangle56_6" Then


                                    triangle56_6.Enabled = True
                                    triangle56_6.Top = triangle56_1.Top
                                    triangle56_6.Left = triangle56_1.Left
                                    triangle56_6.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Window rows for the below case: row 1 is chiffre2b with chiffre1h, row 2 is
            ' chiffre3d with chiffre1g, and row 3 is chiffre4g with chiffre1d.
            If trg3 = 1 Then
                form5 = New calculseul
                form5.Show()
                If operation = 1 Then
                    form5.chiffre1.Text = chiffre2b
                    form5.chiffre2.Text = chiffre1h
                    form5.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        form5.chiffre1.Text = chiffre2b
                        form5.chiffre2.Text = chiffre1h
                    Else
                        form5.chiffre1.Text = chiffre1h
                        form5.chiffre2.Text = chiffre2b
                    End If
                    form5.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(((2 * Rnd()) + 1))
                    If mul = 1 Then
                        form5.chiffre1.Text = chiffre2b
                        form5.chiffre2.Text = chiffre1h
                    Else
                        form5.chiffre1.Text = chiffre1h
                        form5.chiffre2.Text = chiffre2b
                    End If
                    form5.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        form5.chiffre1.Text = chiffre2b
                        form5.chiffre2.Text = chiffre1h
                    Else
                        form5.chiffre1.Text = chiffre1h
                        form5.chiffre2.Text = chiffre2b
                    End If
                    form5.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        form5.chiffre3.Text = chiffre3d
                        form5.chiffre4.Text = chiffre1g
                        form5.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form5.chiffre3.Text = chiffre3d
                            form5.chiffre4.Text = chiffre1g
                        Else
                            form5.chiffre3.Text = chiffre1g
                            form5.chiffre4.Text = chiffre3d
                        End If
                        form5.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(((2 * Rnd()) + 1))
                        If mul = 1 Then
                            form5.chiffre3.Text = chiffre3d
                            form5.chiffre4.Text = chiffre1g
                        Else
                            form5.chiffre3.Text = chiffre1g
                            form5.chiffre4.Text = chiffre3d
                        End If
                        form5.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form5.chiffre3.Text = chiffre3d
                            form5.chiffre4.Text = chiffre1g
                        Else
                            form5.chiffre3.Text = chiffre1g
                            form5.chiffre4.Text = chiffre3d
                        End If
                        form5.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        form5.chiffre5.Text = chiffre4g
                        form5.chiffre6.Text = chiffre1d
                        form5.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            form5.chiffre5.Text = chiffre4g
                            form5.chiffre6.Text = chiffre1d
                        Else
                            form5.chiffre5.Text = chiffre1d
                            form5.chiffre6.Text = chiffre4g
                        End If
                        form5.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(((2 * Rnd()) + 1))
                        If mul = 1 Then
                            form5.chiffre5.Text = chiffre4g
                            form5.chiffre6.Text = chiffre1d
                        Else
                            form5.chiffre5.Text = chiffre1d
                            form5.chiffre6.Text = chiffre4g
                        End If
                        form5.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            form5.chiffre5.Text = chiffre4g
                            form5.chiffre6.Text = chiffre1d
                        Else
                            form5.chiffre5.Text = chiffre1d
                            form5.chiffre6.Text = chiffre4g
                        End If
                        form5.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are marked "/" and disabled as in the other windows.
                If trd3 = 0 Then
                    form5.chiffre3.Text = "/"
                    form5.chiffre4.Text = "/"
                    form5.resultat2.Text = "/"
                    form5.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    form5.chiffre5.Text = "/"
                    form5.chiffre6.Text = "/"
                    form5.resultat3.Text = "/"
                    form5.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    form5.total.Text = "/"
                    form5.total.Enabled = False
                End If
                ' Operand prefixes follow chiffremultiple as for form3 and form4.
                If chiffremultiple = 1 Then
                    form5.m1.Text = nombrechiffre & " x"
                    form5.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        form5.m3.Text = nombrechiffre & " x"
                        form5.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        form5.m5.Text = nombrechiffre & " x"
                        form5.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No case snapped, so the tile goes back to triangle56_1's position. It was never
        ' disabled, so it stays free to drag.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle56_6.Top = triangle56_1.Top
            triangle56_6.Left = triangle56_1.Left

        End If
        ' A snap that passed every check counts one more placed tile, and compteur shows the
        ' running total held in compteurtriangle. Early exits never reach this point, so rejected
        ' drops are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle


        End If

    End Sub

End Class
