' Places a dropped triangular tile, triangle28_6, against triangles already fixed in Panel1, and
' when it fits opens a calculseul arithmetic form built from the numbers on the touching edges. On
' mouse release the handler tries three attachments in a fixed order: to the right of a placed
' odd-numbered triangle, to its left, then below it. Each later attempt runs only if the earlier
' ones found no anchor. Every edge check goes through shared form-level fields: couleur1 is set
' before couleur_triangle runs and couleur is read afterwards, and chiffre is set before
' chiffrage, whose result is read from chiffreg, chiffred or chiffreb. A colour clash, or landing
' on a placed even-numbered triangle, sends the tile back to triangle28_1's position and leaves
' early, so only a completed placement raises compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over the tile, whatever the button. Only button 2 returns before
    ''' the search, so a release with any other button still runs the placement logic. Each release
    ''' ends in one of three ways: the swap to triangle28_1, the tile returning to triangle28_1's
    ''' spot, or the tile snapping into place with a calculation form opened.
    ''' </summary>
    Private Sub triangle28_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle28_6.MouseUpEvent
        ' Button 2 is the right mouse button. It shows triangle28_1 in place of this piece, and the
        ' placement search below does not run afterwards.
        If e.button = 2 Then
            triangle28_6.Visible = False
            triangle28_1.Visible = True
            ' BringToFront puts triangle28_1 above the other pieces in the panel's z-order, so it
            ' is drawn on top where they overlap.
            triangle28_1.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only the left button clears _mouseDown. A release with another button still runs the
            ' search below but leaves the flag as it was.
            _mouseDown = False
        End If
        ' These three forms belong to the right, left and below modes. At most one is created per
        ' release, because each later mode runs only while the earlier anchor flags are still 0.
        Dim calcul As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul
        ' The nine flags record which edges matched. trg marks the anchor and trd and trh the two
        ' further neighbours, with suffix 1, 2 or 3 for the right, left and below modes. They are
        ' not declared in this method, so without this reset values from the previous release
        ' would carry over.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The tile's own edge numbers are 7 on its left edge (g), 8 on its right edge (d) and 1 on
        ' its top edge (h). Each calculation line pairs one of these with the number on the facing
        ' edge of a neighbouring triangle.
        chiffre1g = 7
        chiffre1d = 8
        chiffre1h = 1
        ' Mode 1 looks for a placed odd-numbered triangle whose right edge the tile can sit
        ' against. Names are built as triangle{a}_{b}, with a from 1 to 61 and b in 1, 3 or 5.
        ' Panel1 is scanned in full for each of those 183 names.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled triangle counts as already fixed on the board. Snapping is
                        ' only allowed while the tile's Top is more than one triangle1_1 height
                        ' above socle1's Top. For example, with socle1.Top 600 and a height of 50,
                        ' the tile's Top must be below 550.
                        If ctrl.Enabled = False And triangle28_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest. So "triangle12_3" yields the key "coul12_3d" for that
                            ' triangle's right edge, and couleur is read after couleur_triangle
                            ' runs with it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every placed odd triangle, even ones far
                            ' from the tile. Its result only matters inside the proximity test
                            ' below.
                            couleur_triangle()
                            ' The target spot is the triangle's Top and its Left plus 30, and both
                            ' coordinates must be within 10 pixels. For a triangle at Top 100,
                            ' Left 200 the target is (100, 230): a tile released at (106, 224)
                            ' snaps there, but one at (100, 245) does not.
                            If triangle28_6.Top - ctrl.Top <= 10 And triangle28_6.Top - ctrl.Top >= -10 And triangle28_6.Left - (ctrl.Left + 30) <= 10 And triangle28_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour 4 is accepted by every edge test in this method.
                                ' Otherwise a right edge needs 2, a left edge 1 and a bottom edge
                                ' 3.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage takes the same key pattern as couleur_triangle.
                                    ' The anchor's right-edge number comes back in chiffred and is
                                    ' kept in chiffre2d for the first calculation line.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping copies the anchor's exact coordinates, so the later
                                    ' neighbour and overlap tests can use plain equality.
                                    ' Disabling the tile puts it in the same placed state the
                                    ' scans test for on other triangles.
                                    triangle28_6.Top = ctrl.Top
                                    triangle28_6.Left = ctrl.Left + 30
                                    triangle28_6.Enabled = False
                                    ' Once set, trg1 stays 1 for the rest of the handler. It opens
                                    ' the two neighbour checks below and blocks modes 2 and 3.
                                    trg1 = 1
                                Else
                                    ' A colour clash at the anchor puts the tile back at
                                    ' triangle28_1's position and ends the handler, with no form
                                    ' and no counter change.
                                    triangle28_6.Top = triangle28_1.Top
                                    triangle28_6.Left = triangle28_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a
        ' With the tile snapped, look for a second placed odd triangle directly to its right,
        ' exactly 30 pixels further on and at the same Top. Its left edge (key ending in g) must
        ' match the tile's right edge.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works here because the snap above wrote whole
                                ' coordinates taken from the anchor.
                                If triangle28_6.Left + 30 = ctrl2.Left And triangle28_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second calculation line, paired with
                                        ' the tile's right number chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection follows a snap that already disabled the
                                        ' tile. So besides moving it back to triangle28_1's spot,
                                        ' it sets Enabled to True again.
                                        triangle28_6.Top = triangle28_1.Top
                                        triangle28_6.Left = triangle28_1.Left
                                        triangle28_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If
        ' The last check for mode 1 looks for a placed odd triangle exactly 53 pixels higher at
        ' the same Left, sitting above the tile. Its bottom edge (key ending in b) must be colour
        ' 3 or 4, and its number goes to chiffre4b for the third line.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle28_6.Top - 53 = ctrl3.Top And triangle28_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle28_6.Top = triangle28_1.Top
                                        triangle28_6.Left = triangle28_1.Left
                                        triangle28_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If
        ' This overlap check runs whether or not mode 1 snapped. Any placed even-numbered triangle
        ' (suffix 2, 4 or 6) at exactly the tile's Top and Left means the spot is taken. The
        ' tile's own name is excluded because after snapping it is itself a disabled even-numbered
        ' triangle.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle28_6.Top = ctrl4.Top And triangle28_6.Left = ctrl4.Left And ctrl4.Name <> "triangle28_6" Then
                                triangle28_6.Enabled = True
                                triangle28_6.Top = triangle28_1.Top
                                triangle28_6.Left = triangle28_1.Left
                                triangle28_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h
        If trg1 = 1 Then
            calcul = New calculseul
            calcul.Show()
            ' operation picks the arithmetic. Value 1 adds in a fixed order; 2 and 4 put the
            ' larger value first by the > comparison, so subtraction and division start from the
            ' bigger number; 3 multiplies in a random order. For example, with chiffre2d 3 and
            ' operation 2 the line reads 7 - 3. No branch handles other values, so the first
            ' line's operands and sign are then left unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int gives 1 or 2. A 1 puts the neighbour's number first and a 2 swaps
                ' the pair. Randomize reseeds from the system timer before each draw.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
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
                    mul = Int(2 * Rnd() + 1)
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
                    mul = Int(2 * Rnd() + 1)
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
            ' An unmatched neighbour gets "/" in both operands and in the result box, and that box
            ' is disabled, so only lines with real operands take an answer.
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
            ' With neither extra line matched, the total box also shows "/" and is disabled. One
            ' matched extra line is enough to leave it active.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, operand labels get nombrechiffre followed by " x". For
            ' example, nombrechiffre 3 makes m1 read "3 x". Labels m3 to m6 are set only for lines
            ' that matched.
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
        ' Mode 2 runs only when mode 1 found no anchor. The tile is sought to the left of a placed
        ' odd triangle, at that triangle's Left minus 30 and the same Top, within the same
        ' 10-pixel window. The anchor's left edge (g) must be colour 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle28_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For a triangle at Top 100, Left 200 the target is (100, 170). A
                                ' tile released at (95, 178) is off by -5 and 8 and snaps to (100,
                                ' 170).
                                If triangle28_6.Top - ctrl.Top <= 10 And triangle28_6.Top - ctrl.Top >= -10 And triangle28_6.Left - (ctrl.Left - 30) <= 10 And triangle28_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle28_6.Top = ctrl.Top
                                        triangle28_6.Left = ctrl.Left - 30
                                        triangle28_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this mode and is not reset at the
                                        ' start of the handler, so it stays 1 after later
                                        ' releases.
                                        gauche = 1
                                    Else
                                        ' This rejection happens before this pass has disabled the
                                        ' tile, so only its position is restored.
                                        triangle28_6.Top = triangle28_1.Top
                                        triangle28_6.Left = triangle28_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' Next, look for a placed odd triangle exactly 30 pixels left of the snapped tile at
            ' the same Top. Its right edge (d) must be colour 2 or 4, and its number chiffre3d is
            ' later paired with the tile's left number chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle28_6.Left - 30 = ctrl2.Left And triangle28_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle28_6.Top = triangle28_1.Top
                                            triangle28_6.Left = triangle28_1.Left
                                            triangle28_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The third check repeats mode 1's test for a triangle above, and also stores into the
            ' shared chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle28_6.Top - 53 = ctrl3.Top And triangle28_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle28_6.Top = triangle28_1.Top
                                            triangle28_6.Left = triangle28_1.Left
                                            triangle28_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' The same overlap test against placed even triangles, applied to the mode 2 position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_6.Top = ctrl4.Top And triangle28_6.Left = ctrl4.Left And ctrl4.Name <> "triangle28_6" Then
                                    triangle28_6.Enabled = True
                                    triangle28_6.Top = triangle28_1.Top
                                    triangle28_6.Left = triangle28_1.Left
                                    triangle28_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            If trg2 = 1 Then
                calcul2 = New calculseul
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
        ' Mode 3 runs only when neither side anchor was found. The tile is sought directly below a
        ' placed odd triangle, 53 pixels lower at the same Left. The anchor's bottom edge (b) must
        ' be colour 3 or 4, facing the tile's top number chiffre1h.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle28_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The vertical test subtracts both the anchor's Top and 53. For an
                                ' anchor at Top 100, Left 200, a tile released at (150, 205) gives
                                ' -3 and 5, so it snaps to (153, 200).
                                If triangle28_6.Top - ctrl.Top - 53 <= 10 And triangle28_6.Top - ctrl.Top - 53 >= -10 And triangle28_6.Left - ctrl.Left <= 10 And triangle28_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle28_6.Top = ctrl.Top + 53
                                        triangle28_6.Left = ctrl.Left
                                        triangle28_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle28_6.Top = triangle28_1.Top
                                        triangle28_6.Left = triangle28_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' Below the anchor, the tile looks for neighbours on both sides. First it checks
            ' exactly 30 pixels to the left (right edge d, into chiffre3d and trd3), then exactly
            ' 30 pixels to the right (left edge g, into chiffre4g and trh3). Nothing is checked
            ' above, because the anchor is there.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle28_6.Left - 30 = ctrl2.Left And triangle28_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle28_6.Top = triangle28_1.Top
                                            triangle28_6.Left = triangle28_1.Left
                                            triangle28_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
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
                                    If triangle28_6.Left + 30 = ctrl3.Left And triangle28_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle28_6.Top = triangle28_1.Top
                                            triangle28_6.Left = triangle28_1.Left
                                            triangle28_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' The same overlap test, applied to the mode 3 position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_6.Top = ctrl4.Top And triangle28_6.Left = ctrl4.Left And ctrl4.Name <> "triangle28_6" Then
                                    triangle28_6.Enabled = True
                                    triangle28_6.Top = triangle28_1.Top
                                    triangle28_6.Left = triangle28_1.Left
                                    triangle28_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            If trg3 = 1 Then
                calcul3 = New calculseul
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
        ' No anchor was found in any mode, so the tile goes back to triangle28_1's position. No
        ' snap ran in this call, so the tile's Enabled state was not changed by it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle28_6.Top = triangle28_1.Top
            triangle28_6.Left = triangle28_1.Left
        End If
        ' Each accepted placement adds exactly one, whatever the mode, and the new count is shown
        ' in compteur. Every rejection leaves earlier by Exit Sub and never reaches this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
