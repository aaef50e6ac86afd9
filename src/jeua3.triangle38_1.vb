' Handles the mouse release on the triangle38_1 tile of the jeua3 form. It tries to snap the
' dropped tile beside or above a placed (disabled) triangle tile in Panel1 and checks the colour
' codes on the edges it touches. It then either locks the tile in place or sends it back to
' triangle38_2's position. Three placement attempts run in order: right of an anchor tile, left of
' one, then above one, and each later attempt runs only if the earlier ones found no anchor.
' Colour and number lookups go through shared fields: couleur1 is set before couleur_triangle and
' couleur is read after it, and chiffre is set before chiffrage and chiffred, chiffreg or chiffreh
' is read after it, so each key must be set just before its call. On a successful placement a
' calculseul form opens with one to three operations built from the matched edge numbers and this
' tile's fixed numbers, and the shared placement counter goes up by one.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per button release. The tr* flags record, for each attempt, whether the anchor
    ''' (g), a side neighbour (d) and a lower neighbour (h) matched. Each rejection exit below
    ''' leaves the tile at triangle38_2's spot without opening a calculation or raising the counter.
    ''' </summary>
    Private Sub triangle38_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle38_1.MouseUpEvent
        ' A right-button release swaps in triangle38_2 instead of this tile. The placement checks
        ' below do not run.
        If e.button = 2 Then
            triangle38_1.Visible = False
            triangle38_2.Visible = True
            ' BringToFront puts triangle38_2 at the top of its container's z-order so overlapping
            ' tiles do not hide it.
            triangle38_2.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any other button value except 2 still runs the
        ' placement checks below but leaves the flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are shared fields, so they are reset on every release. Stale 1s from an
        ' earlier drop would otherwise open the calculation form or count a placement that did not
        ' happen on this drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed numbers for this tile. chiffre1g is paired with a neighbour's d value,
        ' chiffre1d with a neighbour's g value, and chiffre1b with a neighbour's h value in the
        ' calculation rows below.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1b = 8
        ' First attempt: find a placed tile that the drop lies just to the right of. Names with
        ' even suffixes 2, 4 and 6 are built for indexes 1 to 61, 183 names in all, and each name
        ' is looked up by scanning every control in Panel1.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                ' For example, a = 12 and b = 4 give triangle12_4. Controls whose names do not
                ' follow this pattern never match.
                triangle = ("triangle" & a) + ("_" & b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as placed. Only those whose Top lies above
                        ' socle1.Top minus one tile height can act as an anchor; the neighbour
                        ' scans further down skip this height test.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the 8-character prefix "triangle", so
                            ' triangle12_4 gives the key coul12_4d. couleur1 must be set before
                            ' couleur_triangle is called, because couleur is tested right after
                            ' the call.
                            couleur1 = ("coul" & Mid(triangle, 9, 12) + "d")
                            couleur_triangle()
                            ' Snap window: the drop must be within 10 px both ways of the spot 30
                            ' px right of the anchor. Example: an anchor at Left 200, Top 100 and
                            ' a drop at Left 238, Top 95 give 238 - 230 = 8 and 95 - 100 = -5.
                            ' Both are inside the window, so the tile snaps to Left 230, Top 100.
                            If triangle38_1.Top - ctrl.Top <= 10 And triangle38_1.Top - ctrl.Top >= -10 And triangle38_1.Left - (ctrl.Left + 30) <= 10 And triangle38_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d-edge colour code of 1 or 4 is accepted here. Code 4 passes
                                ' every edge test in this handler, while 1, 2 and 3 each pass only
                                ' one kind of edge.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre gets the same key so chiffrage can fill chiffred.
                                    ' The value is copied into chiffre2d at once, before another
                                    ' lookup can reuse the shared field.
                                    chiffre = ("coul" & Mid(triangle, 9, 12) + "d")
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle38_1.Top = ctrl.Top
                                    triangle38_1.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the same
                                    ' test the scans apply to other tiles. The scan does not stop
                                    ' here, so later anchors are compared with the snapped
                                    ' position.
                                    triangle38_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the tile back to where triangle38_2
                                    ' sits and ends the handler, so no counter update or
                                    ' calculation follows.
                                    triangle38_1.Top = triangle38_2.Top
                                    triangle38_1.Left = triangle38_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-side neighbour: a placed even-numbered tile exactly 30 px to the right on the same
        ' row must show a g-edge colour of 3 or 4. Its number goes to chiffre3g, and trd1 turns on
        ' the second calculation row. With no such tile trd1 stays 0 and the placement still
        ' stands.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = ("triangle" & c) + ("_" & d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The suffix is g here; for example, triangle15_6 gives coul15_6g.
                                couleur1 = ("coul" & Mid(triangle2, 9, 12) + "g")
                                couleur_triangle()
                                ' Exact equality is enough because the tile has just been snapped
                                ' onto the anchor's row, so its neighbours sit on exact 30 px
                                ' steps.
                                If triangle38_1.Left + 30 = ctrl2.Left And triangle38_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle2, 9, 12) + "g")
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here also re-enables the tile. This undoes
                                        ' the lock set in the anchor scan so the tile can be
                                        ' dragged again.
                                        triangle38_1.Top = triangle38_2.Top
                                        triangle38_1.Left = triangle38_2.Left
                                        triangle38_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Lower neighbour: a placed even-numbered tile exactly 53 px lower at the same Left must
        ' show an h-edge colour of 2 or 4. Its number goes to chiffre4h, and trh1 turns on the
        ' third calculation row.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = ("triangle" & f) + ("_" & g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = ("coul" & Mid(triangle3, 9, 12) + "h")
                                couleur_triangle()
                                If triangle38_1.Top + 53 = ctrl3.Top And triangle38_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle3, 9, 12) + "h")
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle38_1.Top = triangle38_2.Top
                                        triangle38_1.Left = triangle38_2.Left
                                        triangle38_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard, which runs whether or not an anchor was found. If a placed odd-numbered
        ' tile (suffix 1, 3 or 5) sits at exactly this tile's position, the drop is undone.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = ("triangle" & h) + ("_" & i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle38_1 has suffix 1 and is disabled after snapping, so it
                            ' would match itself without the name exclusion.
                            If triangle38_1.Top = ctrl4.Top And triangle38_1.Left = ctrl4.Left And ctrl4.Name <> "triangle38_1" Then
                                triangle38_1.Enabled = True
                                triangle38_1.Top = triangle38_2.Top
                                triangle38_1.Left = triangle38_2.Left
                                triangle38_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul form is created and shown on every accepted placement, and its fields
        ' are filled after Show. The first row always pairs the anchor's number chiffre2d with
        ' chiffre1g, and operation picks the sign and the operand order.
        If trg1 = 1 Then
            Dim calc As New calculseul
            calc.Show()
            ' Operation 1 is addition, with the anchor's number first.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = ("+")
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ("-")
            ElseIf operation = 3 Then
                ' Multiplication uses a random order. Rnd returns a value in [0, 1), so 2 * Rnd()
                ' + 1 lies in [1, 3) and Int gives 1 or 2. For example, Rnd 0.7 gives Int(2.4) = 2
                ' and the fixed number comes first. Randomize reseeds from the system timer on
                ' each call.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ("x")
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = (":")
            End If
            ' The second row pairs the right neighbour's chiffre3g with chiffre1d, using the same
            ' order rules per operation as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = ("+")
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ("-")
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ("x")
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b in the same way.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4h
                    calc.chiffre6.Text = chiffre1b
                    calc.signe3.Text = ("+")
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = ("-")
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = ("x")
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = (":")
                End If
            End If
            ' Rows without a matching neighbour are filled with "/" and their result box is
            ' disabled, so only rows that exist can be answered.
            If trd1 = 0 Then
                calc.chiffre3.Text = ("/")
                calc.chiffre4.Text = ("/")
                calc.resultat2.Text = ("/")
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = ("/")
                calc.chiffre6.Text = ("/")
                calc.resultat3.Text = ("/")
                calc.resultat3.Enabled = False
            End If
            ' When only the first row is present, the total box is also blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = ("/")
                calc.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the two operand labels of each used row get nombrechiffre
            ' followed by " x". Labels of unused rows are not touched here.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & (" x")
                calc.m2.Text = nombrechiffre & (" x")
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & (" x")
                    calc.m4.Text = nombrechiffre & (" x")
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & (" x")
                    calc.m6.Text = nombrechiffre & (" x")
                End If
            End If
        End If
        ' Second attempt, only when no right-side anchor was found: look for a placed tile that
        ' the drop lies just to the left of. That tile's g edge must show colour 3 or 4, and its
        ' number goes into chiffre2g.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = ("triangle" & a) + ("_" & b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12) + "g")
                                couleur_triangle()
                                ' Same 10 px window, now around the spot 30 px left of the anchor.
                                ' Example: an anchor at Left 200 and a drop at Left 175 give 175 -
                                ' 170 = 5, so the tile snaps to Left 170.
                                If triangle38_1.Top - ctrl.Top <= 10 And triangle38_1.Top - ctrl.Top >= -10 And triangle38_1.Left - (ctrl.Left - 30) <= 10 And triangle38_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) + "g")
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle38_1.Top = ctrl.Top
                                        triangle38_1.Left = ctrl.Left - 30
                                        triangle38_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and is never
                                        ' cleared in this handler.
                                        gauche = 1
                                    Else
                                        triangle38_1.Top = triangle38_2.Top
                                        triangle38_1.Left = triangle38_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-side neighbour: a placed tile exactly 30 px further left must show a d-edge
            ' colour of 1 or 4. Its number goes to chiffre3d for the second row.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = ("triangle" & c) + ("_" & d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) + "d")
                                    couleur_triangle()
                                    If triangle38_1.Left - 30 = ctrl2.Left And triangle38_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) + "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle38_1.Top = triangle38_2.Top
                                            triangle38_1.Left = triangle38_2.Left
                                            triangle38_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Lower neighbour check, the same as in the first attempt, but it sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle" & f) + ("_" & g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) + "h")
                                    couleur_triangle()
                                    If triangle38_1.Top + 53 = ctrl3.Top And triangle38_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12) + "h")
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle38_1.Top = triangle38_2.Top
                                            triangle38_1.Left = triangle38_2.Left
                                            triangle38_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard as before, repeated for this attempt's position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = ("triangle" & h) + ("_" & i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle38_1.Top = ctrl4.Top And triangle38_1.Left = ctrl4.Left And ctrl4.Name <> "triangle38_1" Then
                                    triangle38_1.Enabled = True
                                    triangle38_1.Top = triangle38_2.Top
                                    triangle38_1.Left = triangle38_2.Left
                                    triangle38_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' For a left-side placement, the first row pairs chiffre2g with chiffre1d and the
            ' second row pairs chiffre3d with chiffre1g. The third row and the "/" filling follow
            ' the first attempt.
            If trg2 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = ("+")
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = ("-")
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = ("x")
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = (":")
                End If
                ' Because trd2 was set only when a left neighbour matched, chiffre3d here is
                ' always the value read in this attempt.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = ("+")
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ("-")
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ("x")
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = (":")
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                        calc.signe3.Text = ("+")
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = ("-")
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = ("x")
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = (":")
                    End If
                End If
                ' Rows without a match are blanked with "/" and disabled, as in the first attempt.
                If trd2 = 0 Then
                    calc.chiffre3.Text = ("/")
                    calc.chiffre4.Text = ("/")
                    calc.resultat2.Text = ("/")
                    calc.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc.chiffre5.Text = ("/")
                    calc.chiffre6.Text = ("/")
                    calc.resultat3.Text = ("/")
                    calc.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc.total.Text = ("/")
                    calc.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & (" x")
                    calc.m2.Text = nombrechiffre & (" x")
                    If trd2 = 1 Then
                        calc.m3.Text = nombrechiffre & (" x")
                        calc.m4.Text = nombrechiffre & (" x")
                    End If
                    If trh2 = 1 Then
                        calc.m5.Text = nombrechiffre & (" x")
                        calc.m6.Text = nombrechiffre & (" x")
                    End If
                End If
            End If
        End If
        ' Third attempt, only when neither side attempt found an anchor: look for a placed tile
        ' that the drop lies just above. That tile's h edge must show colour 2 or 4, and its
        ' number goes into chiffre2h.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = ("triangle" & a) + ("_" & b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12) + "h")
                                couleur_triangle()
                                ' Here the target is 53 px above the anchor. Example: an anchor at
                                ' Top 300 and a drop at Top 250 give 250 - 300 + 53 = 3, which is
                                ' inside the window, so the tile snaps to Top 247 at the anchor's
                                ' Left.
                                If triangle38_1.Top - ctrl.Top + 53 <= 10 And triangle38_1.Top - ctrl.Top + 53 >= -10 And triangle38_1.Left - ctrl.Left <= 10 And triangle38_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) + "h")
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle38_1.Top = ctrl.Top - 53
                                        triangle38_1.Left = ctrl.Left
                                        triangle38_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle38_1.Top = triangle38_2.Top
                                        triangle38_1.Left = triangle38_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-side neighbour of the raised tile: a d-edge colour of 1 or 4 stores chiffre3d
            ' and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = ("triangle" & c) + ("_" & d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) + "d")
                                    couleur_triangle()
                                    If triangle38_1.Left - 30 = ctrl2.Left And triangle38_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) + "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle38_1.Top = triangle38_2.Top
                                            triangle38_1.Left = triangle38_2.Left
                                            triangle38_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-side neighbour of the raised tile: a g-edge colour of 3 or 4 stores chiffre3g
            ' and sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle" & f) + ("_" & g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) + "g")
                                    couleur_triangle()
                                    If triangle38_1.Left + 30 = ctrl3.Left And triangle38_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12) + "g")
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle38_1.Top = triangle38_2.Top
                                            triangle38_1.Left = triangle38_2.Left
                                            triangle38_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard runs once more, for the raised position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = ("triangle" & h) + ("_" & i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle38_1.Top = ctrl4.Top And triangle38_1.Left = ctrl4.Left And ctrl4.Name <> "triangle38_1" Then
                                    triangle38_1.Enabled = True
                                    triangle38_1.Top = triangle38_2.Top
                                    triangle38_1.Left = triangle38_2.Left
                                    triangle38_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' For a placement above an anchor, the first row pairs the lower anchor's chiffre2h
            ' with chiffre1b, and the second row pairs chiffre3d with chiffre1g. The order rules
            ' per operation match the other attempts.
            If trg3 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2h
                    calc.chiffre2.Text = chiffre1b
                    calc.signe1.Text = ("+")
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If
                    calc.signe1.Text = ("-")
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If
                    calc.signe1.Text = ("x")
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If
                    calc.signe1.Text = (":")
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = ("+")
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ("-")
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ("x")
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = (":")
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                        calc.signe3.Text = ("+")
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = ("-")
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = ("x")
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = (":")
                    End If
                End If
                ' Rows without a match get the same "/" filling as in the other attempts.
                If trd3 = 0 Then
                    calc.chiffre3.Text = ("/")
                    calc.chiffre4.Text = ("/")
                    calc.resultat2.Text = ("/")
                    calc.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc.chiffre5.Text = ("/")
                    calc.chiffre6.Text = ("/")
                    calc.resultat3.Text = ("/")
                    calc.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = ("/")
                    calc.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & (" x")
                    calc.m2.Text = nombrechiffre & (" x")
                    If trd3 = 1 Then
                        calc.m3.Text = nombrechiffre & (" x")
                        calc.m4.Text = nombrechiffre & (" x")
                    End If
                    If trh3 = 1 Then
                        calc.m5.Text = nombrechiffre & (" x")
                        calc.m6.Text = nombrechiffre & (" x")
                    End If
                End If
            End If
        End If
        ' The counter goes up by one only for a placement that passed every check, because
        ' rejections exit earlier. Assigning the number to compteur.Text relies on implicit
        ' conversion to a string.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No attempt found an anchor, so the tile returns to triangle38_2's position. No Exit Sub
        ' is needed because nothing follows.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle38_1.Top = triangle38_2.Top
            triangle38_1.Left = triangle38_2.Left
        End If
    End Sub
End Class
