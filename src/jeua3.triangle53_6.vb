' Handles the mouse release on the draggable tile triangle53_6 inside Panel1. A right-button
' release swaps this tile for triangle53_1; any other release tries to attach it beside a tile
' that is already placed. Up to three attempts run in a fixed order: to the right of a placed
' tile, to its left, then below it. Each later attempt runs only when the earlier ones found no
' slot. Each attempt snaps the tile, reads the codes of its other neighbours by exact coordinates,
' and passes keys and values through shared fields via couleur_triangle and chiffrage. A
' successful drop opens a calculseul form holding one to three operand pairs for the current
' operation and raises compteurtriangle, while a rejected drop sends the tile back to
' triangle53_1's position.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Apart from the right-button path, a release ends in one of two ways. Either the tile is back
    ''' at triangle53_1's coordinates, or it stays snapped, a calculseul form is shown and the
    ''' counter is raised.
    ''' </summary>
    Private Sub triangle53_6_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle53_6.MouseUpEvent
        ' Button 2 is the right button: this tile is hidden, and triangle53_1 is shown and raised
        ' in its place. The placement logic below does not run for this tile afterwards.
        If e.button = 2 Then
            triangle53_6.Visible = False
            triangle53_1.Visible = True
            triangle53_1.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A release of any other button except the right
        ' one still runs the placement logic below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Each attempt has three flags: trgN for the snap itself, and trdN and trhN for its second
        ' and third neighbour. They are cleared on every release so the checks below only reflect
        ' this drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed values on this tile. On the form, chiffre1g is paired with the tile
        ' on its left, chiffre1d with the tile on its right and chiffre1h with the tile above it,
        ' whichever attempt found those neighbours.
        chiffre1g = 1
        chiffre1d = 4
        chiffre1h = 1
        ' Attempt 1 looks for a placed odd-numbered tile (suffix _1, _3 or _5, numbers 1 to 61)
        ' with this tile dropped just to its right. Each generated name is found by walking all of
        ' Panel1's controls, so one scan makes 183 passes over the panel.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A tile counts as placed when it is disabled. The drop must also sit
                        ' higher than socle1's top minus one tile height, so a tile released at or
                        ' below that line never snaps here.
                        If ctrl.Enabled = False And triangle53_6.Top < socle1.Top - triangle1_1.Height Then
                            ' The 8-letter "triangle" prefix is skipped, so Mid returns the rest
                            ' of the name. For "triangle12_3" that is "12_3", giving the key
                            ' "coul12_3d". couleur_triangle takes no arguments, so the key goes in
                            ' through couleur1 and the code then tests couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is 10 pixels either way around the slot 30 pixels
                            ' right of ctrl. With ctrl at Left 100, Top 200, a drop at Left 137,
                            ' Top 205 gives 137 - 130 = 7 and 205 - 200 = 5. Both are inside, so
                            ' the tile moves to Left 130, Top 200.
                            If triangle53_6.Top - ctrl.Top <= 10 And triangle53_6.Top - ctrl.Top >= -10 And triangle53_6.Left - (ctrl.Left + 30) <= 10 And triangle53_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The d code of the placed tile must be 1 to 4. Any other value,
                                ' with the drop inside the window, rejects the drop. A placed tile
                                ' outside the window never rejects.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage also takes its key through a field (chiffre), and
                                    ' its value is read from chiffred. That value becomes the
                                    ' first operand of row 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle53_6.Top = ctrl.Top
                                    triangle53_6.Left = ctrl.Left + 30
                                    ' Disabling marks this tile as placed, the state every scan in
                                    ' this method looks for. The scan does not stop here, so a
                                    ' later control whose window also holds the new position would
                                    ' snap again and overwrite chiffre2d.
                                    triangle53_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Exit Sub here skips the other attempts, the form and the
                                    ' counter.
                                    triangle53_6.Top = triangle53_1.Top
                                    triangle53_6.Left = triangle53_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This is the second check of attempt 1. A placed odd tile exactly 30 pixels to the right,
        ' on the same Top, must carry a g code of 1 or 4. Exact equality is used because this tile
        ' was just moved to coordinates taken from a placed tile.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle53_6.Left + 30 = ctrl2.Left And triangle53_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' A found neighbour fills row 2 of the form; no tile at
                                        ' that spot simply leaves trd1 at 0 and is not an error.
                                        trd1 = 1
                                    Else
                                        ' A present but mismatching neighbour undoes the snap. The
                                        ' position is reset and the tile is re-enabled so it can
                                        ' be dragged again, and the method ends with no form and
                                        ' no count.
                                        triangle53_6.Top = triangle53_1.Top
                                        triangle53_6.Left = triangle53_1.Left
                                        triangle53_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This is the third check of attempt 1. A placed odd tile exactly 53 pixels above must
        ' have a b code of 3 or 4, and it supplies chiffre4b for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle53_6.Top - 53 = ctrl3.Top And triangle53_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Rejection works as for the right-hand neighbour: undo
                                        ' the snap, re-enable, stop.
                                        triangle53_6.Top = triangle53_1.Top
                                        triangle53_6.Left = triangle53_1.Left
                                        triangle53_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This overlap check covers the even-numbered tiles (_2, _4, _6). If another placed even
        ' tile sits at exactly this position, the drop is undone. It runs even when attempt 1
        ' found no slot.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test leaves out this tile itself. After snapping it is
                            ' disabled and always shares its own coordinates, so without the test
                            ' every snap would be undone.
                            If triangle53_6.Top = ctrl4.Top And triangle53_6.Left = ctrl4.Left And ctrl4.Name <> "triangle53_6" Then
                                triangle53_6.Enabled = True
                                triangle53_6.Top = triangle53_1.Top
                                triangle53_6.Left = triangle53_1.Left
                                triangle53_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This builds the exercise form for attempt 1. Row 1 pairs chiffre2d with chiffre1g, row 2
        ' pairs chiffre3g with chiffre1d, and row 3 pairs chiffre4b with chiffre1h. The sign comes
        ' from operation: 1 +, 2 -, 3 x, 4 :. Any other value leaves the operand labels of the
        ' rows unset.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            ' Show is not modal, so it returns at once and the labels filled below appear on the
            ' open form. Each successful drop opens a new instance.
            calculseul1.Show()
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so chiffre2d = 3 with chiffre1g = 1
                ' reads 3 - 1. With equal values the Else branch puts chiffre1g first, which shows
                ' the same numbers.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize with no argument reseeds from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so Rnd * 2 + 1 lies in [1, 3) and Int gives 1 or
                ' 2 with equal odds. With 1 the neighbour's value comes first; with 2 the factors
                ' are swapped.
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For division the larger value is also put first, as for subtraction.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a neighbour to the right was found, using the same
            ' per-operation ordering rules as row 1.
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
                    mul = Int(Rnd() * 2 + 1)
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
            ' Row 3 uses the tile above and the same ordering rules. Operations 3 and 4 sit one
            ' Else deeper here, but the cases chosen are the same as in row 2.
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
                Else
                    If operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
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
            End If
            ' A row with no neighbour shows "/" in both operands and in its result box. The box is
            ' disabled so nothing can be typed into it.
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
            ' When only row 1 is active, the total box is filled with "/" and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of an active row is prefixed with
            ' nombrechiffre and " x". For example, it reads "3 x" when nombrechiffre is 3. Row 1
            ' always gets the prefix; rows 2 and 3 only when their neighbour was found.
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
        ' Attempt 2 runs only when attempt 1 found no slot. It uses the same scan, but the slot
        ' lies 30 pixels left of the placed tile and that tile's g code must be 1 or 4. A
        ' rejection here also stops the method before attempt 3.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle53_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For a placed tile at Left 100, the slot is Left 70. A drop at
                                ' Left 62 gives 62 - 70 = -8, inside the 10-pixel window.
                                If triangle53_6.Top - ctrl.Top <= 10 And triangle53_6.Top - ctrl.Top >= -10 And triangle53_6.Left - (ctrl.Left - 30) <= 10 And triangle53_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle53_6.Top = ctrl.Top
                                        triangle53_6.Left = ctrl.Left - 30
                                        triangle53_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt and is never cleared
                                        ' within this method.
                                        gauche = 1
                                    Else
                                        triangle53_6.Top = triangle53_1.Top
                                        triangle53_6.Left = triangle53_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This is the second check of attempt 2. A placed odd tile exactly 30 pixels to the
            ' left, on the same Top, must carry a d code of 1 to 4, and it supplies chiffre3d for
            ' row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle53_6.Left - 30 = ctrl2.Left And triangle53_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A mismatching left neighbour undoes the snap,
                                            ' re-enables the tile and ends the method.
                                            triangle53_6.Top = triangle53_1.Top
                                            triangle53_6.Left = triangle53_1.Left
                                            triangle53_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the third check of attempt 2: the tile exactly 53 pixels above, with a b
            ' code of 3 or 4. It writes the same chiffre4b field as attempt 1, which is safe to
            ' share since only one attempt can snap per release.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle53_6.Top - 53 = ctrl3.Top And triangle53_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle53_6.Top = triangle53_1.Top
                                            triangle53_6.Left = triangle53_1.Left
                                            triangle53_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap check is the same as the one after attempt 1, repeated for a tile
            ' snapped by attempt 2. Its self-exclusion by name is needed for the same reason.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_6.Top = ctrl4.Top And triangle53_6.Left = ctrl4.Left And ctrl4.Name <> "triangle53_6" Then
                                    triangle53_6.Enabled = True
                                    triangle53_6.Top = triangle53_1.Top
                                    triangle53_6.Left = triangle53_1.Left
                                    triangle53_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The attempt 2 form mirrors the first one. Row 1 pairs chiffre2g with chiffre1d, row
            ' 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2g = 2 and chiffre1d = 4, 2 > 4 is false, so the row shows 4 -
                    ' 2.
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
                    mul = Int(Rnd() * 2 + 1)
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
                ' Row 2 of this form uses the left neighbour's value against chiffre1g.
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
                        mul = Int(Rnd() * 2 + 1)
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
                ' Row 3 uses the tile above against chiffre1h, with the same ordering rules.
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
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(Rnd() * 2 + 1)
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
                End If
                ' These are the placeholders for missing rows, handled as on the first form.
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
                ' This repeats the nombrechiffre prefixes for the active rows of this form.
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
        ' Attempt 3 runs only when neither side slot matched. The slot lies directly below a
        ' placed tile, at ctrl.Top + 53 on the same Left, and that tile's b code must be 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle53_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' For a placed tile at Top 200, Left 100, a drop at Top 260, Left
                                ' 95 gives 260 - 200 - 53 = 7 and 95 - 100 = -5. Both are inside,
                                ' so the tile snaps to Top 253, Left 100.
                                If triangle53_6.Top - ctrl.Top - 53 <= 10 And triangle53_6.Top - ctrl.Top - 53 >= -10 And triangle53_6.Left - (ctrl.Left) <= 10 And triangle53_6.Left - (ctrl.Left) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle53_6.Top = ctrl.Top + 53
                                        triangle53_6.Left = ctrl.Left
                                        triangle53_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle53_6.Top = triangle53_1.Top
                                        triangle53_6.Left = triangle53_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This is the second check of attempt 3. A placed odd tile exactly 30 pixels to the
            ' left, with a d code of 1 to 4, gives chiffre3d for row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle53_6.Left - 30 = ctrl2.Left And triangle53_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle53_6.Top = triangle53_1.Top
                                            triangle53_6.Left = triangle53_1.Left
                                            triangle53_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the third check of attempt 3. It looks for the tile exactly 30 pixels to the
            ' right, with a g code of 1 or 4, rather than above, because the snap target already
            ' sits above. It fills chiffre4g for row 3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle53_6.Left + 30 = ctrl3.Left And triangle53_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            ' A mismatching right neighbour undoes the snap and
                                            ' ends the method, as in the other checks.
                                            triangle53_6.Top = triangle53_1.Top
                                            triangle53_6.Left = triangle53_1.Left
                                            triangle53_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap check is repeated for a tile snapped by attempt 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_6.Top = ctrl4.Top And triangle53_6.Left = ctrl4.Left And ctrl4.Name <> "triangle53_6" Then
                                    triangle53_6.Enabled = True
                                    triangle53_6.Top = triangle53_1.Top
                                    triangle53_6.Left = triangle53_1.Left
                                    triangle53_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In the attempt 3 form, row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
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
                    mul = Int(Rnd() * 2 + 1)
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
                ' Row 2 of this form uses the left neighbour against chiffre1g, under the same
                ' operation rules.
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
                        mul = Int(Rnd() * 2 + 1)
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
                ' Row 3 uses the right neighbour against chiffre1d. The larger-first rule for
                ' subtraction and division still applies.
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
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(Rnd() * 2 + 1)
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
                End If
                ' Missing rows get "/" and disabled boxes, and the total is disabled only when
                ' both rows 2 and 3 are missing.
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
                ' The nombrechiffre prefixes for this form follow the same row rules as the other
                ' two.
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
        ' No attempt snapped and nothing rejected the drop, for example when it landed away from
        ' every slot. The tile is sent back to triangle53_1's coordinates.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle53_6.Top = triangle53_1.Top
            triangle53_6.Left = triangle53_1.Left
        End If
        ' The counter rises by exactly one per successful drop, whichever attempt snapped, and
        ' compteur shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
