' Handles the release of the draggable triangle tile triangle46_4, which carries the numbers 6, 2
' and 3 on its left, right and vertical edges. On release it tries three ways to join a triangle
' already placed in Panel1, in this order: to the right of one, to the left of one, then below
' one, each with a 10-pixel snap tolerance. Edge colours are checked through couleur_triangle and
' edge numbers are read through chiffrage, both fed through shared form fields. A successful join
' opens a calculseul form holding one to three exercises built from the touching numbers, and a
' rejected drop sends the tile back to triangle46_1's position.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per button release over the tile, and all of its working state lives in form
    ''' fields: the trg/trd/trh flags for each attempt, the chiffre* edge numbers, and the colour
    ''' and number lookups. Each attempt scans the names triangle1_1 to triangle61_5 with odd
    ''' suffixes, and only disabled controls count as placed. Any rejection moves the tile back and
    ''' leaves through Exit Sub, so no form opens and the counter is not raised. At most one attempt
    ''' can succeed, because the second and third run only when the earlier ones set no flag.
    ''' </summary>
    Private Sub triangle46_4_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle46_4.MouseUpEvent
        ' A right click hides this tile and brings triangle46_5 to the front. The handler leaves
        ' here, so the placement checks below do not run after a right release.
        If e.button = 2 Then 'si clic droit
            triangle46_4.Visible = False
            triangle46_5.Visible = True
            triangle46_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears the drag state. Any other button except right falls through
        ' and still runs the placement checks below.
        If e.button = 1 Then _mouseDown = False
        ' All nine flags start at zero on each release. The blocks below read them to decide which
        ' exercise rows to build and whether the tile counts as placed.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The tile's own edge numbers: 6 is paired with a neighbour's right edge, 2 with a
        ' neighbour's left edge, and 3 with the bottom edge of the triangle above it or below it.
        chiffre1g = 6
        chiffre1d = 2
        chiffre1h = 3

        '6x2x3
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                ' First attempt: place the tile just right of a placed triangle. A name is built
                ' for every a from 1 to 61 and every b in 1, 3 and 5, so a=12, b=3 gives
                ' triangle12_3. Each name is compared against every control in Panel1, and a name
                ' with no matching control simply finds nothing.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate must be disabled, which is how a placed tile is marked in
                        ' these scans. The drop must also sit higher than socle1's top by more
                        ' than one triangle1_1 height.
                        If ctrl.Enabled = False And triangle46_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 skips the eight letters of "triangle", so
                            ' triangle12_3 yields the key coul12_3d, where d selects the
                            ' neighbour's right edge. The key is left in couleur1 before
                            ' couleur_triangle runs, and couleur is tested right after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: both offsets must be within 10 pixels of the spot 30
                            ' pixels right of the candidate. Example: a candidate at Top 205, Left
                            ' 120 and the tile at Top 210, Left 145 give differences of 5 and 145
                            ' - 150 = -5, so the tile snaps to Top 205, Left 150.
                            If triangle46_4.Top - ctrl.Top <= 10 And triangle46_4.Top - ctrl.Top >= -10 And triangle46_4.Left - (ctrl.Left + 30) <= 10 And triangle46_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 2 and 4 may sit against this tile's left edge.
                                ' Any other code is a mismatch, and the tile goes back.
                                If couleur = 2 Or couleur = 4 Then
                                    ' The same key pattern as the colour lookup is handed to
                                    ' chiffrage through chiffre. chiffred is read after the call
                                    ' as the neighbour's right-edge number.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates lets the later neighbour and
                                    ' overlap checks use plain equality. Disabling the tile marks
                                    ' it as placed, in the same way the scans above recognise
                                    ' placed triangles.
                                    triangle46_4.Top = ctrl.Top
                                    triangle46_4.Left = ctrl.Left + 30
                                    triangle46_4.Enabled = False
                                    ' The loop does not stop here. The remaining names are still
                                    ' checked, now against the snapped position.
                                    trg1 = 1
                                Else
                                    ' A rejection returns the tile to triangle46_1's position and
                                    ' leaves before any form is opened or the counter changes.
                                    triangle46_4.Top = triangle46_1.Top
                                    triangle46_4.Left = triangle46_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    ' With the tile placed, look for a second placed triangle exactly 30 pixels to
                    ' its right at the same top. That triangle's left edge (key ending in g)
                    ' accepts any colour from 1 to 4, and its number pairs with the tile's 2.
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Exact equality is enough here because the tile has just been snapped
                            ' to coordinates taken from a placed triangle.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle46_4.Left + 30 = ctrl2.Left And triangle46_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch at this stage also undoes the snap and
                                        ' re-enables the tile, since the first step disabled it.
                                        triangle46_4.Top = triangle46_1.Top
                                        triangle46_4.Left = triangle46_1.Left
                                        triangle46_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    ' Vertical check: look for a placed triangle exactly 53 pixels above at the
                    ' same left. Its bottom-edge key ends in b and accepts colours 1 and 4 only,
                    ' and its number pairs with the tile's 3. Example: a tile at Top 205 matches a
                    ' triangle at Top 152.
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle46_4.Top - 53 = ctrl3.Top And triangle46_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()

                                        ' chiffre4b is stored only when trh1 is set and read only
                                        ' under that flag, so a value left from an earlier release
                                        ' is never shown.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle46_4.Top = triangle46_1.Top
                                        triangle46_4.Left = triangle46_1.Left
                                        triangle46_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                ' Overlap guard over even-numbered names (suffixes 2, 4 and 6): if another placed
                ' tile already sits at exactly this position, the drop is undone. The tile's own
                ' name is excluded because, after snapping, it is disabled and at its own
                ' position, so it would always match itself. This guard runs even when no snap
                ' happened.
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle46_4.Top = ctrl4.Top And triangle46_4.Left = ctrl4.Left And ctrl4.Name <> "triangle46_4" Then
                                ' Re-enabling the tile lets it be dragged again after a snap that
                                ' turned out to overlap.
                                triangle46_4.Enabled = True
                                triangle46_4.Top = triangle46_1.Top
                                triangle46_4.Left = triangle46_1.Left
                                triangle46_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'apres le chiffré ,on retire le triangle+calcul
        If trg1 = 1 Then
            ' One calculseul form is created per successful first attempt. Show does not wait, so
            ' the fields are filled after the form is already displayed.
            Dim c1 As New calculseul
            c1.Show()
            ' The operation codes match the signs written: 1 adds, 2 subtracts with the greater
            ' value first, 3 multiplies in random order, and 4 divides with the greater value
            ' first. No branch handles other codes, so no text is then written for this row.
            If operation = 1 Then
                ' The first row pairs the neighbour's right-edge number with the tile's 6, because
                ' those two edges touch.
                c1.chiffre1.Text = chiffre2d
                c1.chiffre2.Text = chiffre1g
                c1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Ordering by the greater comparison puts the larger operand first. A neighbour
                ' value of 9 against 6 shows 9 - 6, and a neighbour value of 4 shows 6 - 4.
                If chiffre2d > chiffre1g Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so 2*Rnd()+1 lies
                ' in [1, 3) and Int gives 1 or 2. Example: Rnd 0.7 gives 2.4, Int gives 2, and the
                ' tile's 6 comes first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first order as subtraction, shown under a colon
                ' sign.
                If chiffre2d > chiffre1g Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = ":"
            End If
            ' The second row pairs the right neighbour's left-edge number with the tile's 2, using
            ' the same four operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    c1.chiffre3.Text = chiffre3g
                    c1.chiffre4.Text = chiffre1d
                    c1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d
                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g
                    End If
                    c1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row makes its own random draw, so the rows of one form can come out in
                    ' different orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d
                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g
                    End If
                    c1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d
                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g
                    End If
                    c1.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the bottom-edge number of the triangle above with the tile's 3.
            If trh1 = 1 Then
                If operation = 1 Then
                    c1.chiffre5.Text = chiffre4b
                    c1.chiffre6.Text = chiffre1h
                    c1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        c1.chiffre5.Text = chiffre4b
                        c1.chiffre6.Text = chiffre1h
                    Else
                        c1.chiffre5.Text = chiffre1h
                        c1.chiffre6.Text = chiffre4b
                    End If
                    c1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c1.chiffre5.Text = chiffre4b
                        c1.chiffre6.Text = chiffre1h
                    Else
                        c1.chiffre5.Text = chiffre1h
                        c1.chiffre6.Text = chiffre4b
                    End If
                    c1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        c1.chiffre5.Text = chiffre4b
                        c1.chiffre6.Text = chiffre1h
                    Else
                        c1.chiffre5.Text = chiffre1h
                        c1.chiffre6.Text = chiffre4b
                    End If
                    c1.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows slashes and its result box is disabled, so only the
            ' matched exercises can be answered.
            If trd1 = 0 Then
                c1.chiffre3.Text = "/"
                c1.chiffre4.Text = "/"
                c1.resultat2.Text = "/"
                c1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                c1.chiffre5.Text = "/"
                c1.chiffre6.Text = "/"
                c1.resultat3.Text = "/"
                c1.resultat3.Enabled = False
            End If
            ' With only the first row present there is nothing to sum, so the total box is
            ' disabled too.
            If trd1 = 0 And trh1 = 0 Then
                c1.total.Text = "/"
                c1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand gets a prefix label. For example,
            ' nombrechiffre 3 gives "3 x". Rows without a neighbour get no prefix.
            If chiffremultiple = 1 Then
                c1.m1.Text = nombrechiffre & " x"
                c1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    c1.m3.Text = nombrechiffre & " x"
                    c1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    c1.m5.Text = nombrechiffre & " x"
                    c1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, tried only when the first found no right-side join: the tile goes 30
        ' pixels left of a placed triangle and touches that triangle's left edge.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle46_4.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The key ends in g because the candidate's left edge faces the
                                ' tile's right edge, which carries 2.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This is the same 10-pixel window, now centred 30 pixels left of
                                ' the candidate. A candidate at Left 150 and the tile at Left 125
                                ' give 125 - 120 = 5, so the tile snaps to Left 120.
                                If triangle46_4.Top - ctrl.Top <= 10 And triangle46_4.Top - ctrl.Top >= -10 And triangle46_4.Left - (ctrl.Left - 30) <= 10 And triangle46_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        chiffre2g = chiffreg
                                        triangle46_4.Top = ctrl.Top
                                        triangle46_4.Left = ctrl.Left - 30
                                        triangle46_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle46_4.Top = triangle46_1.Top
                                        triangle46_4.Left = triangle46_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        ' Secondary check: a placed triangle exactly 30 pixels left of the tile at
                        ' the same top. Its right edge (d, colours 2 or 4) pairs with the tile's
                        ' 6.
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle46_4.Left - 30 = ctrl2.Left And triangle46_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle46_4.Top = triangle46_1.Top
                                            triangle46_4.Left = triangle46_1.Left
                                            triangle46_4.Enabled = True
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
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        ' The vertical check is the same as in the first attempt, including the
                        ' 53-pixel offset and the allowed colours 1 and 4.
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle46_4.Top - 53 = ctrl3.Top And triangle46_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()

                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle46_4.Top = triangle46_1.Top
                                            triangle46_4.Left = triangle46_1.Left
                                            triangle46_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    ' This is the same overlap guard as in the first attempt. It runs before the
                    ' form is built, so an overlapping drop opens nothing.
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_4.Top = ctrl4.Top And triangle46_4.Left = ctrl4.Left And ctrl4.Name <> "triangle46_4" Then
                                    triangle46_4.Enabled = True
                                    triangle46_4.Top = triangle46_1.Top
                                    triangle46_4.Left = triangle46_1.Left
                                    triangle46_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'apres le chiffré ,on retire le triangle+calcul
            If trg2 = 1 Then
                ' This form fills the same three rows with rearranged operands. The candidate's
                ' left number meets the tile's 2 in the first row, and the left neighbour's right
                ' number meets the tile's 6 in the second.
                Dim c2 As New calculseul
                c2.Show()
                If operation = 1 Then
                    c2.chiffre1.Text = chiffre2g
                    c2.chiffre2.Text = chiffre1d
                    c2.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' For subtraction and division, whichever of the candidate's number and the
                    ' tile's 2 compares greater goes first.
                    If chiffre2g > chiffre1d Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If

                    c2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If
                    c2.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If
                    c2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        c2.chiffre3.Text = chiffre3d
                        c2.chiffre4.Text = chiffre1g
                        c2.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If

                        c2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If
                        c2.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If
                        c2.signe2.Text = ":"
                    End If
                End If

                ' This third row is built exactly as in the first attempt: the bottom number of
                ' the triangle above, paired with the tile's 3.
                If trh2 = 1 Then
                    If operation = 1 Then
                        c2.chiffre5.Text = chiffre4b
                        c2.chiffre6.Text = chiffre1h
                        c2.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            c2.chiffre5.Text = chiffre4b
                            c2.chiffre6.Text = chiffre1h
                        Else
                            c2.chiffre5.Text = chiffre1h
                            c2.chiffre6.Text = chiffre4b
                        End If

                        c2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c2.chiffre5.Text = chiffre4b
                            c2.chiffre6.Text = chiffre1h
                        Else
                            c2.chiffre5.Text = chiffre1h
                            c2.chiffre6.Text = chiffre4b
                        End If
                        c2.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            c2.chiffre5.Text = chiffre4b
                            c2.chiffre6.Text = chiffre1h
                        Else
                            c2.chiffre5.Text = chiffre1h
                            c2.chiffre6.Text = chiffre4b
                        End If
                        c2.signe3.Text = ":"
                    End If
                End If
                ' The placeholder rules are the same as for the first form, keyed on this
                ' attempt's flags.
                If trd2 = 0 Then
                    c2.chiffre3.Text = "/"
                    c2.chiffre4.Text = "/"
                    c2.resultat2.Text = "/"
                    c2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    c2.chiffre5.Text = "/"
                    c2.chiffre6.Text = "/"
                    c2.resultat3.Text = "/"
                    c2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    c2.total.Text = "/"
                    c2.total.Enabled = False
                End If


                If chiffremultiple = 1 Then
                    c2.m1.Text = nombrechiffre & " x"
                    c2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        c2.m3.Text = nombrechiffre & " x"
                        c2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        c2.m5.Text = nombrechiffre & " x"
                        c2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Third attempt, run only when neither side join happened: the tile goes directly below a
        ' placed triangle, 53 pixels lower at the same left.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle46_4.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The candidate's bottom edge (b) faces the tile's 3, so only
                                ' colours 1 and 4 pass.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is ±10 pixels around Top + 53. Example: a candidate
                                ' at Top 100 and the tile at Top 160 give 160 - 100 - 53 = 7,
                                ' which is within range, so the tile snaps to Top 153.
                                If triangle46_4.Top - ctrl.Top - 53 <= 10 And triangle46_4.Top - ctrl.Top - 53 >= -10 And triangle46_4.Left - ctrl.Left <= 10 And triangle46_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()

                                        ' chiffre2b keeps the upper triangle's bottom number for
                                        ' this form's first row.
                                        chiffre2b = chiffreb
                                        triangle46_4.Top = ctrl.Top + 53
                                        triangle46_4.Left = ctrl.Left
                                        triangle46_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle46_4.Top = triangle46_1.Top
                                        triangle46_4.Left = triangle46_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        ' After a snap from below, neighbours to the left and right are looked
                        ' for. Here trd3 marks the left neighbour (right edge d, paired with the
                        ' tile's 6) and trh3 marks the right one (left edge g, paired with the
                        ' tile's 2), unlike the vertical meaning trh has in the other attempts.
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle46_4.Left - 30 = ctrl2.Left And triangle46_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle46_4.Top = triangle46_1.Top
                                            triangle46_4.Left = triangle46_1.Left
                                            ' A mismatch re-enables the tile because the snap
                                            ' above disabled it.
                                            triangle46_4.Enabled = True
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
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The right-neighbour test mirrors the first attempt: exactly
                                    ' 30 pixels right at the same top, with a left-edge key ending
                                    ' in g that accepts any colour from 1 to 4.
                                    If triangle46_4.Left + 30 = ctrl3.Left And triangle46_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle46_4.Top = triangle46_1.Top
                                            triangle46_4.Left = triangle46_1.Left
                                            triangle46_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    ' The overlap guard runs once more before this attempt's form is built.
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_4.Top = ctrl4.Top And triangle46_4.Left = ctrl4.Left And ctrl4.Name <> "triangle46_4" Then
                                    triangle46_4.Enabled = True
                                    triangle46_4.Top = triangle46_1.Top
                                    triangle46_4.Left = triangle46_1.Left
                                    triangle46_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'apres le chiffré ,on retire le triangle+calcul
            If trg3 = 1 Then
                ' The first row pairs the upper triangle's bottom number with the tile's 3. Rows
                ' two and three hold the left and right neighbours.
                Dim c3 As New calculseul
                c3.Show()
                If operation = 1 Then
                    c3.chiffre1.Text = chiffre2b
                    c3.chiffre2.Text = chiffre1h
                    c3.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then
                        c3.chiffre1.Text = chiffre2b
                        c3.chiffre2.Text = chiffre1h
                    Else
                        c3.chiffre1.Text = chiffre1h
                        c3.chiffre2.Text = chiffre2b
                    End If

                    c3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c3.chiffre1.Text = chiffre2b
                        c3.chiffre2.Text = chiffre1h
                    Else
                        c3.chiffre1.Text = chiffre1h
                        c3.chiffre2.Text = chiffre2b
                    End If
                    c3.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        c3.chiffre1.Text = chiffre2b
                        c3.chiffre2.Text = chiffre1h
                    Else
                        c3.chiffre1.Text = chiffre1h
                        c3.chiffre2.Text = chiffre2b
                    End If
                    c3.signe1.Text = ":"
                End If

                ' The second row pairs the left neighbour's right-edge number with the tile's 6.
                If trd3 = 1 Then
                    If operation = 1 Then
                        c3.chiffre3.Text = chiffre3d
                        c3.chiffre4.Text = chiffre1g
                        c3.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If

                        c3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If
                        c3.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If
                        c3.signe2.Text = ":"
                    End If
                End If

                ' The third row pairs the right neighbour's left-edge number with the tile's 2.
                If trh3 = 1 Then
                    If operation = 1 Then
                        c3.chiffre5.Text = chiffre4g
                        c3.chiffre6.Text = chiffre1d
                        c3.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            c3.chiffre5.Text = chiffre4g
                            c3.chiffre6.Text = chiffre1d
                        Else
                            c3.chiffre5.Text = chiffre1d
                            c3.chiffre6.Text = chiffre4g
                        End If

                        c3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c3.chiffre5.Text = chiffre4g
                            c3.chiffre6.Text = chiffre1d
                        Else
                            c3.chiffre5.Text = chiffre1d
                            c3.chiffre6.Text = chiffre4g
                        End If
                        c3.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            c3.chiffre5.Text = chiffre4g
                            c3.chiffre6.Text = chiffre1d
                        Else
                            c3.chiffre5.Text = chiffre1d
                            c3.chiffre6.Text = chiffre4g
                        End If
                        c3.signe3.Text = ":"
                    End If
                End If
                ' Placeholders follow the same rules as before, and the total box is disabled when
                ' neither side neighbour was found.
                If trd3 = 0 Then
                    c3.chiffre3.Text = "/"
                    c3.chiffre4.Text = "/"
                    c3.resultat2.Text = "/"
                    c3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    c3.chiffre5.Text = "/"
                    c3.chiffre6.Text = "/"
                    c3.resultat3.Text = "/"
                    c3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    c3.total.Text = "/"
                    c3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    c3.m1.Text = nombrechiffre & " x"
                    c3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        c3.m3.Text = nombrechiffre & " x"
                        c3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        c3.m5.Text = nombrechiffre & " x"
                        c3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        'si 0 triangles on remet tt comme debut car pas possible le calcul
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No attempt snapped, so the tile returns to triangle46_1's position.
            triangle46_4.Top = triangle46_1.Top
            triangle46_4.Left = triangle46_1.Left
        End If

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter rises once per successful drop, whichever attempt made it, and the
            ' compteur label is updated to show the new value.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
