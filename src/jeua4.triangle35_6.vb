' Handles the release of the draggable piece triangle35_6 inside Panel1 by trying to attach it to
' a piece already placed there, meaning a disabled control named triangleN_M with an odd M. The
' tries run in a fixed order: first 30 units to the right of such a piece, then 30 units to its
' left, then 53 units below it, and each try runs only if the earlier ones attached nothing. Edge
' colours are checked through couleur_triangle and edge numbers are read through chiffrage, both
' through shared fields, and further matching neighbours add more pairings. A successful attach
' opens one calculseul form with up to three operations and raises the placement counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle35_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle35_6.MouseUpEvent
        ' The right button swaps in triangle35_1 and brings it to the front. The rest of this
        ' handler does not run for triangle35_6 after the swap.
        If e.button = 2 Then
            triangle35_6.Visible = False
            triangle35_1.Visible = True
            triangle35_1.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown, but every button other than 2 still runs all of the
        ' placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags record, for each attach try (1, 2, 3), whether a first (trg), second
        ' (trd) and third (trh) neighbour matched. They must start at 0 on every release because
        ' the later blocks, the forms and the final counter test all read them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's fixed numbers, and each one meets a neighbour's number in the
        ' form. chiffre1g (4) pairs with chiffre2d or chiffre3d, chiffre1d (9) with chiffre2g,
        ' chiffre3g or chiffre4g, and chiffre1h (3) with chiffre4b or chiffre2b.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1h = 3
        ' First try: find a placed piece that this one can sit 30 units to the right of. Names are
        ' built as triangleA_B, with A from 1 to 61 and B in 1, 3 and 5. Each of those 183 names
        ' is looked up by scanning every control in Panel1.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece. The height test lets an
                        ' attach happen only while this piece's Top is higher than socle1's Top
                        ' minus one piece height (triangle1_1.Height). The other two tries use the
                        ' same test, so a piece released lower attaches nowhere and ends up back
                        ' at triangle35_1's position.
                        If ctrl.Enabled = False And triangle35_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so for
                            ' triangle12_3 couleur1 becomes coul12_3d. The final letter selects
                            ' which edge of the neighbour is examined.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called with no arguments just after couleur1 is
                            ' set, and couleur is the value tested after the call.
                            couleur_triangle()
                            ' Snap window: the piece must lie within 10 units, inclusive, of the
                            ' neighbour's Top and of the neighbour's Left plus 30. Example: a
                            ' neighbour at Left 100, Top 200 and a release at Left 137, Top 195
                            ' give 137 - 130 = 7 and 195 - 200 = -5. Both are in range, so the
                            ' piece snaps to Left 130, Top 200.
                            If triangle35_6.Top - ctrl.Top <= 10 And triangle35_6.Top - ctrl.Top >= -10 And triangle35_6.Left - (ctrl.Left + 30) <= 10 And triangle35_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Every edge test accepts colour 4 alongside one edge-specific
                                ' value: 1 for a d edge, 2 for a g edge and 3 for a b edge.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage is used in the same way as couleur_triangle:
                                    ' chiffre is set to the edge name first, and the matching
                                    ' chiffred, chiffreg or chiffreb field is read right after the
                                    ' call.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' Kept for the first operation row, where it is paired with
                                    ' chiffre1g.
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates lets the later neighbour and
                                    ' overlap checks compare with plain equality instead of a
                                    ' tolerance.
                                    triangle35_6.Top = ctrl.Top
                                    triangle35_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the same test
                                    ' the searches apply to neighbours. The loop is not left after
                                    ' a match, so every remaining name is still scanned.
                                    triangle35_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the piece back to triangle35_1's
                                    ' position and abandons the release. No flag is set, so no
                                    ' form opens and nothing is counted.
                                    triangle35_6.Top = triangle35_1.Top
                                    triangle35_6.Left = triangle35_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a
        'triangle du haut
        If trg1 = 1 Then
            ' Second neighbour for the first try: a placed piece exactly 30 units to the right,
            ' checked on its g edge. Exact equality is enough because this piece now sits on the
            ' snapped coordinates.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g suffix makes couleur_triangle and chiffrage look at the
                                ' neighbour's g edge, the one facing this piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle35_6.Left + 30 = ctrl2.Left And triangle35_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Kept for the second operation row, where it is paired
                                        ' with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Here a mismatch also re-enables the piece, which undoes
                                        ' the Enabled = False set when it snapped, so the piece
                                        ' can be moved again.
                                        triangle35_6.Top = triangle35_1.Top
                                        triangle35_6.Left = triangle35_1.Left
                                        triangle35_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If
        'triangle du haut
        If trg1 = 1 Then
            ' Third neighbour for the first try: a placed piece at the same Left whose Top is
            ' exactly 53 less, i.e. directly above. It is checked on its b edge, with colour 3 or
            ' 4 accepted.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle35_6.Top - 53 = ctrl3.Top And triangle35_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' Kept for the third operation row, where it is paired
                                        ' with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle35_6.Top = triangle35_1.Top
                                        triangle35_6.Left = triangle35_1.Left
                                        triangle35_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If
        'triangle du haut fin
        For h = 1 To 61
            ' Overlap check: a placed piece with suffix 2, 4 or 6 sitting at exactly the same Top
            ' and Left rejects the release. It runs whether or not the piece attached, and before
            ' the form and the counter, so a rejected drop opens nothing.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops triangle35_6, whose own suffix is 6, from
                            ' matching itself after it was disabled at these same coordinates.
                            If triangle35_6.Top = ctrl4.Top And triangle35_6.Left = ctrl4.Left And ctrl4.Name <> "triangle35_6" Then
                                ' Re-enabling undoes the placement made when the piece snapped,
                                ' and the piece then returns to triangle35_1's position.
                                triangle35_6.Enabled = True
                                triangle35_6.Top = triangle35_1.Top
                                triangle35_6.Left = triangle35_1.Left
                                triangle35_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h
        ' At most one calculseul form opens per release. This block needs trg1, the second try
        ' runs only when trg1 is 0, and the third runs only when trg1 and trg2 are both 0.
        If trg1 = 1 Then
            ' Show is modeless and returns at once, so the form's fields are filled right after it
            ' appears.
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' operation selects the sign for every row. A value outside 1 to 4 leaves that row's
            ' number and sign labels unset here.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first, as judged by >, so with numeric values
                ' the shown difference is not negative. Example: chiffre2d = 2 against chiffre1g =
                ' 4 shows 4 - 2.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer. Rnd returns a value in [0, 1), so
                ' Int(2 * Rnd() + 1) is 1 or 2, and that result decides the order of the two
                ' factors.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction, larger first.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' The second row is filled only when the piece to the right matched on its g edge.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If
            ' The third row depends on trh1, the piece directly above.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If
            ' A row with no matching neighbour shows "/" and its answer box is disabled, so only
            ' real pairings can be answered.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' When only the first row is present, the total box is disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of the filled rows get nombrechiffre
            ' followed by " x". m1 and m2 are always set, and m3 to m6 only for the rows whose
            ' neighbour matched.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        'parre
        'parre
        If trg1 = 0 Then
            ' Second try, reached only when the first attached nothing: find a placed piece that
            ' this one can sit 30 units to the left of, using its g edge with colour 2 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle35_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same 10-unit window, now centred on the neighbour's Left
                                ' minus 30. Example: a neighbour at Left 100 and a release at Left
                                ' 75 give 75 - 70 = 5, so the piece snaps to Left 70.
                                If triangle35_6.Top - ctrl.Top <= 10 And triangle35_6.Top - ctrl.Top >= -10 And triangle35_6.Left - (ctrl.Left - 30) <= 10 And triangle35_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' Kept for the first row of this try's form, where it is
                                        ' paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle35_6.Top = ctrl.Top
                                        triangle35_6.Left = ctrl.Left - 30
                                        triangle35_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle35_6.Top = triangle35_1.Top
                                        triangle35_6.Left = triangle35_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            'triangle du haut
            If trg2 = 1 Then
                ' Second neighbour for this try: a placed piece exactly 30 units to the left,
                ' checked on its d edge with colour 1 or 4. Its number, chiffre3d, is paired with
                ' chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle35_6.Left - 30 = ctrl2.Left And triangle35_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle35_6.Top = triangle35_1.Top
                                            triangle35_6.Left = triangle35_1.Left
                                            triangle35_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            'triangle du haut
            If trg2 = 1 Then
                ' Third neighbour: the piece directly above, 53 units up, checked on its b edge.
                ' It writes chiffre4b, the same field the first try uses.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle35_6.Top - 53 = ctrl3.Top And triangle35_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle35_6.Top = triangle35_1.Top
                                            triangle35_6.Left = triangle35_1.Left
                                            triangle35_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            'triangle du haut fin
            For h = 1 To 61
                ' The same overlap rejection as after the first try, again before any form or
                ' counting.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle35_6.Top = ctrl4.Top And triangle35_6.Left = ctrl4.Left And ctrl4.Name <> "triangle35_6" Then
                                    triangle35_6.Enabled = True
                                    triangle35_6.Top = triangle35_1.Top
                                    triangle35_6.Left = triangle35_1.Left
                                    triangle35_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' This try's form pairs chiffre2g with chiffre1d, the left neighbour's chiffre3d with
            ' chiffre1g, and the piece above (chiffre4b) with chiffre1h.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If
                ' The second row appears only if the piece to the left matched on its d edge.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If
                ' The third row appears only if the piece above matched on its b edge.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked with "/" and their answer boxes disabled, as in the
                ' first try's form.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' The m prefixes follow the same rule as before, applied to trd2 and trh2.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'parre
        'parre
        If trg1 = 0 And trg2 = 0 Then
            ' Third try, reached only when neither side attached: find a placed piece that this
            ' one can sit 53 units below, using its b edge with colour 3 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle35_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred 53 units below the neighbour. Example: a
                                ' neighbour at Top 200, Left 100 and a release at Top 249, Left
                                ' 104 give 249 - 200 - 53 = -4 and 104 - 100 = 4. The piece
                                ' therefore snaps to Top 253, Left 100.
                                If triangle35_6.Top - ctrl.Top - 53 <= 10 And triangle35_6.Top - ctrl.Top - 53 >= -10 And triangle35_6.Left - ctrl.Left <= 10 And triangle35_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' Kept for the first row of this try's form, where it is
                                        ' paired with chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle35_6.Top = ctrl.Top + 53
                                        triangle35_6.Left = ctrl.Left
                                        triangle35_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle35_6.Top = triangle35_1.Top
                                        triangle35_6.Left = triangle35_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            'triangle du haut
            If trg3 = 1 Then
                ' Second neighbour for this try: a placed piece exactly 30 units to the left,
                ' checked on its d edge and paired with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle35_6.Left - 30 = ctrl2.Left And triangle35_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle35_6.Top = triangle35_1.Top
                                            triangle35_6.Left = triangle35_1.Left
                                            triangle35_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            'triangle du haut
            If trg3 = 1 Then
                ' The third neighbour in this try is a side piece 30 units to the right, checked
                ' on its g edge. So trh3 and chiffre4g fill the third row, not a piece above.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle35_6.Left + 30 = ctrl3.Left And triangle35_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle35_6.Top = triangle35_1.Top
                                            triangle35_6.Left = triangle35_1.Left
                                            triangle35_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            'triangle du bas fin
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle35_6.Top = ctrl4.Top And triangle35_6.Left = ctrl4.Left And ctrl4.Name <> "triangle35_6" Then
                                    triangle35_6.Enabled = True
                                    triangle35_6.Top = triangle35_1.Top
                                    triangle35_6.Left = triangle35_1.Left
                                    triangle35_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            'parre calcul bas
            If trg3 = 1 Then
                ' This try's form pairs chiffre2b with chiffre1h first, then the left neighbour's
                ' chiffre3d with chiffre1g, then the right neighbour's chiffre4g with chiffre1d.
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                ' The second row appears only if the left neighbour matched on its d edge.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If
                ' The third row appears only if the right neighbour matched on its g edge.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If
                ' Missing rows and, when both are missing, the total are blanked with "/" and
                ' disabled.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                ' The m prefixes follow the same rule as the other forms, applied to trd3 and
                ' trh3.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
            'triangle du bas fin
        End If
        'triangle du bas fin
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle35_6.Top = triangle35_1.Top
            triangle35_6.Left = triangle35_1.Left
        End If
        ' Each successful release raises the counter by exactly one, because the three flags are
        ' exclusive, and compteur shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
