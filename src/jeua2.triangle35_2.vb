' Handles the mouse release on the triangle35_2 picture. A right click swaps it for triangle35_3,
' and a left-button drop tries to attach it to a disabled (placed) odd-suffixed triangle in
' Panel1. Three placements are tried in fixed order, each only if the earlier ones did not snap:
' to the right of a placed triangle, to its left, then 53 pixels below it. Each placement checks
' that the touching edge colours match, then collects the numbers of up to two further neighbours.
' A drop that lands exactly on a placed even-suffixed triangle is undone. A successful placement
' opens a new calculseul form showing up to three number pairs combined according to operation,
' and raises the counter shown in compteur. The handler shares form-level state with
' couleur_triangle and chiffrage: it writes couleur1 or chiffre before each call and reads couleur
' or chiffred, chiffreg or chiffreb right after.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Of the nine flags, trg1, trg2 and trg3 record which placement snapped the piece; at most one
    ''' can be 1, because attempts 2 and 3 run only when the earlier ones left their flags at 0.
    ''' trdN and trhN record whether the second and third neighbour were found for attempt N, and
    ''' they decide which rows of the calculseul form are filled or blanked with "/". Every
    ''' rejection leaves through Exit Sub before the counter update at the end, so only a fully
    ''' accepted drop is counted.
    ''' </summary>
    Private Sub triangle35_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle35_2.MouseUpEvent
        ' The right button (2) never attempts a placement: this picture is hidden and triangle35_3
        ' is shown and brought to the front so it draws over the other pictures.
        If e.button = 2 Then
            triangle35_2.Visible = False
            triangle35_3.Visible = True
            triangle35_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button (1) clears the drag flag. Any button other than 1 or 2 still goes
        ' through all the placement logic below, with _mouseDown unchanged.
        If e.button = 1 Then _mouseDown = False
        ' All flags are cleared on every drop so that a neighbour or snap found on an earlier drop
        ' cannot add rows to this drop's form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        'chiffre sur le triangle
        chiffre1g = 9
        ' Fixed edge values of this piece: 9 on the g edge, 3 on the d edge, 4 on the h edge. Each
        ' one is later paired with the value read from the neighbour that touches that edge.
        chiffre1d = 3
        chiffre1h = 4
        ' Attempt 1 places the piece to the right of a placed triangle, so its g edge meets the
        ' candidate's d edge. Only the odd-suffixed names triangle1_1 to triangle61_5 are tried,
        ' and each name is matched against every control in Panel1, which means 183 passes over
        ' the panel.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate must be disabled, which is how this handler marks a placed
                        ' piece. The piece's top must also be above socle1.Top minus the height of
                        ' triangle1_1; a drop lower than that never snaps in any of the three
                        ' attempts.
                        If ctrl.Enabled = False And triangle35_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter "triangle" prefix, so
                            ' triangle7_3 gives the key coul7_3d for that triangle's d edge.
                            ' couleur is read after couleur_triangle runs with this key.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop must fall within ±10 pixels of the slot 30 pixels right of
                            ' the candidate. For a candidate at Left 100, Top 200 and a drop at
                            ' Left 137, Top 195: 137 − 130 = 7 and 195 − 200 = −5, both inside the
                            ' window, so the piece snaps to Left 130, Top 200.
                            If (triangle35_2.Top - ctrl.Top <= 10 And triangle35_2.Top - ctrl.Top >= -10) And (triangle35_2.Left - (ctrl.Left + 30) <= 10 And triangle35_2.Left - (ctrl.Left + 30) >= -10) Then
                                ' The candidate's d edge must have colour 2 or 4. On any other
                                ' colour the piece goes back to triangle35_1's position and
                                ' nothing is counted. The piece is still enabled at this point, so
                                ' nothing needs to be re-enabled.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffred is read after chiffrage runs with the same d-edge
                                    ' key. That value becomes the partner of chiffre1g in row 1 of
                                    ' the form.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the neighbour
                                    ' scans below use plain equality instead of a tolerance
                                    ' window.
                                    triangle35_2.Top = ctrl.Top
                                    triangle35_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. Every rejection in
                                    ' the neighbour scans below sets Enabled back to True for that
                                    ' reason.
                                    triangle35_2.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle35_2.Top = triangle35_1.Top
                                    triangle35_2.Left = triangle35_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This scan looks for the second neighbour of attempt 1: a placed odd-suffixed triangle
        ' whose left side starts where this piece's slot ends.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The neighbour must sit exactly 30 pixels further right with the
                                ' same Top. For example, a piece snapped at Left 130 matches a
                                ' placed triangle at Left 160.
                                If triangle35_2.Left + 30 = ctrl2.Left And triangle35_2.Top = ctrl2.Top Then
                                    ' The neighbour's g edge must be 3 or 4. A mismatch undoes the
                                    ' whole placement, including the snap made above, and
                                    ' re-enables the piece.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the partner of chiffre1d in row 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle35_2.Top = triangle35_1.Top
                                        triangle35_2.Left = triangle35_1.Left
                                        triangle35_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This scan looks for the third neighbour of attempt 1, the placed triangle directly above
        ' the piece.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The neighbour must be exactly 53 pixels higher at the same Left.
                                ' For example, a piece at Top 200 matches a placed triangle at Top
                                ' 147.
                                If triangle35_2.Top - 53 = ctrl3.Top And triangle35_2.Left = ctrl3.Left Then
                                    ' The neighbour's b edge must be 1 or 4. Colour 4 is accepted
                                    ' on every edge in this handler, while 1, 2 and 3 each fit
                                    ' only one edge (b, d and g).
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b becomes the partner of chiffre1h in row 3.
                                        ' Attempt 2 writes the same variable.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle35_2.Top = triangle35_1.Top
                                        triangle35_2.Left = triangle35_1.Left
                                        triangle35_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This overlap check runs whether or not the snap succeeded. If any disabled even-suffixed
        ' triangle (suffix _2, _4 or _6) has exactly the piece's Top and Left, the drop is undone.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle35_2 is itself
                            ' even-suffixed; once snapped and disabled, it would otherwise match
                            ' its own position.
                            If triangle35_2.Top = ctrl4.Top And triangle35_2.Left = ctrl4.Left And ctrl4.Name <> "triangle35_2" Then
                                triangle35_2.Enabled = True
                                triangle35_2.Top = triangle35_1.Top
                                triangle35_2.Left = triangle35_1.Left
                                triangle35_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A calculseul form is created and shown for every accepted drop of attempt 1. Row 1
        ' always pairs chiffre2d with chiffre1g; rows 2 and 3 are filled only when their neighbour
        ' flag is set.
        If trg1 = 1 Then
            Dim affichage As New calculseul
            affichage.Show()
            ' operation chooses the sign and the order of the two numbers. 1 (+) puts the
            ' neighbour value first. 2 (-) and 4 (:) put the larger value first according to the >
            ' test. 3 (x) picks the order at random. Any other value leaves the numbers and sign
            ' of this row unset.
            If operation = 1 Then
                affichage.chiffre1.Text = chiffre2d
                affichage.chiffre2.Text = chiffre1g
                affichage.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger-first order means a subtraction shown on the form never starts from
                ' the smaller of the two numbers.
                If chiffre2d > chiffre1g Then
                    affichage.chiffre1.Text = chiffre2d
                    affichage.chiffre2.Text = chiffre1g
                Else
                    affichage.chiffre1.Text = chiffre1g
                    affichage.chiffre2.Text = chiffre2d
                End If
                affichage.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Int(2 * Rnd() + 1) is always 1 or 2, because Rnd lies in [0, 1) and so the sum
                ' lies in [1, 3). For example, Rnd = 0.73 gives 2.46, which Int cuts to 2, so
                ' chiffre1g is shown first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    affichage.chiffre1.Text = chiffre2d
                    affichage.chiffre2.Text = chiffre1g
                Else
                    affichage.chiffre1.Text = chiffre1g
                    affichage.chiffre2.Text = chiffre2d
                End If
                affichage.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    affichage.chiffre1.Text = chiffre2d
                    affichage.chiffre2.Text = chiffre1g
                Else
                    affichage.chiffre1.Text = chiffre1g
                    affichage.chiffre2.Text = chiffre2d
                End If
                affichage.signe1.Text = ":"
            End If
            ' Row 2 exists only when the right-hand neighbour was found. It uses the same
            ' operation rules, pairing chiffre3g with this piece's d value.
            If trd1 = 1 Then
                If operation = 1 Then
                    affichage.chiffre3.Text = chiffre3g
                    affichage.chiffre4.Text = chiffre1d
                    affichage.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        affichage.chiffre3.Text = chiffre3g
                        affichage.chiffre4.Text = chiffre1d
                    Else
                        affichage.chiffre3.Text = chiffre1d
                        affichage.chiffre4.Text = chiffre3g
                    End If
                    affichage.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        affichage.chiffre3.Text = chiffre3g
                        affichage.chiffre4.Text = chiffre1d
                    Else
                        affichage.chiffre3.Text = chiffre1d
                        affichage.chiffre4.Text = chiffre3g
                    End If
                    affichage.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        affichage.chiffre3.Text = chiffre3g
                        affichage.chiffre4.Text = chiffre1d
                    Else
                        affichage.chiffre3.Text = chiffre1d
                        affichage.chiffre4.Text = chiffre3g
                    End If
                    affichage.signe2.Text = ":"
                End If
            End If
            ' Row 3 exists only when the neighbour above was found, and pairs chiffre4b with this
            ' piece's h value.
            If trh1 = 1 Then
                If operation = 1 Then
                    affichage.chiffre5.Text = chiffre4b
                    affichage.chiffre6.Text = chiffre1h
                    affichage.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        affichage.chiffre5.Text = chiffre4b
                        affichage.chiffre6.Text = chiffre1h
                    Else
                        affichage.chiffre5.Text = chiffre1h
                        affichage.chiffre6.Text = chiffre4b
                    End If
                    affichage.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        affichage.chiffre5.Text = chiffre4b
                        affichage.chiffre6.Text = chiffre1h
                    Else
                        affichage.chiffre5.Text = chiffre1h
                        affichage.chiffre6.Text = chiffre4b
                    End If
                    affichage.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        affichage.chiffre5.Text = chiffre4b
                        affichage.chiffre6.Text = chiffre1h
                    Else
                        affichage.chiffre5.Text = chiffre1h
                        affichage.chiffre6.Text = chiffre4b
                    End If
                    affichage.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in both number boxes, and its result box is
            ' disabled so it cannot be answered.
            If trd1 = 0 Then
                affichage.chiffre3.Text = "/"
                affichage.chiffre4.Text = "/"
                affichage.resultat2.Text = "/"
                affichage.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                affichage.chiffre5.Text = "/"
                affichage.chiffre6.Text = "/"
                affichage.resultat3.Text = "/"
                affichage.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing. With row 1 and at
            ' least one more row, total stays usable.
            If trd1 = 0 And trh1 = 0 Then
                affichage.total.Text = "/"
                affichage.total.Enabled = False
            End If
            '---------pour multiplication avec des chiffre 
            If chiffremultiple = 1 Then
                affichage.m1.Text = nombrechiffre & " x"
                affichage.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    affichage.m3.Text = nombrechiffre & " x"
                    affichage.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    affichage.m5.Text = nombrechiffre & " x"
                    affichage.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Attempt 2 runs only when attempt 1 did not snap. It places the piece to the left of a
        ' placed triangle, so this piece's d edge (value 3) meets the candidate's g edge, which
        ' must be 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle35_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The ±10 pixel window is now centred 30 pixels left of the
                                ' candidate. For example, a candidate at Left 100 gives a target
                                ' of Left 70, so a drop at Left 64 (−6) snaps to 70.
                                If (triangle35_2.Top - ctrl.Top <= 10 And triangle35_2.Top - ctrl.Top >= -10) And (triangle35_2.Left - (ctrl.Left - 30) <= 10 And triangle35_2.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle35_2.Top = ctrl.Top
                                        triangle35_2.Left = ctrl.Left - 30
                                        triangle35_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this branch, and this handler
                                        ' never clears it.
                                        gauche = 1
                                    Else
                                        triangle35_2.Top = triangle35_1.Top
                                        triangle35_2.Left = triangle35_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This scan looks for the second neighbour of attempt 2: a placed triangle exactly 30
            ' pixels further left, whose d edge must be 2 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For example, a piece snapped at Left 70 matches a placed
                                    ' triangle at Left 40 with the same Top.
                                    If triangle35_2.Left - 30 = ctrl2.Left And triangle35_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d becomes the partner of chiffre1g in row 2.
                                            ' Attempt 3 writes the same variable.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle35_2.Top = triangle35_1.Top
                                            triangle35_2.Left = triangle35_1.Left
                                            triangle35_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third neighbour of attempt 2 uses the same 53-pixels-above test and b-edge rule
            ' as attempt 1, and it overwrites the shared chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle35_2.Top - 53 = ctrl3.Top And triangle35_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle35_2.Top = triangle35_1.Top
                                            triangle35_2.Left = triangle35_1.Left
                                            ' Re-enabling is needed because the snap above has
                                            ' already disabled the piece.
                                            triangle35_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap check against disabled even-suffixed triangles is repeated here. It
            ' runs even if attempt 2 found no slot, in which case the piece is tested at its
            ' dropped position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle35_2.Top = ctrl4.Top And triangle35_2.Left = ctrl4.Left And ctrl4.Name <> "triangle35_2" Then
                                    triangle35_2.Enabled = True
                                    triangle35_2.Top = triangle35_1.Top
                                    triangle35_2.Left = triangle35_1.Left
                                    triangle35_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form is filled the same way as for attempt 1, but with the sides swapped: row 1
            ' pairs chiffre2g with chiffre1d, and row 2 pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim affichage As New calculseul
                affichage.Show()
                ' The operation rules match attempt 1: + keeps the neighbour first, - and : put
                ' the larger value first, and x picks the order at random.
                If operation = 1 Then
                    affichage.chiffre1.Text = chiffre2g
                    affichage.chiffre2.Text = chiffre1d
                    affichage.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        affichage.chiffre1.Text = chiffre2g
                        affichage.chiffre2.Text = chiffre1d
                    Else
                        affichage.chiffre1.Text = chiffre1d
                        affichage.chiffre2.Text = chiffre2g
                    End If
                    affichage.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        affichage.chiffre1.Text = chiffre2g
                        affichage.chiffre2.Text = chiffre1d
                    Else
                        affichage.chiffre1.Text = chiffre1d
                        affichage.chiffre2.Text = chiffre2g
                    End If
                    affichage.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        affichage.chiffre1.Text = chiffre2g
                        affichage.chiffre2.Text = chiffre1d
                    Else
                        affichage.chiffre1.Text = chiffre1d
                        affichage.chiffre2.Text = chiffre2g
                    End If
                    affichage.signe1.Text = ":"
                End If
                ' Row 2 is filled only when the left-hand neighbour was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        affichage.chiffre3.Text = chiffre3d
                        affichage.chiffre4.Text = chiffre1g
                        affichage.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            affichage.chiffre3.Text = chiffre3d
                            affichage.chiffre4.Text = chiffre1g
                        Else
                            affichage.chiffre3.Text = chiffre1g
                            affichage.chiffre4.Text = chiffre3d
                        End If
                        affichage.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            affichage.chiffre3.Text = chiffre3d
                            affichage.chiffre4.Text = chiffre1g
                        Else
                            affichage.chiffre3.Text = chiffre1g
                            affichage.chiffre4.Text = chiffre3d
                        End If
                        affichage.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            affichage.chiffre3.Text = chiffre3d
                            affichage.chiffre4.Text = chiffre1g
                        Else
                            affichage.chiffre3.Text = chiffre1g
                            affichage.chiffre4.Text = chiffre3d
                        End If
                        affichage.signe2.Text = ":"
                    End If
                End If
                ' Row 3 comes from the triangle above and is filled exactly as in attempt 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        affichage.chiffre5.Text = chiffre4b
                        affichage.chiffre6.Text = chiffre1h
                        affichage.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            affichage.chiffre5.Text = chiffre4b
                            affichage.chiffre6.Text = chiffre1h
                        Else
                            affichage.chiffre5.Text = chiffre1h
                            affichage.chiffre6.Text = chiffre4b
                        End If
                        affichage.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            affichage.chiffre5.Text = chiffre4b
                            affichage.chiffre6.Text = chiffre1h
                        Else
                            affichage.chiffre5.Text = chiffre1h
                            affichage.chiffre6.Text = chiffre4b
                        End If
                        affichage.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            affichage.chiffre5.Text = chiffre4b
                            affichage.chiffre6.Text = chiffre1h
                        Else
                            affichage.chiffre5.Text = chiffre1h
                            affichage.chiffre6.Text = chiffre4b
                        End If
                        affichage.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and the total box is disabled under the same rules as
                ' in attempt 1.
                If trd2 = 0 Then
                    affichage.chiffre3.Text = "/"
                    affichage.chiffre4.Text = "/"
                    affichage.resultat2.Text = "/"
                    affichage.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    affichage.chiffre5.Text = "/"
                    affichage.chiffre6.Text = "/"
                    affichage.resultat3.Text = "/"
                    affichage.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    affichage.total.Text = "/"
                    affichage.total.Enabled = False
                End If
                '---------pour multiplication avec des chiffre 
                If chiffremultiple = 1 Then
                    affichage.m1.Text = nombrechiffre & " x"
                    affichage.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        affichage.m3.Text = nombrechiffre & " x"
                        affichage.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        affichage.m5.Text = nombrechiffre & " x"
                        affichage.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Attempt 3 runs only when neither side placement snapped. It puts the piece 53 pixels
        ' below a placed triangle, so its h edge (value 4) meets the candidate's b edge, which
        ' must be 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle35_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is ±10 pixels around the candidate's Top + 53 at the
                                ' same Left. For a candidate at Top 200 and a drop at Top 258: 258
                                ' − 200 − 53 = 5, so the piece snaps to Top 253.
                                If (triangle35_2.Top - ctrl.Top - 53 <= 10 And triangle35_2.Top - ctrl.Top - 53 >= -10) And (triangle35_2.Left - ctrl.Left <= 10 And triangle35_2.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b becomes the partner of chiffre1h in row 1.
                                        chiffre2b = chiffreb
                                        triangle35_2.Top = ctrl.Top + 53
                                        triangle35_2.Left = ctrl.Left
                                        triangle35_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle35_2.Top = triangle35_1.Top
                                        triangle35_2.Left = triangle35_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this attempt both extra neighbours sit beside the piece. The first is 30 pixels
            ' to the left, and its d edge must be 2 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For example, a piece snapped at Left 100 matches a placed
                                    ' triangle at Left 70 with the same Top.
                                    If triangle35_2.Left - 30 = ctrl2.Left And triangle35_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle35_2.Top = triangle35_1.Top
                                            triangle35_2.Left = triangle35_1.Left
                                            triangle35_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The second neighbour sits 30 pixels to the right, and its g edge must be 3 or 4. It
            ' is recorded in trh3, so row 3 of the form shows it even though it is a side
            ' neighbour.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle35_2.Left + 30 = ctrl3.Left And triangle35_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre4g becomes the partner of chiffre1d in row 3.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle35_2.Top = triangle35_1.Top
                                            triangle35_2.Left = triangle35_1.Left
                                            triangle35_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check against disabled even-suffixed triangles is applied once more
            ' before any form is opened.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle35_2.Top = ctrl4.Top And triangle35_2.Left = ctrl4.Left And ctrl4.Name <> "triangle35_2" Then
                                    triangle35_2.Enabled = True
                                    triangle35_2.Top = triangle35_1.Top
                                    triangle35_2.Left = triangle35_1.Left
                                    triangle35_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d with chiffre1g, and row
            ' 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim affichage As New calculseul
                affichage.Show()
                ' The operation rules match the other attempts: + keeps the neighbour first, - and
                ' : put the larger value first, and x picks the order at random.
                If operation = 1 Then
                    affichage.chiffre1.Text = chiffre2b
                    affichage.chiffre2.Text = chiffre1h
                    affichage.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        affichage.chiffre1.Text = chiffre2b
                        affichage.chiffre2.Text = chiffre1h
                    Else
                        affichage.chiffre1.Text = chiffre1h
                        affichage.chiffre2.Text = chiffre2b
                    End If
                    affichage.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        affichage.chiffre1.Text = chiffre2b
                        affichage.chiffre2.Text = chiffre1h
                    Else
                        affichage.chiffre1.Text = chiffre1h
                        affichage.chiffre2.Text = chiffre2b
                    End If
                    affichage.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        affichage.chiffre1.Text = chiffre2b
                        affichage.chiffre2.Text = chiffre1h
                    Else
                        affichage.chiffre1.Text = chiffre1h
                        affichage.chiffre2.Text = chiffre2b
                    End If
                    affichage.signe1.Text = ":"
                End If
                ' Row 2 is filled only when the left-hand neighbour was found.
                If trd3 = 1 Then
                    If operation = 1 Then
                        affichage.chiffre3.Text = chiffre3d
                        affichage.chiffre4.Text = chiffre1g
                        affichage.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            affichage.chiffre3.Text = chiffre3d
                            affichage.chiffre4.Text = chiffre1g
                        Else
                            affichage.chiffre3.Text = chiffre1g
                            affichage.chiffre4.Text = chiffre3d
                        End If
                        affichage.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            affichage.chiffre3.Text = chiffre3d
                            affichage.chiffre4.Text = chiffre1g
                        Else
                            affichage.chiffre3.Text = chiffre1g
                            affichage.chiffre4.Text = chiffre3d
                        End If
                        affichage.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            affichage.chiffre3.Text = chiffre3d
                            affichage.chiffre4.Text = chiffre1g
                        Else
                            affichage.chiffre3.Text = chiffre1g
                            affichage.chiffre4.Text = chiffre3d
                        End If
                        affichage.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only when the right-hand neighbour was found.
                If trh3 = 1 Then
                    If operation = 1 Then
                        affichage.chiffre5.Text = chiffre4g
                        affichage.chiffre6.Text = chiffre1d
                        affichage.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            affichage.chiffre5.Text = chiffre4g
                            affichage.chiffre6.Text = chiffre1d
                        Else
                            affichage.chiffre5.Text = chiffre1d
                            affichage.chiffre6.Text = chiffre4g
                        End If
                        affichage.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            affichage.chiffre5.Text = chiffre4g
                            affichage.chiffre6.Text = chiffre1d
                        Else
                            affichage.chiffre5.Text = chiffre1d
                            affichage.chiffre6.Text = chiffre4g
                        End If
                        affichage.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            affichage.chiffre5.Text = chiffre4g
                            affichage.chiffre6.Text = chiffre1d
                        Else
                            affichage.chiffre5.Text = chiffre1d
                            affichage.chiffre6.Text = chiffre4g
                        End If
                        affichage.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are blanked with "/" and their result boxes disabled.
                ' The total box is disabled when both are missing.
                If trd3 = 0 Then
                    affichage.chiffre3.Text = "/"
                    affichage.chiffre4.Text = "/"
                    affichage.resultat2.Text = "/"
                    affichage.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    affichage.chiffre5.Text = "/"
                    affichage.chiffre6.Text = "/"
                    affichage.resultat3.Text = "/"
                    affichage.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    affichage.total.Text = "/"
                    affichage.total.Enabled = False
                End If
                '---------pour multiplication avec des chiffre 
                If chiffremultiple = 1 Then
                    affichage.m1.Text = nombrechiffre & " x"
                    affichage.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        affichage.m3.Text = nombrechiffre & " x"
                        affichage.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        affichage.m5.Text = nombrechiffre & " x"
                        affichage.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' When no attempt snapped, the piece returns to triangle35_1's position. This covers drops
        ' below the height limit, drops outside every tolerance window and drops with no placed
        ' candidate at all.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle35_2.Top = triangle35_1.Top
            triangle35_2.Left = triangle35_1.Left
        End If
        ' The counter is reached only after a snap that passed every colour and overlap check,
        ' because every rejection exits earlier. compteur then shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
