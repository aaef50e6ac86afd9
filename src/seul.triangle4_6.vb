' Handles the release of the draggable piece triangle4_6 on Panel1. A right click swaps it for
' triangle4_1; otherwise the piece is snapped beside a placed piece, and arithmetic rows are built
' for a new calculseul form. Three anchor attempts run in order: right of a neighbour, left of it,
' then 53 pixels below it, and each runs only if the earlier ones failed. After anchoring, the
' other sides are tested against exact neighbours and the slot is checked for overlap before the
' form opens and the counter rises. Data moves through shared fields: couleur1 and chiffre are set
' before couleur_triangle and chiffrage run, and their results are read straight after.
Partial Public Class seul
    Inherits Form

#Region "Triangle_4_6"

    ''' <summary>
    ''' Every snap test below compares positions in Panel1 pixels. A neighbour to the side sits 30
    ''' pixels away horizontally, and one above or below sits 53 pixels away vertically, so all
    ''' coordinates compared here follow that spacing.
    ''' </summary>
    Private Sub triangle4_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle4_6.MouseUpEvent
        ' With the right button, triangle4_6 is hidden and triangle4_1 is shown in its place.
        ' Placement is not checked below for triangle4_6.
        If e.button = 2 Then
            triangle4_6.Visible = False
            triangle4_1.Visible = True
            ' BringToFront puts triangle4_1 above any overlapping controls in the panel so it can
            ' be seen and grabbed.
            triangle4_1.BringToFront()
            ' Leaving here skips all snapping, so a right click never opens a form or raises the
            ' counter.
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown; any button other than 1 or 2 still runs the placement
        ' logic below with _mouseDown unchanged.
        If e.button = 1 Then _mouseDown = False

        ' These flags are not locals, so each release clears what the previous one left. trg1,
        ' trg2 and trg3 record which of the three anchor attempts succeeded. The trd and trh flags
        ' of the same number record whether the second and third side of that attempt also matched
        ' a neighbour, and they decide which rows of the form are filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers on this piece's own sides, g, d and h. Each one is the fixed
        ' operand paired with the number read from the touching side of a neighbour, for example
        ' chiffre1g with the neighbour's d value in the first attempt.
        chiffre1g = 1
        chiffre1d = 8
        chiffre1h = 6
        ' First attempt: find a placed piece that triangle4_6 was dropped just to the right of.
        ' The loops build each of the 183 names from triangle1_1 to triangle61_5, with odd
        ' suffixes only, and the inner loop looks through every control in Panel1 for the one with
        ' that name.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled controls are treated as pieces already on the board; this
                        ' handler itself disables triangle4_6 when it snaps. The height test only
                        ' allows snapping when the piece was released at least one triangle height
                        ' above socle1.
                        If ctrl.Enabled = False And triangle4_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of triangle, so for
                            ' triangle12_3 couleur1 becomes coul12_3d, naming the d side of that
                            ' neighbour.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur is tested after this call, so couleur1 has to be set first.
                            ' The call runs for every disabled candidate, before the distance test
                            ' below.
                            couleur_triangle()
                            ' This allows a tolerance of 10 pixels on each axis around the slot 30
                            ' pixels right of the neighbour. Example: a neighbour at Left 200, Top
                            ' 100 and a drop at Left 235, Top 95 give 235 - 230 = 5 and 95 - 100 =
                            ' -5, both within range, so the piece snaps.
                            If triangle4_6.Top - ctrl.Top <= 10 And triangle4_6.Top - ctrl.Top >= -10 And triangle4_6.Left - (ctrl.Left + 30) <= 10 And triangle4_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The neighbour's d side must report 3 or 4 for the pieces to fit;
                                ' any other value rejects the drop.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage reads the name in chiffre, and its result is taken
                                    ' from chiffred, so chiffre must be set just before the call.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot is what lets the later neighbour
                                    ' and overlap tests use plain equality instead of a tolerance.
                                    ' In the example above, the piece lands at Top 100, Left 230.
                                    triangle4_6.Top = ctrl.Top
                                    triangle4_6.Left = ctrl.Left + 30
                                    ' Disabling the piece here makes it count as placed. The later
                                    ' rejections at the right, left and upper neighbour tests
                                    ' enable it again.
                                    triangle4_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A near neighbour with the wrong value sends the piece back
                                    ' to the position of triangle4_1 and ends the handler, so no
                                    ' form opens and the counter stays as it was.
                                    triangle4_6.Top = triangle4_1.Top
                                    triangle4_6.Left = triangle4_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second side of the first attempt: a placed piece exactly 30 pixels to the right of the
        ' snapped triangle4_6, whose g side meets this piece's d side. No tolerance is needed
        ' because both positions are already on the grid.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle4_6.Left + 30 = ctrl2.Left And triangle4_6.Top = ctrl2.Top Then
                                    ' Here 1 or 4 is accepted. On success, the neighbour's g
                                    ' number is kept in chiffre3g for the second form row.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection happens after the piece was snapped and
                                        ' disabled, so it is also enabled again before being sent
                                        ' back. The first side's match is dropped with it, since
                                        ' no form is opened.
                                        triangle4_6.Top = triangle4_1.Top
                                        triangle4_6.Left = triangle4_1.Left
                                        triangle4_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third side of the first attempt: a placed piece exactly 53 pixels above at the same
        ' Left, whose b side meets this piece's h side. A value of 2 or 4 is accepted, and its
        ' number goes to chiffre4b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle4_6.Top - 53 = ctrl3.Top And triangle4_6.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle4_6.Top = triangle4_1.Top
                                        triangle4_6.Left = triangle4_1.Left
                                        triangle4_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check on the even-suffixed names _2, _4 and _6: if a disabled piece already sits
        ' at exactly this position, the drop is undone. It runs whether or not the first attempt
        ' anchored the piece, and its Exit Sub comes before the form is created, so an occupied
        ' slot never yields a form.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle4_6 is itself an even-suffixed control and is disabled after
                            ' snapping, so its own name is excluded; otherwise it would always
                            ' find itself.
                            If triangle4_6.Top = ctrl4.Top And Me.triangle4_6.Left = ctrl4.Left And ctrl4.Name <> "triangle4_6" Then
                                triangle4_6.Enabled = True
                                triangle4_6.Top = triangle4_1.Top
                                triangle4_6.Left = triangle4_1.Left
                                triangle4_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Only a successful anchor opens a form. Timer2 is started and valide set to 1 every time
        ' a form is opened in this handler.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign of all three rows: 1 gives +, 2 gives -, 3 gives x and 4
            ' gives :. Addition keeps the neighbour's number first, subtraction and division put
            ' the larger number first, and multiplication picks the order at random.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' With chiffre2d at 3 and chiffre1g at 1, the row reads 3 - 1. When the two are
                ' equal, the Else branch puts chiffre1g first, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is
                ' either 1 or 2 with equal chance, choosing which operand is written first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' The second row exists only when the right neighbour matched. It pairs that
            ' neighbour's g number with this piece's d number, 8, using the same ordering rules as
            ' the first row.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' The third row pairs the upper neighbour's b number with this piece's h number, 6,
            ' and is filled only when trh1 is set.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' Rows with no matching neighbour get / in their operands and result box, and the
            ' result box is disabled so nothing can be entered there.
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
            ' When only the first row exists, the total field is also marked with / and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' With chiffremultiple at 1, each operand label of a filled row gets nombrechiffre
            ' followed by x; rows left empty keep their labels untouched.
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

        ' Second attempt, reached only when the first found no anchor: the piece was dropped just
        ' to the left of a placed neighbour, so this piece's d side meets the neighbour's g side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle4_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The same 10-pixel tolerance applies, now around the slot 30
                                ' pixels left of the neighbour. With a neighbour at Left 200 the
                                ' target Left is 170, and a drop at 163 gives -7, which is
                                ' accepted.
                                If triangle4_6.Top - ctrl.Top <= 10 And triangle4_6.Top - ctrl.Top >= -10 And triangle4_6.Left - (ctrl.Left - 30) <= 10 And triangle4_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle4_6.Top = ctrl.Top
                                        triangle4_6.Left = ctrl.Left - 30
                                        triangle4_6.Enabled = False
                                        trg2 = 1
                                        ' Within this handler, gauche is set only here, on a
                                        ' successful left-side anchor, and it is not cleared with
                                        ' the other flags at the start.
                                        gauche = 1
                                    Else
                                        triangle4_6.Top = triangle4_1.Top
                                        triangle4_6.Left = triangle4_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second side of this attempt: a placed piece exactly 30 pixels to the left, whose d
            ' side (3 or 4) meets this piece's g side; its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle4_6.Left - 30 = ctrl2.Left And triangle4_6.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle4_6.Top = triangle4_1.Top
                                            triangle4_6.Left = triangle4_1.Left
                                            triangle4_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third side: the piece exactly 53 pixels above, as in the first attempt, filling
            ' chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle4_6.Top - 53 = ctrl3.Top And triangle4_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle4_6.Top = triangle4_1.Top
                                            triangle4_6.Left = triangle4_1.Left
                                            triangle4_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated because this attempt may have moved the piece to a new
            ' slot.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle4_6.Top = ctrl4.Top And Me.triangle4_6.Left = ctrl4.Left And ctrl4.Name <> "triangle4_6" Then
                                    triangle4_6.Enabled = True
                                    triangle4_6.Top = triangle4_1.Top
                                    triangle4_6.Left = triangle4_1.Left
                                    triangle4_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form rows for this attempt pair the anchor's g number with chiffre1d, the left
            ' neighbour's d number with chiffre1g, and the upper neighbour's b number with
            ' chiffre1h. They follow the same sign and ordering rules as the first attempt.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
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
                    mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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
                ' As in the first attempt, rows without a neighbour are marked with / and their
                ' result boxes disabled.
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
                ' Operand labels are filled only for the rows that exist, matching the first
                ' attempt.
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

        ' Third attempt, reached only when both side attempts failed: the piece was dropped about
        ' 53 pixels below a placed neighbour, whose b side meets this piece's h side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle4_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The vertical offset is removed before the tolerance test.
                                ' Example: a neighbour at Top 100, Left 200 and a drop at Top 158,
                                ' Left 195 give 158 - 100 - 53 = 5 and -5, so the piece snaps to
                                ' Top 153, Left 200.
                                If triangle4_6.Top - ctrl.Top - 53 <= 10 And triangle4_6.Top - ctrl.Top - 53 >= -10 And triangle4_6.Left - ctrl.Left <= 10 And triangle4_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle4_6.Top = ctrl.Top + 53
                                        triangle4_6.Left = ctrl.Left
                                        triangle4_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle4_6.Top = triangle4_1.Top
                                        triangle4_6.Left = triangle4_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Here the left neighbour's d side is checked first and stored as chiffre3d, then the
            ' right neighbour's g side as chiffre4g. So trd3 marks the left neighbour and trh3 the
            ' right one, unlike the first two attempts, where trh marks the piece above.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle4_6.Left - 30 = ctrl2.Left And triangle4_6.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle4_6.Top = triangle4_1.Top
                                            triangle4_6.Left = triangle4_1.Left
                                            triangle4_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right neighbour: exactly 30 pixels to the right, and its g side must be 1 or 4.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle4_6.Left + 30 = ctrl3.Left And triangle4_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle4_6.Top = triangle4_1.Top
                                            triangle4_6.Left = triangle4_1.Left
                                            triangle4_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check runs again for the slot chosen by this attempt.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle4_6.Top = ctrl4.Top And Me.triangle4_6.Left = ctrl4.Left And ctrl4.Name <> "triangle4_6" Then
                                    triangle4_6.Enabled = True
                                    triangle4_6.Top = triangle4_1.Top
                                    triangle4_6.Left = triangle4_1.Left
                                    triangle4_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows for this attempt pair the upper anchor's b number with chiffre1h, the left
            ' neighbour's d number with chiffre1g, and the right neighbour's g number with
            ' chiffre1d.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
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
                    mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Missing rows are marked and disabled the same way as in the other attempts.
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
        End If

        ' No attempt anchored the piece, so it goes back to the position of triangle4_1, and this
        ' path ends without a form.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle4_6.Top = triangle4_1.Top
            triangle4_6.Left = triangle4_1.Left
        End If
        ' Only a completed placement reaches this point with a flag set, because every neighbour
        ' rejection leaves the handler earlier. The counter rises once per successful drop and is
        ' shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

#End Region

End Class
