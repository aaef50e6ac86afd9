' Drag-and-drop placement for one tile of a tiling exercise on Panel1: on release the tile is
' compared with tiles already placed (disabled controls), which are found by rebuilding names
' "triangleN_M" and scanning Panel1.Controls. Three placement passes run in a fixed order: to the
' right of a placed tile, to its left, then below it. Each later pass runs only when the earlier
' ones snapped nothing. Within a pass, couleur_triangle and chiffrage are called after couleur1 or
' chiffre is set, and the handler reads couleur and chiffred, chiffreg or chiffreb back
' afterwards, so each field must be assigned before its call. A snapped tile is then checked for
' exact overlap with an even-numbered tile, after which a calculseul form is filled with one to
' three number pairs and the tile counter is raised.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the release of tile triangle20_4. The right button swaps in triangle20_5, and every
    ''' other release then tests the drop. A drop is accepted when the tile lands within 10 px of a
    ''' placed tile and the touching edge colours are allowed. An accepted drop snaps the tile,
    ''' opens one exercise form and counts the tile. Any rejected drop sends the tile back to the
    ''' position of triangle20_1.
    ''' </summary>
    Private Sub triangle20_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle20_4.MouseUpEvent


        ' The right button hides this tile and shows triangle20_5 in its place. The placement tests
        ' below do not run.
        If e.button = 2 Then
            ' Nothing is moved or counted on this path, so triangle20_4 keeps the coordinates it
            ' was dragged to; only visibility and z-order change.
            triangle20_4.Visible = False
            triangle20_5.Visible = True
            triangle20_5.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears _mouseDown; any other button value still runs the
        ' placement tests below but leaves the flag as it was.
        If e.button = 1 Then _mouseDown = False


        ' The trg flags record which pass snapped the tile, and the trd and trh flags record
        ' whether a side or upper neighbour also matched. They are reset before any pass so every
        ' later If sees 0 unless this release set them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers for this tile's own edges. chiffre1g is paired with a neighbour's right
        ' (d) number, chiffre1d with a left (g) number and chiffre1h with a bottom (b) number. For
        ' example, with operation = 1 and a left neighbour whose d number is 5, the first exercise
        ' line reads 5 + 7.
        chiffre1g = 7
        chiffre1d = 1
        chiffre1h = 7


        ' First pass: look for a placed tile that this one sits just to the right of. Only
        ' odd-numbered tiles (_1, _3, _5) of the 61 groups are candidates, and a name with no
        ' control simply matches nothing. The loops do not stop at a hit, so later candidates are
        ' tested against the position already snapped to.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled marks a tile that is already placed. The height test ignores
                        ' drops whose top is not at least one tile height above socle1's top.
                        If ctrl.Enabled = False And triangle20_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8-letter prefix "triangle", so for
                            ' triangle20_3 couleur1 becomes "coul20_3d"; the length 12 only takes
                            ' the rest of the name. The d suffix names the candidate's right edge,
                            ' the one this tile's left edge will touch.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle works from couleur1, and the tests below read
                            ' couleur afterwards. The call comes before the distance test, so it
                            ' runs for every placed candidate, near or not.
                            Call couleur_triangle()
                            ' Snap window: the target spot is 30 px right of the candidate and
                            ' level with it, and both offsets from it must lie within ±10.
                            ' Example: a candidate at Left 100, Top 200 and a drop at Left 137,
                            ' Top 205 give 137 - 130 = 7 and 205 - 200 = 5, so the tile snaps to
                            ' Left 130, Top 200. A drop at Left 142 gives 12 and is not taken.
                            If triangle20_4.Top - ctrl.Top <= 10 And triangle20_4.Top - ctrl.Top >= -10 And triangle20_4.Left - (ctrl.Left + 30) <= 10 And triangle20_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d edge is accepted with code 3 or 4. Code 4 is accepted on
                                ' every side in this handler, alongside 2 for g edges and 1 for b
                                ' edges.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is driven by chiffre the way couleur_triangle is
                                    ' driven by couleur1; its d result is copied into chiffre2d at
                                    ' once, before a later call can overwrite chiffred.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping copies the candidate's Top and Left + 30 exactly,
                                    ' and the exact-equality neighbour and overlap checks below
                                    ' depend on this. Disabling marks this tile as placed.
                                    triangle20_4.Top = ctrl.Top
                                    triangle20_4.Left = ctrl.Left + 30
                                    triangle20_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A near tile with a wrong colour ends the handler at once,
                                    ' before any form is opened or the counter is touched.
                                    triangle20_4.Top = triangle20_1.Top
                                    triangle20_4.Left = triangle20_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a
        ' Right-neighbour check, run only after a snap: a placed odd-numbered tile exactly 30 px
        ' right of the snapped tile, at the same Top, adds a second number pair. Equality here is
        ' exact, unlike the ±10 window used to find the first neighbour.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g suffix reads the right neighbour's left edge, which faces
                                ' this tile's right side.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                Call couleur_triangle()
                                If triangle20_4.Left + 30 = ctrl2.Left And triangle20_4.Top = ctrl2.Top Then
                                    ' A facing edge with any code other than 2 or 4 undoes the
                                    ' whole drop. The tile goes back and is re-enabled, because
                                    ' the snap had disabled it.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        Call chiffrage()
                                        ' Saved as chiffre3g and paired with chiffre1d on the
                                        ' second exercise line.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle20_4.Top = triangle20_1.Top
                                        triangle20_4.Left = triangle20_1.Left
                                        triangle20_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If
        ' Upper-neighbour check: a placed odd-numbered tile at the same Left and exactly 53 px
        ' higher touches this tile from above. Its b edge must be code 1 or 4. Example: a tile
        ' snapped to Top 200 looks for a neighbour at Top 147.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                Call couleur_triangle()
                                If triangle20_4.Top - 53 = ctrl3.Top And triangle20_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        Call chiffrage()
                                        ' chiffre4b feeds the third exercise line against
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle20_4.Top = triangle20_1.Top
                                        triangle20_4.Left = triangle20_1.Left
                                        triangle20_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If
        ' Overlap check on even-numbered tiles (_2, _4, _6): if any placed one has exactly the
        ' current Top and Left, the drop is cancelled. The name test stops the tile matching
        ' itself, since triangle20_4 belongs to this set and is disabled after snapping. It also
        ' runs when trg1 is 0, in which case it tests the unsnapped drop position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle20_4.Top = ctrl4.Top And triangle20_4.Left = ctrl4.Left And ctrl4.Name <> "triangle20_4" Then

                                ' Re-enabling matters because a snap disabled the tile, and a
                                ' disabled control gets no mouse events, so it could not be
                                ' dragged again. Exiting here means no form opens and the counter
                                ' is unchanged.
                                triangle20_4.Enabled = True
                                triangle20_4.Top = triangle20_1.Top
                                triangle20_4.Left = triangle20_1.Left
                                triangle20_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation picks the exercise type; 1 adds the pair in the order read.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the value that wins the > comparison first, so 3 against 7 is
                ' shown as 7 - 3. Equal numbers take the Else branch, which gives the same text
                ' either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2 and the order of the two factors is random, with no
                ' effect on the product.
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
                ' Division uses the same larger-first order as subtraction, with ":" as the sign.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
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
            ' Third line: chiffre4b from the upper neighbour against chiffre1h, under the same
            ' rules.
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
            ' Lines with no matching neighbour are shown as "/" and their result box is disabled.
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
            ' The total box is disabled only when both extra lines are missing, leaving a
            ' single-line exercise.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label gets a nombrechiffre & " x" prefix;
            ' with nombrechiffre 3 the labels read "3 x". m3 to m6 are set only for lines that
            ' exist.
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
        ' Second pass, tried only when the first snapped nothing: the tile goes to the left of a
        ' placed tile, 30 px before it, and reads that tile's g edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle20_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                Call couleur_triangle()
                                ' The same ±10 window, mirrored: the target Left is the
                                ' candidate's Left - 30. A candidate at Left 100 and a drop at
                                ' Left 65 give 65 - 70 = -5, inside the window, so the tile snaps
                                ' to Left 70.
                                If triangle20_4.Top - ctrl.Top <= 10 And triangle20_4.Top - ctrl.Top >= -10 And triangle20_4.Left - (ctrl.Left - 30) <= 10 And triangle20_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle20_4.Top = ctrl.Top
                                        triangle20_4.Left = ctrl.Left - 30
                                        triangle20_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this pass, and nothing in
                                        ' this handler resets or reads it.
                                        gauche = 1
                                    Else
                                        triangle20_4.Top = triangle20_1.Top
                                        triangle20_4.Left = triangle20_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle20_4.Left - 30 = ctrl2.Left And triangle20_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle20_4.Top = triangle20_1.Top
                                            triangle20_4.Left = triangle20_1.Left
                                            triangle20_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' Upper-neighbour check for the second pass, identical to the first pass's: same Left,
            ' 53 px higher, b code 1 or 4.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    Call couleur_triangle()
                                    If triangle20_4.Top - 53 = ctrl3.Top And triangle20_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle20_4.Top = triangle20_1.Top
                                            triangle20_4.Left = triangle20_1.Left
                                            triangle20_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' The same even-numbered overlap check, now against the position from the second pass.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle20_4.Top = ctrl4.Top And triangle20_4.Left = ctrl4.Left And ctrl4.Name <> "triangle20_4" Then
                                    triangle20_4.Enabled = True
                                    triangle20_4.Top = triangle20_1.Top
                                    triangle20_4.Left = triangle20_1.Left
                                    triangle20_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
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
        ' Third pass, only when neither side pass snapped: the tile goes directly below a placed
        ' tile, and that tile's b edge is read against this tile's h number.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle20_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                Call couleur_triangle()
                                ' The vertical target is the candidate's Top + 53 and the
                                ' horizontal target is its Left. Example: a candidate at Top 100,
                                ' Left 40 and a drop at Top 160, Left 35 give 160 - 100 - 53 = 7
                                ' and -5, so the tile snaps to Top 153, Left 40.
                                If triangle20_4.Top - ctrl.Top - 53 <= 10 And triangle20_4.Top - ctrl.Top - 53 >= -10 And triangle20_4.Left - ctrl.Left <= 10 And triangle20_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle20_4.Top = ctrl.Top + 53
                                        triangle20_4.Left = ctrl.Left
                                        triangle20_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle20_4.Top = triangle20_1.Top
                                        triangle20_4.Left = triangle20_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle20_4.Left - 30 = ctrl2.Left And triangle20_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle20_4.Top = triangle20_1.Top
                                            triangle20_4.Left = triangle20_1.Left
                                            triangle20_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' Right-neighbour check for the tile placed below; any code other than 2 or 4 rejects
            ' the whole drop, as in the other neighbour checks.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    Call couleur_triangle()
                                    If triangle20_4.Left + 30 = ctrl3.Left And triangle20_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle20_4.Top = triangle20_1.Top
                                            triangle20_4.Left = triangle20_1.Left
                                            triangle20_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' The even-numbered overlap check again, against the position from the third pass.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle20_4.Top = ctrl4.Top And triangle20_4.Left = ctrl4.Left And ctrl4.Name <> "triangle20_4" Then
                                    triangle20_4.Enabled = True
                                    triangle20_4.Top = triangle20_1.Top
                                    triangle20_4.Left = triangle20_1.Left
                                    triangle20_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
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
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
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
                ' Missing lines are blanked with "/" and their boxes disabled, as in the first two
                ' forms.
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
        ' No pass snapped, so the tile returns to triangle20_1's position. Enabled is left alone
        ' here because nothing disabled the tile on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle20_4.Top = triangle20_1.Top
            triangle20_4.Left = triangle20_1.Left
        End If
        ' This runs only after every rejection path has had its chance to exit, so
        ' compteurtriangle grows by exactly one per accepted drop, whichever pass accepted it;
        ' compteur shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
