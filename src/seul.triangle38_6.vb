' Handles the release of the draggable tile triangle38_6 on Panel1. It tries to attach the tile
' beside or below a tile that is already placed and whose facing edge value fits, then opens a
' calculseul window whose rows pair this tile's side numbers with its neighbours' edge numbers.
' The attempts run in a fixed order: first to the right of a placed tile, then to its left, then
' below it. A later attempt runs only when no earlier one set its flag. Each attempt snaps the
' tile, checks the two other neighbours by exact coordinates, rejects overlaps and fills the
' window from the operation, chiffremultiple and nombrechiffre fields. Any rejection sends the
' tile back to triangle38_1's position and ends the handler.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle38_6. Only e.button 2 and 1 get their own
    ''' branches. Any other button value skips both and goes straight to the drop test with
    ''' _mouseDown unchanged.
    ''' </summary>
    Private Sub triangle38_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle38_6.MouseUpEvent
        ' At most one of these windows is created per release, because the trg1, trg2 and trg3
        ' tests below make the three placement attempts exclusive.
        Dim calcul1, calcul2, calcul3 As calculseul
        ' The right button swaps this tile for triangle38_1, and the drop test below does not run
        ' afterwards.
        If e.button = 2 Then
            ' The tile is hidden before triangle38_1 is shown and brought to the front, so the
            ' replacement ends up on top of the other Panel1 controls.
            Me.triangle38_6.Visible = False
            Me.triangle38_1.Visible = True
            Me.triangle38_1.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not declared in this handler, so they keep their values from the
        ' previous release. Clearing all nine here is what lets the later trg1 = 0 and trg2 = 0
        ' tests choose a fresh attempt. The digit names the attempt: trg marks a snapped anchor,
        ' trd a filled second row and trh a filled third row.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this tile's own numbers for its g, d and h sides. Each calcul row pairs one of
        ' them with the facing edge number of a neighbour; for example, an anchor's d edge is
        ' paired with chiffre1g.
        chiffre1g = 9
        chiffre1d = 8
        chiffre1h = 4
        ' First attempt. It builds every name from triangle1_1 to triangle61_5 with the odd
        ' suffixes 1, 3 and 5, which is 183 names, and looks each one up among Panel1's controls.
        ' A name with no matching control simply finds nothing.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as placed, because this handler disables a
                        ' tile when it snaps it. The height test allows attachment only above
                        ' socle1; for example, with socle1.Top 500 and a tile height of 50, only a
                        ' Top below 450 qualifies.
                        If ctrl.Enabled = False And triangle38_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight characters of "triangle", so
                            ' triangle12_3 gives the key coul12_3d. couleur_triangle must run
                            ' after couleur1 is set, because couleur is read right after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a tolerance snap: the drop point must lie within 10 pixels
                            ' on both axes, inclusive, of the spot 30 pixels right of the placed
                            ' tile at the same Top. Example: ctrl at Left 100, Top 200 and a drop
                            ' at Left 137, Top 195 give offsets 7 and -5, so the tile snaps to
                            ' Left 130, Top 200.
                            If (triangle38_6.Top - ctrl.Top <= 10 And triangle38_6.Top - ctrl.Top >= -10) And (triangle38_6.Left - (ctrl.Left + 30) <= 10 And triangle38_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' A d edge accepts 1 or 4 here. Any other value on a tile within
                                ' reach rejects the drop at once, even if a tile later in the scan
                                ' would have accepted it.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre must hold the key before chiffrage is called,
                                    ' because chiffred is read straight after the call.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the neighbour
                                    ' checks below use plain equality instead of the 10 pixel
                                    ' tolerance.
                                    triangle38_6.Top = ctrl.Top
                                    triangle38_6.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, which is the same mark
                                    ' this handler looks for on other tiles.
                                    triangle38_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a rejection the tile returns to triangle38_1's position
                                    ' and the handler ends. No window opens and compteurtriangle
                                    ' is not incremented.
                                    triangle38_6.Top = triangle38_1.Top
                                    triangle38_6.Left = triangle38_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second row of the first attempt. A placed tile exactly 30 pixels to the right at the
        ' same Top has its g edge paired with this tile's d side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' There is no tolerance here: equality holds only because the snap
                                ' above set Left and Top exactly.
                                If triangle38_6.Left + 30 = ctrl2.Left And triangle38_6.Top = ctrl2.Top Then
                                    ' A g edge accepts 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap has already disabled the tile, so it is
                                        ' re-enabled as it goes back. Otherwise it would stay
                                        ' marked as placed at triangle38_1's spot.
                                        triangle38_6.Top = triangle38_1.Top
                                        triangle38_6.Left = triangle38_1.Left
                                        triangle38_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third row of the first attempt. A placed tile whose Top is 53 pixels less, at the same
        ' Left, has its b edge paired with this tile's h side.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: with this tile at Top 253, only a control at Top 200
                                ' with the same Left qualifies. A b edge accepts 3 or 4.
                                If triangle38_6.Top - 53 = ctrl3.Top And triangle38_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle38_6.Top = triangle38_1.Top
                                        triangle38_6.Left = triangle38_1.Left
                                        triangle38_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over the even suffixes 2, 4 and 6. A disabled control other than this tile
        ' at exactly the same Left and Top means the spot is taken, so the tile is re-enabled,
        ' returned and the handler ends. The check also runs when trg1 is 0, while the tile is
        ' still at its drop point.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle38_6.Top = ctrl4.Top And triangle38_6.Left = ctrl4.Left And ctrl4.Name <> "triangle38_6" Then
                                triangle38_6.Enabled = True
                                triangle38_6.Top = triangle38_1.Top
                                triangle38_6.Left = triangle38_1.Left
                                triangle38_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' A window opens only when the tile snapped. Its first row always pairs the anchor's d
        ' edge with chiffre1g. Timer2 and valide are set every time any of the three windows
        ' opens.
        If trg1 = 1 Then
            calcul1 = New calculseul
            calcul1.Show()
            Timer2.Enabled = True
            valide.Text = 1
            ' operation chooses the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. Any other
            ' value writes no text into this row.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first as compared by >. For example,
                ' chiffre2d 3 and chiffre1g 9 give 9 - 3. Equal values take the else branch, which
                ' puts this tile's number first.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so Int(2 * Rnd() +
                ' 1) is 1 or 2 with about equal chance, and it picks which factor is written
                ' first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction. For example, chiffre2d
                ' 8 and chiffre1g 2 are written as 8 : 2.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right neighbour matched. It pairs that neighbour's g
            ' edge with chiffre1d under the same sign rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger-first ordering as in row 1. With chiffre3g 4 and chiffre1d 8 the row
                    ' reads 8 - 4.
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each multiplication row draws its own mul, so rows of one window can have
                    ' different factor orders.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when the upper neighbour matched. It pairs that neighbour's b
            ' edge with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre4b 6 and chiffre1h 4 the row reads 6 - 4. On a tie, chiffre1h is
                    ' written first.
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If
            ' A missing neighbour turns its row into "/" placeholders and disables its result box,
            ' so only matched rows can be answered.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If

            ' The same placeholders apply to row 3 when no upper neighbour matched.
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both optional rows are absent, leaving row 1 as
            ' the whole exercise.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand label gets a prefix; for example,
            ' nombrechiffre 3 makes each label read "3 x". Labels of absent rows are left
            ' unchanged.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, tried only when the first found no anchor. The tile goes 30 pixels left
        ' of a placed tile, whose g edge faces this tile's d side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle38_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same 10 pixel tolerance, now around ctrl.Left - 30. Example:
                                ' ctrl at Left 100, Top 200 and a drop at Left 62, Top 208 give
                                ' offsets -8 and 8, so the tile snaps to Left 70, Top 200.
                                If (triangle38_6.Top - ctrl.Top <= 10 And triangle38_6.Top - ctrl.Top >= -10) And (triangle38_6.Left - (ctrl.Left - 30) <= 10 And triangle38_6.Left - (ctrl.Left - 30) >= -10) Then
                                    ' A g edge accepts 2 or 4. A mismatch returns the tile and
                                    ' ends the handler before any later scan.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle38_6.Top = ctrl.Top
                                        triangle38_6.Left = ctrl.Left - 30
                                        triangle38_6.Enabled = False
                                        ' The tile is now disabled, so every rejection from here
                                        ' on re-enables it. gauche is set only on this path.
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle38_6.Top = triangle38_1.Top
                                        triangle38_6.Left = triangle38_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 2 of this attempt looks the other way. A placed tile exactly 30 pixels to the
            ' left has its d edge, 1 or 4, paired with this tile's g side.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: with this tile snapped to Left 70, only a control
                                    ' at Left 40 and the same Top qualifies.
                                    If triangle38_6.Left - 30 = ctrl2.Left And triangle38_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle38_6.Top = triangle38_1.Top
                                            triangle38_6.Left = triangle38_1.Left
                                            triangle38_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Row 3 uses the same upper-neighbour test as the first attempt and writes the same
            ' chiffre4b field. Only one attempt runs per release, so they never clash.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' The upper neighbour must sit exactly 53 pixels higher at the
                                    ' same Left. Its b edge accepts 3 or 4.
                                    If triangle38_6.Top - 53 = ctrl3.Top And triangle38_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle38_6.Top = triangle38_1.Top
                                            triangle38_6.Left = triangle38_1.Left
                                            triangle38_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap test. When trg2 is 0 the tile is still where it was dropped, and a
            ' placed tile at that exact spot also sends it back.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle38_6.Top = ctrl4.Top And triangle38_6.Left = ctrl4.Left And ctrl4.Name <> "triangle38_6" Then
                                    triangle38_6.Enabled = True
                                    triangle38_6.Top = triangle38_1.Top
                                    triangle38_6.Left = triangle38_1.Left
                                    triangle38_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for the second attempt. Row 1 pairs the right-hand anchor's g edge with
            ' chiffre1d, row 2 the left neighbour's d edge with chiffre1g, and row 3 the upper
            ' neighbour's b edge with chiffre1h.
            If trg2 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = 1
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Equal values take the else branch, which writes chiffre1d first. With
                    ' chiffre2g 7 and chiffre1d 2 the row reads 7 - 2.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' As in the first window, mul picks one of the two factor orders after a fresh
                    ' reseed.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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

                ' Row 2 is filled only if the left neighbour matched, which trd2 records.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' With chiffre3d 5 and chiffre1g 9 the row reads 9 - 5.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Row 3 pairs chiffre4b with chiffre1h, as in the first window.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Rows that found no neighbour get placeholders and disabled boxes by the same
                ' rules as the first window.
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

                ' The total is disabled only if neither optional row was filled.
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' The prefixes follow the same rule as in the first window: m1 and m2 always, m3
                ' to m6 only for filled rows.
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
        ' Third attempt, only when neither side attempt found an anchor. The tile goes 53 pixels
        ' below a placed tile whose b edge, 3 or 4, faces this tile's h side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle38_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The tolerance is measured around ctrl.Top + 53. Example: ctrl at
                                ' Top 200, Left 100 and a drop at Top 260, Left 95 give offsets 7
                                ' and -5, so the tile snaps to Top 253, Left 100.
                                If (triangle38_6.Top - ctrl.Top - 53 <= 10 And triangle38_6.Top - ctrl.Top - 53 >= -10) And (triangle38_6.Left - ctrl.Left <= 10 And triangle38_6.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle38_6.Top = ctrl.Top + 53
                                        triangle38_6.Left = ctrl.Left
                                        triangle38_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle38_6.Top = triangle38_1.Top
                                        triangle38_6.Left = triangle38_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 2 here is the left neighbour, exactly 30 pixels less, whose d edge pairs with
            ' chiffre1g. It writes chiffre3d, the same field the second attempt uses.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle38_6.Left - 30 = ctrl2.Left And triangle38_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle38_6.Top = triangle38_1.Top
                                            triangle38_6.Left = triangle38_1.Left
                                            triangle38_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Row 3 here is not an upper neighbour but the right one, 30 pixels more at the same
            ' Top. Its g edge, 2 or 4, pairs with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Example: with the tile snapped to Left 100, only a control
                                    ' at Left 130 and the same Top qualifies.
                                    If triangle38_6.Left + 30 = ctrl3.Left And triangle38_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle38_6.Top = triangle38_1.Top
                                            triangle38_6.Left = triangle38_1.Left
                                            triangle38_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap test runs again, whether or not trg3 was set.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle38_6.Top = ctrl4.Top And triangle38_6.Left = ctrl4.Left And ctrl4.Name <> "triangle38_6" Then
                                    triangle38_6.Enabled = True
                                    triangle38_6.Top = triangle38_1.Top
                                    triangle38_6.Left = triangle38_1.Left
                                    triangle38_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for the third attempt. Row 1 pairs the upper anchor's b edge with chiffre1h,
            ' row 2 chiffre3d with chiffre1g, and row 3 chiffre4g with chiffre1d.
            If trg3 = 1 Then
                calcul3 = New calculseul
                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = 1

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2b 2 and chiffre1h 4 the row reads 4 - 2.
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
                    mul = Int(2 * Rnd() + 1)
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

                ' Row 2 is filled only if the left neighbour matched.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Row 3 is filled only if the right neighbour matched.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' Larger first again. With chiffre4g 9 and chiffre1d 8 the row reads 9 -
                        ' 8.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Unmatched rows get "/" placeholders and disabled result boxes, as in the other
                ' two windows.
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

                ' With no side neighbours at all, only row 1 and no total remain.
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                ' The prefix rule matches the other windows: m1 and m2 always, the others only for
                ' rows that were filled.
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

        ' No attempt attached the tile, so it goes back to triangle38_1's position. Enabled was
        ' never cleared on this path, so nothing else needs to be undone.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle38_6.Top = triangle38_1.Top
            triangle38_6.Left = triangle38_1.Left
        End If
        ' At most one attempt can set its flag, so each successful release adds exactly one to
        ' compteurtriangle, and the new value is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
