' Handles the mouse release on the draggable piece triangle29_4 inside Panel1. It decides whether
' the piece snaps beside a piece already placed and, when it does, opens a calculseul window
' filled with the sums to solve. Three placements are tried in turn: right of a disabled
' odd-numbered piece, then left of one, then below one, and each later attempt runs only when the
' earlier ones set no snap flag. After a snap, further scans look for other placed pieces touching
' the new spot, and an overlap scan over the even-numbered pieces can undo the snap. Every contact
' must pass a colour test on a key made of "coul", the piece suffix and a side letter, or the
' piece goes back to triangle29_1's position. The calls follow a fixed order: couleur1 is set
' before couleur_triangle and couleur is read after it, and chiffre is set before chiffrage and
' chiffred, chiffreg or chiffreb is read after it.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Private Sub triangle29_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle29_4.MouseUpEvent
        ' At most one of these three windows is created per release, because the second and third
        ' placement paths run only when the earlier paths set no snap flag.
        Dim calculer, calculer2, calculer3 As calculseul
        ' The right button hides this piece and shows triangle29_5 instead. The placement checks
        ' below do not run after a right release.
        If e.button = 2 Then
            triangle29_4.Visible = False
            triangle29_5.Visible = True
            triangle29_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; any other button that is not the right one still
        ' runs the placement checks below and leaves the flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags start at 0 on every release. Each trgN marks a snap by placement path N,
        ' and trdN and trhN mark the extra contacts found for that path. The window-filling steps
        ' and the final counter test read only these flags to decide what to show.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The fixed numbers for this piece, 3, 7 and 3, are each paired with a number read from a
        ' touching neighbour: chiffre1g with a neighbour's d-key value, chiffre1d with a g-key
        ' value and chiffre1h with a b-key value, on all three paths.
        chiffre1g = 3
        chiffre1d = 7
        chiffre1h = 3
        ' First placement path: scans the names triangle1_1 to triangle61_5 with odd suffixes 1, 3
        ' and 5 only. For each name it walks every control in Panel1 to find the one that carries
        ' it, so a name with no matching control is simply skipped.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If (ctrl.Name = triangle) Then
                        ' Only a disabled piece counts as placed, and only while the dragged
                        ' piece's Top is above socle1.Top minus one triangle1_1 height; a drop
                        ' lower than that never snaps on this path.
                        If (Not ctrl.Enabled And triangle29_4.Top < socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the 8 letters of "triangle", so for
                            ' triangle12_3 the key becomes coul12_3d; a length of 12 is more than
                            ' any suffix here needs.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur is tested right after this call, so couleur1 must hold the
                            ' key before couleur_triangle runs.
                            couleur_triangle()
                            ' The drop snaps when both offsets are within 10 pixels of the spot 30
                            ' pixels right of the placed piece. Example: a placed piece at Left
                            ' 200, Top 100 and a drop at Left 235, Top 95 give 235 - 230 = 5 and
                            ' 95 - 100 = -5, so the piece snaps to Left 230, Top 100.
                            If ((triangle29_4.Top - ctrl.Top <= 10) And (triangle29_4.Top - ctrl.Top >= -10) And (triangle29_4.Left - (ctrl.Left + 30) <= 10) And (triangle29_4.Left - (ctrl.Left + 30) >= -10)) Then
                                ' Colour values 3 and 4 accept this contact. Any other value sends
                                ' the piece back to triangle29_1's position and ends the handler
                                ' before the window or the counter are touched.
                                If (couleur = 3 Or couleur = 4) Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffred is read right after chiffrage runs with chiffre set
                                    ' to the same key, and its value becomes chiffre2d for the
                                    ' first row of the window.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece takes exact coordinates because the neighbour and
                                    ' overlap scans below compare positions with plain equality,
                                    ' not with the 10-pixel tolerance.
                                    triangle29_4.Top = ctrl.Top
                                    triangle29_4.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the same
                                    ' state the scans use to recognise other placed pieces.
                                    triangle29_4.Enabled = False
                                    trg1 = 1
                                 Else
                                    triangle29_4.Top = triangle29_1.Top
                                    triangle29_4.Left = triangle29_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a
        ' Second scan for the first path: with the piece now right of a neighbour, it looks for a
        ' placed odd-numbered piece exactly 30 pixels further right on the same Top and checks
        ' that piece's g-key colour.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If (ctrl2.Name = triangle2) Then
                            If (Not ctrl2.Enabled) Then
                                ' For c = 30 and d = 1 the key reads coul30_1g.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' A neighbour offset by even one pixel does not count as touching,
                                ' since the snapped piece sits at exact coordinates.
                                If (triangle29_4.Left + 30 = ctrl2.Left And (triangle29_4.Top = ctrl2.Top)) Then
                                    ' Colour values 2 and 4 accept this side. A mismatch sends the
                                    ' piece back to triangle29_1's position and ends the handler.
                                    If (couleur = 2 Or couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g fills the second row of the window, paired
                                        ' with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Re-enabling here undoes the Enabled = False set at the
                                        ' snap, so the returned piece is no longer seen as placed
                                        ' by the scans.
                                        triangle29_4.Top = triangle29_1.Top
                                        triangle29_4.Left = triangle29_1.Left
                                        triangle29_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If
        ' Third scan for the first path: a placed odd-numbered piece at the same Left whose Top is
        ' exactly 53 pixels above this piece's Top is checked with its b-key colour, and values 1
        ' and 4 are accepted.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If (ctrl3.Name = triangle3) Then
                            If (Not ctrl3.Enabled) Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If (triangle29_4.Top - 53 = ctrl3.Top And (triangle29_4.Left = ctrl3.Left)) Then
                                    If (couleur = 1 Or couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' The second path also writes chiffre4b, but only one path
                                        ' reaches its neighbour scans per release, so the value
                                        ' read later always comes from the path that snapped.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle29_4.Top = triangle29_1.Top
                                        triangle29_4.Left = triangle29_1.Left
                                        triangle29_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If
        ' Overlap scan over even-numbered names, suffixes 2, 4 and 6: if a placed one sits at
        ' exactly this piece's Top and Left, the drop is undone. The name test is needed because
        ' triangle29_4 is itself even-numbered and, once disabled by a snap, would otherwise match
        ' its own position.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If (ctrl4.Name = triangle4) Then
                        If (Not ctrl4.Enabled) Then
                            If (triangle29_4.Top = ctrl4.Top And (triangle29_4.Left = ctrl4.Left) And (ctrl4.Name <> "triangle29_4")) Then
                                triangle29_4.Enabled = True
                                triangle29_4.Top = triangle29_1.Top
                                triangle29_4.Left = triangle29_1.Left
                                triangle29_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h
        ' Only a snap on the first path builds this window; a drop that matched nothing falls
        ' through to the second path instead.
        If trg1 = 1 Then
            ' A new calculseul is created and shown for every successful drop, and the only
            ' reference is this local variable, so the handler never closes or reuses an earlier
            ' window.
            calculer = New calculseul
            calculer.Show()
            ' Timer2 is switched on and valide set to "1" each time a window opens, on all three
            ' paths.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. Any other
            ' value leaves the first row's numbers and sign unset.
            If (operation = 1) Then
                calculer.chiffre1.Text = chiffre2d
                calculer.chiffre2.Text = chiffre1g
                calculer.signe1.Text = "+"
            ElseIf (operation = 2) Then
                ' When chiffre2d is not greater than chiffre1g the operands swap; with chiffre2d =
                ' 2 and chiffre1g = 3 the row reads 3 - 2.
                If (chiffre2d > chiffre1g) Then
                    calculer.chiffre1.Text = chiffre2d
                    calculer.chiffre2.Text = chiffre1g
                Else
                    calculer.chiffre1.Text = chiffre1g
                    calculer.chiffre2.Text = chiffre2d
                End If
                calculer.signe1.Text = "-"
            ElseIf (operation = 3) Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) yields 1 or 2
                ' because Rnd returns values from 0 up to but not including 1, so each order of
                ' the factors is picked about half the time.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculer.chiffre1.Text = chiffre2d
                    calculer.chiffre2.Text = chiffre1g
                Else
                    calculer.chiffre1.Text = chiffre1g
                    calculer.chiffre2.Text = chiffre2d
                End If
                calculer.signe1.Text = "x"
            ElseIf (operation = 4) Then
                ' Division uses the same ordering as subtraction, so the operand that compares
                ' greater comes first; with chiffre2d = 6 and chiffre1g = 3 the row reads 6 : 3.
                If (chiffre2d > chiffre1g) Then
                    calculer.chiffre1.Text = chiffre2d
                    calculer.chiffre2.Text = chiffre1g
                Else
                    calculer.chiffre1.Text = chiffre1g
                    calculer.chiffre2.Text = chiffre2d
                End If
                calculer.signe1.Text = ":"
            End If
            ' The second row is filled only when the neighbour on the right passed its colour
            ' test, under the same sign and ordering rules as the first row.
            If (trd1 = 1) Then
                If (operation = 1) Then
                    calculer.chiffre3.Text = chiffre3g
                    calculer.chiffre4.Text = chiffre1d
                    calculer.signe2.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre3g > chiffre1d) Then
                        calculer.chiffre3.Text = chiffre3g
                        calculer.chiffre4.Text = chiffre1d
                    Else
                        calculer.chiffre3.Text = chiffre1d
                        calculer.chiffre4.Text = chiffre3g
                    End If
                    calculer.signe2.Text = "-"
                ElseIf (operation = 3) Then
                    ' Each row makes its own random draw, so the first and second rows may show
                    ' their factors in different orders.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculer.chiffre3.Text = chiffre3g
                        calculer.chiffre4.Text = chiffre1d
                    Else
                        calculer.chiffre3.Text = chiffre1d
                        calculer.chiffre4.Text = chiffre3g
                    End If
                    calculer.signe2.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre3g > chiffre1d) Then
                        calculer.chiffre3.Text = chiffre3g
                        calculer.chiffre4.Text = chiffre1d
                    Else
                        calculer.chiffre3.Text = chiffre1d
                        calculer.chiffre4.Text = chiffre3g
                    End If
                    calculer.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only for the neighbour above, pairing chiffre4b with
            ' chiffre1h.
            If (trh1 = 1) Then
                If (operation = 1) Then
                    calculer.chiffre5.Text = chiffre4b
                    calculer.chiffre6.Text = chiffre1h
                    calculer.signe3.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre4b > chiffre1h) Then
                        calculer.chiffre5.Text = chiffre4b
                        calculer.chiffre6.Text = chiffre1h
                    Else
                        calculer.chiffre5.Text = chiffre1h
                        calculer.chiffre6.Text = chiffre4b
                    End If
                    calculer.signe3.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculer.chiffre5.Text = chiffre4b
                        calculer.chiffre6.Text = chiffre1h
                    Else
                        calculer.chiffre5.Text = chiffre1h
                        calculer.chiffre6.Text = chiffre4b
                    End If
                    calculer.signe3.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre4b > chiffre1h) Then
                        calculer.chiffre5.Text = chiffre4b
                        calculer.chiffre6.Text = chiffre1h
                    Else
                        calculer.chiffre5.Text = chiffre1h
                        calculer.chiffre6.Text = chiffre4b
                    End If
                    calculer.signe3.Text = ":"
                End If
            End If
            ' Rows without a contact get "/" in every field and a disabled result field, so only
            ' rows that hold numbers can take an answer.
            If (trd1 = 0) Then
                calculer.chiffre3.Text = "/"
                calculer.chiffre4.Text = "/"
                calculer.resultat2.Text = "/"
                calculer.resultat2.Enabled = False
            End If
            If (trh1 = 0) Then
                calculer.chiffre5.Text = "/"
                calculer.chiffre6.Text = "/"
                calculer.resultat3.Text = "/"
                calculer.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing; a single extra contact
            ' keeps it active.
            If (trd1 = 0 And trh1 = 0) Then
                calculer.total.Text = "/"
                calculer.total.Enabled = False
            End If
            ' When chiffremultiple is 1, nombrechiffre followed by " x" is written to m1 and m2
            ' every time. The other pairs get it only for rows that received numbers, matching the
            ' rows left as "/" above.
            If (chiffremultiple = 1) Then
                calculer.m1.Text = nombrechiffre & " x"
                calculer.m2.Text = nombrechiffre & " x"
                If (trd1 = 1) Then
                    calculer.m3.Text = nombrechiffre & " x"
                    calculer.m4.Text = nombrechiffre & " x"
                End If
                If (trh1 = 1) Then
                    calculer.m5.Text = nombrechiffre & " x"
                    calculer.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second placement path, tried only when the first found no snap: the piece goes 30 pixels
        ' left of a placed odd-numbered piece, and that piece's g-key colour must be 2 or 4.
        If (trg1 = 0) Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (Not ctrl.Enabled And triangle29_4.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The same 10-pixel window as the first path, now around ctrl.Left
                                ' - 30. Example: a placed piece at Left 200, Top 100 and a drop at
                                ' Left 162, Top 108 give 162 - 170 = -8 and 108 - 100 = 8, so the
                                ' piece snaps to Left 170, Top 100.
                                If ((triangle29_4.Top - ctrl.Top <= 10) And (triangle29_4.Top - ctrl.Top >= -10) And (triangle29_4.Left - (ctrl.Left - 30) <= 10) And (triangle29_4.Left - (ctrl.Left - 30) >= -10)) Then
                                    If (couleur = 2 Or couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle29_4.Top = ctrl.Top
                                        triangle29_4.Left = ctrl.Left - 30
                                        triangle29_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path; this handler never
                                        ' reads it or sets it back to 0.
                                        gauche = 1
                                    Else
                                        triangle29_4.Top = triangle29_1.Top
                                        triangle29_4.Left = triangle29_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks exactly 30 pixels left of the snapped piece for a placed neighbour and tests
            ' its d-key colour, accepting 3 and 4. The value goes to chiffre3d and sets trd2.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If (Not ctrl2.Enabled) Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle29_4.Left - 30 = ctrl2.Left And (triangle29_4.Top = ctrl2.Top)) Then
                                        If (couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle29_4.Top = triangle29_1.Top
                                            triangle29_4.Left = triangle29_1.Left
                                            triangle29_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same check as on the first path for a neighbour 53 pixels above, writing
            ' chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If (Not ctrl3.Enabled) Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If (triangle29_4.Top - 53 = ctrl3.Top And (triangle29_4.Left = ctrl3.Left)) Then
                                        If (couleur = 1 Or couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle29_4.Top = triangle29_1.Top
                                            triangle29_4.Left = triangle29_1.Left
                                            triangle29_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' Repeats the even-numbered overlap check for the position chosen on this path, again
            ' excluding the piece's own name.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If (Not ctrl4.Enabled) Then
                                If (triangle29_4.Top = ctrl4.Top And (triangle29_4.Left = ctrl4.Left) And (ctrl4.Name <> "triangle29_4")) Then
                                    triangle29_4.Enabled = True
                                    triangle29_4.Top = triangle29_1.Top
                                    triangle29_4.Left = triangle29_1.Left
                                    triangle29_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Window for the second path: the first row pairs chiffre2g with chiffre1d, the second
            ' pairs chiffre3d with chiffre1g and the third pairs chiffre4b with chiffre1h, with
            ' the same sign and ordering rules as the first path.
            If trg2 = 1 Then
                calculer2 = New calculseul
                calculer2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If (operation = 1) Then
                    calculer2.chiffre1.Text = chiffre2g
                    calculer2.chiffre2.Text = chiffre1d
                    calculer2.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    ' With chiffre2g = 9 and chiffre1d = 7, subtraction reads 9 - 7; with
                    ' chiffre2g = 4 it reads 7 - 4.
                    If (chiffre2g > chiffre1d) Then
                        calculer2.chiffre1.Text = chiffre2g
                        calculer2.chiffre2.Text = chiffre1d
                    Else
                        calculer2.chiffre1.Text = chiffre1d
                        calculer2.chiffre2.Text = chiffre2g
                    End If
                    calculer2.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculer2.chiffre1.Text = chiffre2g
                        calculer2.chiffre2.Text = chiffre1d
                    Else
                        calculer2.chiffre1.Text = chiffre1d
                        calculer2.chiffre2.Text = chiffre2g
                    End If
                    calculer2.signe1.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre2g > chiffre1d) Then
                        calculer2.chiffre1.Text = chiffre2g
                        calculer2.chiffre2.Text = chiffre1d
                    Else
                        calculer2.chiffre1.Text = chiffre1d
                        calculer2.chiffre2.Text = chiffre2g
                    End If
                    calculer2.signe1.Text = ":"
                End If
                If (trd2 = 1) Then
                    If (operation = 1) Then
                        calculer2.chiffre3.Text = chiffre3d
                        calculer2.chiffre4.Text = chiffre1g
                        calculer2.signe2.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre3d > chiffre1g) Then
                            calculer2.chiffre3.Text = chiffre3d
                            calculer2.chiffre4.Text = chiffre1g
                        Else
                            calculer2.chiffre3.Text = chiffre1g
                            calculer2.chiffre4.Text = chiffre3d
                        End If
                        calculer2.signe2.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculer2.chiffre3.Text = chiffre3d
                            calculer2.chiffre4.Text = chiffre1g
                        Else
                            calculer2.chiffre3.Text = chiffre1g
                            calculer2.chiffre4.Text = chiffre3d
                        End If
                        calculer2.signe2.Text = "x"
                    ElseIf (operation = 4) Then
                        If (chiffre3d > chiffre1g) Then
                            calculer2.chiffre3.Text = chiffre3d
                            calculer2.chiffre4.Text = chiffre1g
                        Else
                            calculer2.chiffre3.Text = chiffre1g
                            calculer2.chiffre4.Text = chiffre3d
                        End If
                        calculer2.signe2.Text = ":"
                    End If
                End If
                If (trh2 = 1) Then
                    If (operation = 1) Then
                        calculer2.chiffre5.Text = chiffre4b
                        calculer2.chiffre6.Text = chiffre1h
                        calculer2.signe3.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre4b > chiffre1h) Then
                            calculer2.chiffre5.Text = chiffre4b
                            calculer2.chiffre6.Text = chiffre1h
                        Else
                            calculer2.chiffre5.Text = chiffre1h
                            calculer2.chiffre6.Text = chiffre4b
                        End If
                        calculer2.signe3.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculer2.chiffre5.Text = chiffre4b
                            calculer2.chiffre6.Text = chiffre1h
                        Else
                            calculer2.chiffre5.Text = chiffre1h
                            calculer2.chiffre6.Text = chiffre4b
                        End If
                        calculer2.signe3.Text = "x"
                    ElseIf (operation = 4) Then
                        If (chiffre4b > chiffre1h) Then
                            calculer2.chiffre5.Text = chiffre4b
                            calculer2.chiffre6.Text = chiffre1h
                        Else
                            calculer2.chiffre5.Text = chiffre1h
                            calculer2.chiffre6.Text = chiffre4b
                        End If
                        calculer2.signe3.Text = ":"
                    End If
                End If
                ' Placeholders and disabled result fields for rows without a contact, using trd2
                ' and trh2.
                If (trd2 = 0) Then
                    calculer2.chiffre3.Text = "/"
                    calculer2.chiffre4.Text = "/"
                    calculer2.resultat2.Text = "/"
                    calculer2.resultat2.Enabled = False
                End If
                If (trh2 = 0) Then
                    calculer2.chiffre5.Text = "/"
                    calculer2.chiffre6.Text = "/"
                    calculer2.resultat3.Text = "/"
                    calculer2.resultat3.Enabled = False
                End If
                If (trd2 = 0 And trh2 = 0) Then
                    calculer2.total.Text = "/"
                    calculer2.total.Enabled = False
                End If
                If (chiffremultiple = 1) Then
                    calculer2.m1.Text = nombrechiffre & " x"
                    calculer2.m2.Text = nombrechiffre & " x"
                    If (trd2 = 1) Then
                        calculer2.m3.Text = nombrechiffre & " x"
                        calculer2.m4.Text = nombrechiffre & " x"
                    End If
                    If (trh2 = 1) Then
                        calculer2.m5.Text = nombrechiffre & " x"
                        calculer2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third placement path, tried only when neither side placement snapped: the piece goes 53
        ' pixels below a placed odd-numbered piece at the same Left, and that piece's b-key colour
        ' must be 1 or 4.
        If (trg1 = 0 And trg2 = 0) Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (Not ctrl.Enabled And triangle29_4.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The vertical offset subtracts the 53-pixel step before the
                                ' 10-pixel test. Example: a placed piece at Top 100, Left 200 and
                                ' a drop at Top 160, Left 195 give 160 - 100 - 53 = 7 and 195 -
                                ' 200 = -5, so the piece snaps to Top 153, Left 200.
                                If ((triangle29_4.Top - ctrl.Top - 53 <= 10) And (triangle29_4.Top - ctrl.Top - 53 >= -10) And ((triangle29_4.Left - ctrl.Left <= 10) And (triangle29_4.Left - ctrl.Left >= -10))) Then
                                    If (couleur = 1 Or couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle29_4.Top = ctrl.Top + 53
                                        triangle29_4.Left = ctrl.Left
                                        triangle29_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle29_4.Top = triangle29_1.Top
                                        triangle29_4.Left = triangle29_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Neighbour exactly 30 pixels to the left, d-key colour 3 or 4; its value goes to
            ' chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If (Not ctrl2.Enabled) Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle29_4.Left - 30 = ctrl2.Left And (triangle29_4.Top = ctrl2.Top)) Then
                                        If (couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle29_4.Top = triangle29_1.Top
                                            triangle29_4.Left = triangle29_1.Left
                                            triangle29_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Neighbour exactly 30 pixels to the right, g-key colour 2 or 4. Its value goes to
            ' chiffre4g and sets trh3, so on this path the third row holds a side contact and no
            ' scan looks above the piece.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If (Not ctrl3.Enabled) Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If (triangle29_4.Left + 30 = ctrl3.Left And (triangle29_4.Top = ctrl3.Top)) Then
                                        If (couleur = 2 Or couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle29_4.Top = triangle29_1.Top
                                            triangle29_4.Left = triangle29_1.Left
                                            triangle29_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check once more, for the position below the placed piece.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If (Not ctrl4.Enabled) Then
                                If (triangle29_4.Top = ctrl4.Top And (triangle29_4.Left = ctrl4.Left) And (ctrl4.Name <> "triangle29_4")) Then
                                    triangle29_4.Enabled = True
                                    triangle29_4.Top = triangle29_1.Top
                                    triangle29_4.Left = triangle29_1.Left
                                    triangle29_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Window for the third path: chiffre2b pairs with chiffre1h, chiffre3d with chiffre1g
            ' and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                calculer3 = New calculseul
                calculer3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If (operation = 1) Then
                    calculer3.chiffre1.Text = chiffre2b
                    calculer3.chiffre2.Text = chiffre1h
                    calculer3.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre2b > chiffre1h) Then
                        calculer3.chiffre1.Text = chiffre2b
                        calculer3.chiffre2.Text = chiffre1h
                    Else
                        calculer3.chiffre1.Text = chiffre1h
                        calculer3.chiffre2.Text = chiffre2b
                    End If
                    calculer3.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculer3.chiffre1.Text = chiffre2b
                        calculer3.chiffre2.Text = chiffre1h
                    Else
                        calculer3.chiffre1.Text = chiffre1h
                        calculer3.chiffre2.Text = chiffre2b
                    End If
                    calculer3.signe1.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre2b > chiffre1h) Then
                        calculer3.chiffre1.Text = chiffre2b
                        calculer3.chiffre2.Text = chiffre1h
                    Else
                        calculer3.chiffre1.Text = chiffre1h
                        calculer3.chiffre2.Text = chiffre2b
                    End If
                    calculer3.signe1.Text = ":"
                End If
                If (trd3 = 1) Then
                    If (operation = 1) Then
                        calculer3.chiffre3.Text = chiffre3d
                        calculer3.chiffre4.Text = chiffre1g
                        calculer3.signe2.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre3d > chiffre1g) Then
                            calculer3.chiffre3.Text = chiffre3d
                            calculer3.chiffre4.Text = chiffre1g
                        Else
                            calculer3.chiffre3.Text = chiffre1g
                            calculer3.chiffre4.Text = chiffre3d
                        End If
                        calculer3.signe2.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculer3.chiffre3.Text = chiffre3d
                            calculer3.chiffre4.Text = chiffre1g
                        Else
                            calculer3.chiffre3.Text = chiffre1g
                            calculer3.chiffre4.Text = chiffre3d
                        End If
                        calculer3.signe2.Text = "x"
                    ElseIf (operation = 4) Then
                        If (chiffre3d > chiffre1g) Then
                            calculer3.chiffre3.Text = chiffre3d
                            calculer3.chiffre4.Text = chiffre1g
                        Else
                            calculer3.chiffre3.Text = chiffre1g
                            calculer3.chiffre4.Text = chiffre3d
                        End If
                        calculer3.signe2.Text = ":"
                    End If
                End If
                If (trh3 = 1) Then
                    If (operation = 1) Then
                        calculer3.chiffre5.Text = chiffre4g
                        calculer3.chiffre6.Text = chiffre1d
                        calculer3.signe3.Text = "+"
                    ElseIf (operation = 2) Then
                        ' With chiffre4g = 2 and chiffre1d = 7, subtraction reads 7 - 2.
                        If (chiffre4g > chiffre1d) Then
                            calculer3.chiffre5.Text = chiffre4g
                            calculer3.chiffre6.Text = chiffre1d
                        Else
                            calculer3.chiffre5.Text = chiffre1d
                            calculer3.chiffre6.Text = chiffre4g
                        End If
                        calculer3.signe3.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculer3.chiffre5.Text = chiffre4g
                            calculer3.chiffre6.Text = chiffre1d
                        Else
                            calculer3.chiffre5.Text = chiffre1d
                            calculer3.chiffre6.Text = chiffre4g
                        End If
                        calculer3.signe3.Text = "x"
                    ElseIf (operation = 4) Then
                        If (chiffre4g > chiffre1d) Then
                            calculer3.chiffre5.Text = chiffre4g
                            calculer3.chiffre6.Text = chiffre1d
                        Else
                            calculer3.chiffre5.Text = chiffre1d
                            calculer3.chiffre6.Text = chiffre4g
                        End If
                        calculer3.signe3.Text = ":"
                    End If
                End If
                If (trd3 = 0) Then
                    calculer3.chiffre3.Text = "/"
                    calculer3.chiffre4.Text = "/"
                    calculer3.resultat2.Text = "/"
                    calculer3.resultat2.Enabled = False
                End If
                If (trh3 = 0) Then
                    calculer3.chiffre5.Text = "/"
                    calculer3.chiffre6.Text = "/"
                    calculer3.resultat3.Text = "/"
                    calculer3.resultat3.Enabled = False
                End If
                If (trd3 = 0 And trh3 = 0) Then
                    calculer3.total.Text = "/"
                    calculer3.total.Enabled = False
                End If
                If (chiffremultiple = 1) Then
                    calculer3.m1.Text = nombrechiffre & " x"
                    calculer3.m2.Text = nombrechiffre & " x"
                    If (trd3 = 1) Then
                        calculer3.m3.Text = nombrechiffre & " x"
                        calculer3.m4.Text = nombrechiffre & " x"
                    End If
                    If (trh3 = 1) Then
                        calculer3.m5.Text = nombrechiffre & " x"
                        calculer3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' A drop that snapped nowhere, including any drop at or below the socle1 limit, returns to
        ' triangle29_1's position; none of the failed paths set Enabled to False.
        If (trg1 = 0 And trg2 = 0 And trg3 = 0) Then
            triangle29_4.Top = triangle29_1.Top
            triangle29_4.Left = triangle29_1.Left
        End If
        ' The counter grows by one per successful placement and at most once per release. Every
        ' Exit Sub above returns before this point, so rejected drops are never counted.
        If (trg1 = 1 Or trg2 = 1 Or trg3 = 1) Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
