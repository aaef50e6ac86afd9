' Handles the release of a dragged triangle piece on Panel1. It tries to snap the piece against an
' already placed, disabled odd-numbered triangle in one of three ways: right of it, left of it or
' below it. Each way is tried only if the earlier ones found no anchor. Every candidate is checked
' by setting couleur1, calling couleur_triangle and reading couleur; every accepted edge sets
' chiffre, calls chiffrage and copies chiffred, chiffreg or chiffreb at once, so these shared
' fields must be written just before and read just after each call. A wrong colour or an occupied
' spot sends the piece back to triangle12_1's position. An accepted placement opens a calculseul
' form pairing neighbour values with this piece's own values, and adds one to the placed-piece
' counter.
Partial Public Class jeua2
    Private Sub triangle12_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle12_6.MouseUpEvent
        ' A right click swaps triangle12_6 for triangle12_1. The placement checks below do not run
        ' afterwards.
        If e.button = 2 Then 'bouton droit
            triangle12_6.Visible = False
            triangle12_1.Visible = True
            triangle12_1.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown, but every button other than the right one goes on
        ' to the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are not declared in this handler and keep their values between calls,
        ' so all are cleared first; otherwise a previous drop's matches would make the later
        ' branches act as if an anchor or neighbour had been found. trg1, trg2 and trg3 mark which
        ' snap mode found an anchor; the d and h flags of the same number mark its second and
        ' third neighbours.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own edge values: chiffre1g is always paired with a neighbour on its left,
        ' chiffre1d with one on its right and chiffre1h with the one above or below, whichever
        ' mode placed it.
        chiffre1g = 1
        chiffre1d = 9
        chiffre1h = 3
        ' Mode 1 looks for an anchor with a free spot 30 pixels to its right. Names are built as
        ' triangle<a>_<b> for a from 1 to 61 and odd b only, and each name is compared against
        ' every control in Panel1, so the control list is walked 183 times; the scan does not stop
        ' at a match.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The drop must also lie
                        ' above socle1 by more than one triangle1_1 height: with socle1.Top 400
                        ' and a height of 40, only a piece Top below 360 is considered.
                        If ctrl.Enabled = False And triangle12_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the index part, so triangle7_3 yields coul7_3d; the trailing letter
                            ' chooses which edge of that anchor couleur_triangle looks up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' A 10-pixel window on each axis around the spot 30 pixels right of
                            ' the anchor. Example: anchor at Left 100, Top 200 and a drop at Left
                            ' 135, Top 195 give 135 - 130 = 5 and 195 - 200 = -5, both in range,
                            ' so the piece snaps to Left 130, Top 200.
                            If triangle12_6.Top - ctrl.Top <= 10 And triangle12_6.Top - ctrl.Top >= -10 And triangle12_6.Left - (ctrl.Left + 30) <= 10 And triangle12_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Each edge letter has its own accepted couleur value throughout
                                ' this handler, 1 for d, 2 for g and 3 for b, and 4 is accepted
                                ' for all three.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffred is copied into chiffre2d right after chiffrage,
                                    ' before the neighbour lookups below reuse the same shared
                                    ' fields.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle12_6.Top = ctrl.Top
                                    triangle12_6.Left = ctrl.Left + 30
                                    ' Disabling is the placed marker that the scans in this
                                    ' handler test for, and the exact snapped coordinates let the
                                    ' neighbour checks below use plain equality instead of a
                                    ' tolerance.
                                    triangle12_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the piece back to triangle12_1's
                                    ' position and abandons the drop, with no form and no counter
                                    ' change.
                                    triangle12_6.Top = triangle12_1.Top
                                    triangle12_6.Left = triangle12_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a
        'triangle 1d
        If trg1 = 1 Then
            ' Second neighbour for mode 1: a placed odd triangle exactly 30 pixels to the right on
            ' the same row, read through its g edge where the anchor was read through d.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle12_6.Left + 30 = ctrl2.Left And triangle12_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle12_6.Top = triangle12_1.Top
                                        triangle12_6.Left = triangle12_1.Left
                                        ' A rejection here comes after the snap, so the piece is
                                        ' re-enabled to undo the placed marker set in the anchor
                                        ' step.
                                        triangle12_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If
        'triangle centre
        If trg1 = 1 Then
            ' Third neighbour for mode 1: a placed odd triangle exactly 53 pixels higher at the
            ' same Left, read through its b edge, so couleur must be 3 or 4.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle12_6.Top - 53 = ctrl3.Top And triangle12_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle12_6.Top = triangle12_1.Top
                                        triangle12_6.Left = triangle12_1.Left
                                        triangle12_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If
        ' Overlap check over the even-numbered triangles (b = 2, 4, 6): a placed one at exactly
        ' the same Top and Left means the spot is taken, so the piece goes back and the drop ends.
        ' This runs even when mode 1 found nothing, and it is repeated after modes 2 and 3 because
        ' they move the piece again.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle12_6 is excluded by name because it belongs to the even set
                            ' itself and is disabled once snapped, so it would otherwise always
                            ' collide with itself.
                            If triangle12_6.Top = ctrl4.Top And triangle12_6.Left = ctrl4.Left And ctrl4.Name <> "triangle12_6" Then
                                triangle12_6.Enabled = True
                                triangle12_6.Top = triangle12_1.Top
                                triangle12_6.Left = triangle12_1.Left
                                triangle12_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h
        ' Each accepted mode-1 drop opens its own calculseul form; row 1 always holds the anchor
        ' pair, and rows 2 and 3 only hold the neighbours that were found.
        If trg1 = 1 Then 'justesse 1 triangle seul
            Dim calculseul As New calculseul
            calculseul.Show()
            ' operation picks the operator for every row: 1 addition with the neighbour's value
            ' first, 2 subtraction and 4 division with the larger value first, 3 multiplication in
            ' random order. Any other value leaves the row's operands and sign unset.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' The larger operand goes first: chiffre2d 4 against chiffre1g 1 shows 4 - 1,
                    ' while chiffre2d 0 shows 1 - 0.
                    If chiffre2d > chiffre1g Then
                        calculseul.chiffre1.Text = chiffre2d
                        calculseul.chiffre2.Text = chiffre1g
                    Else
                        calculseul.chiffre1.Text = chiffre1g
                        calculseul.chiffre2.Text = chiffre2d
                    End If
                    calculseul.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        Randomize()
                        ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() +
                        ' 1) is 1 or 2, each about half the time; Randomize reseeds from the
                        ' system timer before each draw.
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre1.Text = chiffre2d
                            calculseul.chiffre2.Text = chiffre1g
                        Else
                            calculseul.chiffre1.Text = chiffre1g
                            calculseul.chiffre2.Text = chiffre2d
                        End If
                        calculseul.signe1.Text = "x"
                    Else
                        ' Division follows the same size rule as subtraction, so values 3 and 9
                        ' show 9 : 3.
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                calculseul.chiffre1.Text = chiffre2d
                                calculseul.chiffre2.Text = chiffre1g
                            Else
                                calculseul.chiffre1.Text = chiffre1g
                                calculseul.chiffre2.Text = chiffre2d
                            End If
                            calculseul.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row 2 pairs the right-hand neighbour's g value with this piece's chiffre1d under the
            ' same operator rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calculseul.chiffre3.Text = chiffre3g
                            calculseul.chiffre4.Text = chiffre1d
                        Else
                            calculseul.chiffre3.Text = chiffre1d
                            calculseul.chiffre4.Text = chiffre3g
                        End If
                        calculseul.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul.chiffre3.Text = chiffre3g
                                calculseul.chiffre4.Text = chiffre1d
                            Else
                                calculseul.chiffre3.Text = chiffre1d
                                calculseul.chiffre4.Text = chiffre3g
                            End If
                            calculseul.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calculseul.chiffre3.Text = chiffre3g
                                    calculseul.chiffre4.Text = chiffre1d
                                Else
                                    calculseul.chiffre3.Text = chiffre1d
                                    calculseul.chiffre4.Text = chiffre3g
                                End If
                                calculseul.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' Row 3 pairs the upper neighbour's b value with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul.chiffre5.Text = chiffre4b
                                calculseul.chiffre6.Text = chiffre1h
                            Else
                                calculseul.chiffre5.Text = chiffre1h
                                calculseul.chiffre6.Text = chiffre4b
                            End If
                            calculseul.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    calculseul.chiffre5.Text = chiffre4b
                                    calculseul.chiffre6.Text = chiffre1h
                                Else
                                    calculseul.chiffre5.Text = chiffre1h
                                    calculseul.chiffre6.Text = chiffre4b
                                End If
                                calculseul.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' Rows for neighbours that were not found are filled with / and their result boxes
            ' disabled, so only the present pairs can be answered.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' With only the anchor pair present, the total box is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, both operand labels of each row in use get nombrechiffre
            ' followed by " x"; a nombrechiffre of 3 shows "3 x" beside each number.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Mode 2 runs only when mode 1 found no anchor: the piece goes 30 pixels left of a placed
        ' odd triangle, read through that anchor's g edge, so couleur 2 or 4 is needed.
        If trg1 = 0 Then ' justesse 'autres triangles'
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle12_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10-pixel window, centred on the anchor's Left minus 30:
                                ' anchor at Left 100 and a drop at Left 62 give 62 - 70 = -8,
                                ' inside the window, so the piece snaps to Left 70.
                                If triangle12_6.Top - ctrl.Top <= 10 And triangle12_6.Top - ctrl.Top >= -10 And triangle12_6.Left - (ctrl.Left - 30) <= 10 And triangle12_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle12_6.Top = ctrl.Top
                                        triangle12_6.Left = ctrl.Left - 30
                                        triangle12_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this mode and is never cleared in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle12_6.Top = triangle12_1.Top
                                        triangle12_6.Left = triangle12_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            'triangle 1d
            If trg2 = 1 Then
                ' Second neighbour for mode 2: a placed odd triangle exactly 30 pixels further
                ' left on the same row, read through its d edge and paired later with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle12_6.Left - 30 = ctrl2.Left And triangle12_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle12_6.Top = triangle12_1.Top
                                            triangle12_6.Left = triangle12_1.Left
                                            triangle12_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            'triangle centre
            If trg2 = 1 Then
                ' Third neighbour for mode 2 works like mode 1's: 53 pixels above through the b
                ' edge, stored in the same chiffre4b field.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle12_6.Top - 53 = ctrl3.Top And triangle12_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle12_6.Top = triangle12_1.Top
                                            triangle12_6.Left = triangle12_1.Left
                                            triangle12_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' Overlap check again at the spot mode 2 just snapped to, since the earlier check ran
            ' before this move.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle12_6.Top = ctrl4.Top And triangle12_6.Left = ctrl4.Left And ctrl4.Name <> "triangle12_6" Then
                                    triangle12_6.Enabled = True
                                    triangle12_6.Top = triangle12_1.Top
                                    triangle12_6.Left = triangle12_1.Left
                                    triangle12_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Form for mode 2: row 1 pairs the anchor's chiffre2g with chiffre1d, row 2 the left
            ' neighbour's chiffre3d with chiffre1g, and row 3 chiffre4b with chiffre1h.
            If trg2 = 1 Then 'justesse 3 triangles bis
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' The size rule still applies when the piece's value is larger: chiffre2g
                        ' 2 against chiffre1d 9 shows 9 - 2.
                        If chiffre2g > chiffre1d Then
                            calculseul.chiffre1.Text = chiffre2g
                            calculseul.chiffre2.Text = chiffre1d
                        Else
                            calculseul.chiffre1.Text = chiffre1d
                            calculseul.chiffre2.Text = chiffre2g
                        End If
                        calculseul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul.chiffre1.Text = chiffre2g
                                calculseul.chiffre2.Text = chiffre1d
                            Else
                                calculseul.chiffre1.Text = chiffre1d
                                calculseul.chiffre2.Text = chiffre2g
                            End If
                            calculseul.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calculseul.chiffre1.Text = chiffre2g
                                    calculseul.chiffre2.Text = chiffre1d
                                Else
                                    calculseul.chiffre1.Text = chiffre1d
                                    calculseul.chiffre2.Text = chiffre2g
                                End If
                                calculseul.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul.chiffre3.Text = chiffre3d
                                calculseul.chiffre4.Text = chiffre1g
                            Else
                                calculseul.chiffre3.Text = chiffre1g
                                calculseul.chiffre4.Text = chiffre3d
                            End If
                            calculseul.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul.chiffre3.Text = chiffre3d
                                    calculseul.chiffre4.Text = chiffre1g
                                Else
                                    calculseul.chiffre3.Text = chiffre1g
                                    calculseul.chiffre4.Text = chiffre3d
                                End If
                                calculseul.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul.chiffre3.Text = chiffre3d
                                        calculseul.chiffre4.Text = chiffre1g
                                    Else
                                        calculseul.chiffre3.Text = chiffre1g
                                        calculseul.chiffre4.Text = chiffre3d
                                    End If
                                    calculseul.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' The vertical row uses the same fields and order rules as in mode 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calculseul.chiffre5.Text = chiffre4b
                                calculseul.chiffre6.Text = chiffre1h
                            Else
                                calculseul.chiffre5.Text = chiffre1h
                                calculseul.chiffre6.Text = chiffre4b
                            End If
                            calculseul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul.chiffre5.Text = chiffre4b
                                    calculseul.chiffre6.Text = chiffre1h
                                Else
                                    calculseul.chiffre5.Text = chiffre1h
                                    calculseul.chiffre6.Text = chiffre4b
                                End If
                                calculseul.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        calculseul.chiffre5.Text = chiffre4b
                                        calculseul.chiffre6.Text = chiffre1h
                                    Else
                                        calculseul.chiffre5.Text = chiffre1h
                                        calculseul.chiffre6.Text = chiffre4b
                                    End If
                                    calculseul.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Unfound rows are blanked exactly as in mode 1, tested against the mode-2 flags.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                ' The multiplier labels follow the mode-2 flags, so only rows in use get them.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Mode 3 runs only when neither earlier mode found an anchor: the piece goes 53 pixels
        ' below a placed odd triangle at the same Left, read through the anchor's b edge, so
        ' couleur must be 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle12_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: anchor at Top 100, Left 40 and a drop at Top 160, Left
                                ' 35 give 160 - 100 - 53 = 7 and 35 - 40 = -5, both inside the
                                ' window, so the piece snaps to Top 153, Left 40.
                                If triangle12_6.Top - ctrl.Top - 53 <= 10 And triangle12_6.Top - ctrl.Top - 53 >= -10 And triangle12_6.Left - ctrl.Left <= 10 And triangle12_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snapped Top is the anchor's Top plus 53, the same
                                        ' offset that modes 1 and 2 use for a neighbour above a
                                        ' piece.
                                        triangle12_6.Top = ctrl.Top + 53
                                        triangle12_6.Left = ctrl.Left
                                        triangle12_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle12_6.Top = triangle12_1.Top
                                        triangle12_6.Left = triangle12_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            'triangle 1d
            If trg3 = 1 Then
                ' Left neighbour for mode 3: exactly Left - 30 on the same row through the d edge;
                ' its value goes into chiffre3d, the field mode 2 also uses.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle12_6.Left - 30 = ctrl2.Left And triangle12_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle12_6.Top = triangle12_1.Top
                                            triangle12_6.Left = triangle12_1.Left
                                            triangle12_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            'triangle centre
            If trg3 = 1 Then
                ' Right neighbour for mode 3: exactly Left + 30 through the g edge, kept in
                ' chiffre4g and shown in row 3 where the other modes show a vertical pair.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle12_6.Left + 30 = ctrl3.Left And triangle12_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle12_6.Top = triangle12_1.Top
                                            triangle12_6.Left = triangle12_1.Left
                                            triangle12_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' Overlap check for the spot mode 3 just snapped to.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle12_6.Top = ctrl4.Top And triangle12_6.Left = ctrl4.Left And ctrl4.Name <> "triangle12_6" Then
                                    triangle12_6.Enabled = True
                                    triangle12_6.Top = triangle12_1.Top
                                    triangle12_6.Left = triangle12_1.Left
                                    triangle12_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Form for mode 3: row 1 pairs the anchor's chiffre2b with chiffre1h, row 2 chiffre3d
            ' with chiffre1g, and row 3 chiffre4g with chiffre1d.
            If trg3 = 1 Then 'justesse 3 triangles ter
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' chiffre2b 5 against chiffre1h 3 shows 5 - 3; with chiffre2b 2 it shows 3
                        ' - 2.
                        If chiffre2b > chiffre1h Then
                            calculseul.chiffre1.Text = chiffre2b
                            calculseul.chiffre2.Text = chiffre1h
                        Else
                            calculseul.chiffre1.Text = chiffre1h
                            calculseul.chiffre2.Text = chiffre2b
                        End If
                        calculseul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul.chiffre1.Text = chiffre2b
                                calculseul.chiffre2.Text = chiffre1h
                            Else
                                calculseul.chiffre1.Text = chiffre1h
                                calculseul.chiffre2.Text = chiffre2b
                            End If
                            calculseul.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calculseul.chiffre1.Text = chiffre2b
                                    calculseul.chiffre2.Text = chiffre1h
                                Else
                                    calculseul.chiffre1.Text = chiffre1h
                                    calculseul.chiffre2.Text = chiffre2b
                                End If
                                calculseul.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul.chiffre3.Text = chiffre3d
                                calculseul.chiffre4.Text = chiffre1g
                            Else
                                calculseul.chiffre3.Text = chiffre1g
                                calculseul.chiffre4.Text = chiffre3d
                            End If
                            calculseul.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul.chiffre3.Text = chiffre3d
                                    calculseul.chiffre4.Text = chiffre1g
                                Else
                                    calculseul.chiffre3.Text = chiffre1g
                                    calculseul.chiffre4.Text = chiffre3d
                                End If
                                calculseul.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul.chiffre3.Text = chiffre3d
                                        calculseul.chiffre4.Text = chiffre1g
                                    Else
                                        calculseul.chiffre3.Text = chiffre1g
                                        calculseul.chiffre4.Text = chiffre3d
                                    End If
                                    calculseul.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 here pairs a horizontal neighbour with chiffre1d instead of a vertical one
                ' with chiffre1h.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calculseul.chiffre5.Text = chiffre4g
                                calculseul.chiffre6.Text = chiffre1d
                            Else
                                calculseul.chiffre5.Text = chiffre1d
                                calculseul.chiffre6.Text = chiffre4g
                            End If
                            calculseul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul.chiffre5.Text = chiffre4g
                                    calculseul.chiffre6.Text = chiffre1d
                                Else
                                    calculseul.chiffre5.Text = chiffre1d
                                    calculseul.chiffre6.Text = chiffre4g
                                End If
                                calculseul.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calculseul.chiffre5.Text = chiffre4g
                                        calculseul.chiffre6.Text = chiffre1d
                                    Else
                                        calculseul.chiffre5.Text = chiffre1d
                                        calculseul.chiffre6.Text = chiffre4g
                                    End If
                                    calculseul.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Unfound rows are blanked as in the other modes, tested against the mode-3 flags.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                ' Multiplier labels follow the mode-3 flags.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No mode found an anchor, so the piece goes back to triangle12_1's position without a
        ' form or a count; it stays enabled because only an accepted anchor disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle12_6.Top = triangle12_1.Top
            triangle12_6.Left = triangle12_1.Left
        End If
        ' At most one mode can succeed per drop, since each later mode runs only while the earlier
        ' flags are 0, so compteurtriangle grows by one per accepted placement even if several
        ' anchors matched, and the new value is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
