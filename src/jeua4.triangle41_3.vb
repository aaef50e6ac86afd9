' Handles the release of the draggable triangle piece triangle41_3 on Panel1. It either snaps the
' piece next to a placed piece or sends it back to where triangle41_2 sits. Three placements are
' tried in turn: right of a placed piece's d side, left of its g side, and resting above its h
' side; the first one that snaps wins. Each try reads a neighbour's side by setting couleur1 and
' calling couleur_triangle(), then gets its number by setting chiffre and calling chiffrage(), and
' keeps the results in form-level fields. After a snap the handler checks the other touching
' neighbours and rejects an overlap, then opens a calculseul window with one exercise row per
' touching side and advances the placed-piece counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every scan recognises placed pieces by Enabled = False, so disabling triangle41_3 on a snap
    ''' is what marks it as placed. Every rejection instead moves it onto triangle41_2's Top and
    ''' Left, which this handler uses as the spot to return to.
    ''' </summary>
    Private Sub triangle41_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle41_3.MouseUpEvent
        ' The right button swaps in triangle41_4 and brings it to the front. The placement check
        ' below does not run for triangle41_3.
        If e.button = 2 Then
            Me.triangle41_3.Visible = False
            Me.triangle41_4.Visible = True
            Me.triangle41_4.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. A release with any other button except 2 still runs the
        ' full placement check and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are form-level, so they are reset on every release; otherwise a neighbour
        ' found on an earlier drop would carry into this one. The digit 1, 2 or 3 tells which of
        ' the three tries set the flag.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this piece's own sides. In the exercise rows below,
        ' chiffre1g pairs with the neighbour facing its g side, chiffre1d with the one facing its
        ' d side, and chiffre1b with the piece 53 pixels below.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1b = 5

        ' First try: this piece sits to the right of a placed piece. Candidate names run from
        ' triangle1_2 to triangle61_6 with even suffixes only. Each name is found by walking all
        ' of Panel1's controls, so this costs 183 passes over the panel.
        For a = 1 To 61

            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only placed pieces whose Top is more than one piece height above socle1
                        ' qualify. For example, with socle1.Top = 400 and a height of 53, ctrl.Top
                        ' must be below 347.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_4" gives couleur1 = "coul12_4d". The tests below read
                            ' couleur right after couleur_triangle(), so couleur1 has to be set
                            ' before the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' This allows a ±10 pixel tolerance around the spot 30 pixels right of
                            ' the placed piece on the same Top. With ctrl at Top 100 and Left 200
                            ' the target is (100, 230); a drop at (106, 224) gives differences 6
                            ' and -6, so the piece snaps.
                            If (triangle41_3.Top - ctrl.Top <= 10 And triangle41_3.Top - ctrl.Top >= -10) And (triangle41_3.Left - (ctrl.Left + 30) <= 10 And triangle41_3.Left - (ctrl.Left + 30) >= -10) Then

                                ' Only couleur 1 or 4 lets this piece join a d side. Any other
                                ' value sends the piece back to triangle41_2's position and ends
                                ' the handler, so the other two tries are never attempted.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre must name the same side before chiffrage() runs,
                                    ' because chiffred is read straight after it. The snap then
                                    ' sets the exact grid position, so the neighbour tests that
                                    ' follow can use plain equality.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle41_3.Top = ctrl.Top
                                    triangle41_3.Left = ctrl.Left + 30
                                    ' The scans only consider disabled pieces, so disabling the
                                    ' piece marks it as placed. trg1 then gates the two neighbour
                                    ' checks and the exercise window below.
                                    triangle41_3.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle41_3.Top = triangle41_2.Top
                                    triangle41_3.Left = triangle41_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the piece snapped, this looks for a placed piece exactly 30 pixels to its right on
        ' the same Top and reads that piece's g side. There is no tolerance here, so only a piece
        ' on that exact spot counts.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle41_3.Left + 30 = ctrl2.Left And triangle41_3.Top = ctrl2.Top Then
                                    ' A g side accepts any couleur from 1 to 4, which is wider
                                    ' than the 1 or 4 allowed on a d side. Any other value undoes
                                    ' the snap and re-enables the piece, so it is no longer
                                    ' treated as placed.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle41_3.Top = triangle41_2.Top
                                        triangle41_3.Left = triangle41_2.Left
                                        triangle41_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' This looks straight below for a placed piece with a Top exactly 53 greater and an equal
        ' Left, reading its h side. Only couleur 2 or 4 is accepted there, and the number goes to
        ' chiffre4h.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle41_3.Top + 53 = ctrl3.Top And triangle41_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle41_3.Top = triangle41_2.Top
                                        triangle41_3.Left = triangle41_2.Left
                                        triangle41_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap test covers odd-suffixed pieces triangle1_1 to triangle61_5. If a placed
        ' one occupies exactly this Top and Left, the drop is invalid and the piece returns
        ' re-enabled before any window opens or the counter changes. A snapped triangle41_3 is
        ' itself disabled and odd-suffixed, so it is excluded by name. The test runs even when
        ' trg1 is 0.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle41_3.Top = ctrl4.Top And triangle41_3.Left = ctrl4.Left And ctrl4.Name <> "triangle41_3" Then
                                triangle41_3.Enabled = True
                                triangle41_3.Top = triangle41_2.Top
                                triangle41_3.Left = triangle41_2.Left
                                triangle41_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Each accepted drop in this try opens one new calculseul window. The window is shown
        ' before its fields are written. Each row holds a neighbour's number, this piece's number
        ' on the touching side, and a sign chosen by operation.
        If trg1 = 1 Then

            Dim c_calculseul1 As New calculseul

            c_calculseul1.Show()

            ' Row 1 pairs the left neighbour's d number with chiffre1g. Operation 1 adds in a
            ' fixed order; 2 and 4 put the larger value first; 3 picks the order at random. With
            ' chiffre2d = 3 and operation 2 the row reads 3 - 1. Any other operation value writes
            ' nothing to row 1.
            If operation = 1 Then
                c_calculseul1.chiffre1.Text = chiffre2d
                c_calculseul1.chiffre2.Text = chiffre1g
                c_calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' When the two values are equal the Else branch runs, which produces the same text
                ' either way.
                If chiffre2d > chiffre1g Then
                    c_calculseul1.chiffre1.Text = chiffre2d
                    c_calculseul1.chiffre2.Text = chiffre1g
                Else
                    c_calculseul1.chiffre1.Text = chiffre1g
                    c_calculseul1.chiffre2.Text = chiffre2d
                End If
                c_calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Since Rnd() is at least 0 and below 1,
                ' Int(2 * Rnd() + 1) yields 1 or 2. For example, Rnd() = 0.7 gives Int(2.4) = 2,
                ' so this piece's number is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    c_calculseul1.chiffre1.Text = chiffre2d
                    c_calculseul1.chiffre2.Text = chiffre1g
                Else
                    c_calculseul1.chiffre1.Text = chiffre1g
                    c_calculseul1.chiffre2.Text = chiffre2d
                End If
                c_calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    c_calculseul1.chiffre1.Text = chiffre2d
                    c_calculseul1.chiffre2.Text = chiffre1g
                Else
                    c_calculseul1.chiffre1.Text = chiffre1g
                    c_calculseul1.chiffre2.Text = chiffre2d
                End If
                c_calculseul1.signe1.Text = ":"
            End If

            ' Row 2 is written only when a right-hand neighbour was found. It pairs that
            ' neighbour's g number chiffre3g with chiffre1d, using the same order rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then
                    c_calculseul1.chiffre3.Text = chiffre3g
                    c_calculseul1.chiffre4.Text = chiffre1d
                    c_calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        c_calculseul1.chiffre3.Text = chiffre3g
                        c_calculseul1.chiffre4.Text = chiffre1d
                    Else

                        c_calculseul1.chiffre3.Text = chiffre1d
                        c_calculseul1.chiffre4.Text = chiffre3g
                    End If
                    c_calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        c_calculseul1.chiffre3.Text = chiffre3g
                        c_calculseul1.chiffre4.Text = chiffre1d
                    Else

                        c_calculseul1.chiffre3.Text = chiffre1d
                        c_calculseul1.chiffre4.Text = chiffre3g
                    End If
                    c_calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        c_calculseul1.chiffre3.Text = chiffre3g
                        c_calculseul1.chiffre4.Text = chiffre1d
                    Else

                        c_calculseul1.chiffre3.Text = chiffre1d
                        c_calculseul1.chiffre4.Text = chiffre3g
                    End If
                    c_calculseul1.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the number of the piece below, chiffre4h, with chiffre1b = 5. For
            ' operation 2 with chiffre4h = 2, the larger 5 goes first and the row reads 5 - 2.
            If trh1 = 1 Then
                If operation = 1 Then
                    c_calculseul1.chiffre5.Text = chiffre4h
                    c_calculseul1.chiffre6.Text = chiffre1b
                    c_calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        c_calculseul1.chiffre5.Text = chiffre4h
                        c_calculseul1.chiffre6.Text = chiffre1b
                    Else
                        c_calculseul1.chiffre5.Text = chiffre1b
                        c_calculseul1.chiffre6.Text = chiffre4h
                    End If
                    c_calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        c_calculseul1.chiffre5.Text = chiffre4h
                        c_calculseul1.chiffre6.Text = chiffre1b
                    Else

                        c_calculseul1.chiffre5.Text = chiffre1b
                        c_calculseul1.chiffre6.Text = chiffre4h
                    End If
                    c_calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        c_calculseul1.chiffre5.Text = chiffre4h
                        c_calculseul1.chiffre6.Text = chiffre1b
                    Else
                        c_calculseul1.chiffre5.Text = chiffre1b
                        c_calculseul1.chiffre6.Text = chiffre4h
                    End If
                    c_calculseul1.signe3.Text = ":"
                End If

            End If

            ' A row with no neighbour shows "/" in its number slots and in resultat2 or resultat3,
            ' and that box is disabled. total is disabled only when row 1 is the sole exercise.
            If trd1 = 0 Then
                c_calculseul1.chiffre3.Text = "/"
                c_calculseul1.chiffre4.Text = "/"
                c_calculseul1.resultat2.Text = "/"
                c_calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                c_calculseul1.chiffre5.Text = "/"
                c_calculseul1.chiffre6.Text = "/"
                c_calculseul1.resultat3.Text = "/"
                c_calculseul1.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                c_calculseul1.total.Text = "/"
                c_calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's two m labels show nombrechiffre
            ' followed by " x". m1 and m2 always belong to row 1; the others are written only for
            ' rows that have a neighbour.
            If chiffremultiple = 1 Then
                c_calculseul1.m1.Text = nombrechiffre & " x"
                c_calculseul1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    c_calculseul1.m3.Text = nombrechiffre & " x"
                    c_calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    c_calculseul1.m5.Text = nombrechiffre & " x"
                    c_calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second try, run only when the first did not snap: this piece sits to the left of a
        ' placed piece. The target spot is 30 pixels left of it, and the placed piece's g side is
        ' read.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The same ±10 tolerance applies. With ctrl at (100, 200) the
                                ' target is (100, 170); a drop at (95, 178) gives differences -5
                                ' and 8, so the piece snaps.
                                If (triangle41_3.Top - ctrl.Top <= 10 And triangle41_3.Top - ctrl.Top >= -10) And (triangle41_3.Left - (ctrl.Left - 30) <= 10 And triangle41_3.Left - (ctrl.Left - 30) >= -10) Then

                                    ' A g side accepts couleur 1 to 4, and a success also sets
                                    ' gauche. Any other value returns the piece and ends the
                                    ' handler, so the third try is not attempted.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle41_3.Top = ctrl.Top
                                        triangle41_3.Left = ctrl.Left - 30
                                        triangle41_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle41_3.Top = triangle41_2.Top
                                        triangle41_3.Left = triangle41_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This checks the other side for a placed piece exactly 30 pixels to the left, whose d
            ' side must be couleur 1 or 4; its number goes to chiffre3d for row 2. Otherwise the
            ' snap is undone and the piece re-enabled.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle41_3.Left - 30 = ctrl2.Left And triangle41_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle41_3.Top = triangle41_2.Top
                                            triangle41_3.Left = triangle41_2.Left
                                            triangle41_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This below-check matches the first try's: the same 53 pixel offset, the h side,
            ' couleur 2 or 4, and the result in chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle41_3.Top + 53 = ctrl3.Top And triangle41_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle41_3.Top = triangle41_2.Top
                                            triangle41_3.Left = triangle41_2.Left
                                            triangle41_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap test as in the first try, now against the position set by
            ' the second snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle41_3.Top = ctrl4.Top And triangle41_3.Left = ctrl4.Left And ctrl4.Name <> "triangle41_3" Then
                                    triangle41_3.Enabled = True
                                    triangle41_3.Top = triangle41_2.Top
                                    triangle41_3.Left = triangle41_2.Left
                                    triangle41_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This window mirrors the first with the sides swapped. Row 1 pairs chiffre2g with
            ' chiffre1d, because this piece's d side touches the placed piece.
            If trg2 = 1 Then

                Dim c_calculseul2 As New calculseul

                c_calculseul2.Show()

                If operation = 1 Then
                    c_calculseul2.chiffre1.Text = chiffre2g
                    c_calculseul2.chiffre2.Text = chiffre1d
                    c_calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        c_calculseul2.chiffre1.Text = chiffre2g
                        c_calculseul2.chiffre2.Text = chiffre1d
                    Else
                        c_calculseul2.chiffre1.Text = chiffre1d
                        c_calculseul2.chiffre2.Text = chiffre2g
                    End If
                    c_calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        c_calculseul2.chiffre1.Text = chiffre2g
                        c_calculseul2.chiffre2.Text = chiffre1d
                    Else
                        c_calculseul2.chiffre1.Text = chiffre1d
                        c_calculseul2.chiffre2.Text = chiffre2g
                    End If
                    c_calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        c_calculseul2.chiffre1.Text = chiffre2g
                        c_calculseul2.chiffre2.Text = chiffre1d
                    Else
                        c_calculseul2.chiffre1.Text = chiffre1d
                        c_calculseul2.chiffre2.Text = chiffre2g
                    End If
                    c_calculseul2.signe1.Text = ":"
                End If
                ' Row 2 here uses the neighbour 30 pixels to the left, pairing its chiffre3d with
                ' this piece's chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then
                        c_calculseul2.chiffre3.Text = chiffre3d
                        c_calculseul2.chiffre4.Text = chiffre1g
                        c_calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c_calculseul2.chiffre3.Text = chiffre3d
                            c_calculseul2.chiffre4.Text = chiffre1g
                        Else
                            c_calculseul2.chiffre3.Text = chiffre1g
                            c_calculseul2.chiffre4.Text = chiffre3d
                        End If
                        c_calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            c_calculseul2.chiffre3.Text = chiffre3d
                            c_calculseul2.chiffre4.Text = chiffre1g
                        Else
                            c_calculseul2.chiffre3.Text = chiffre1g
                            c_calculseul2.chiffre4.Text = chiffre3d
                        End If
                        c_calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c_calculseul2.chiffre3.Text = chiffre3d
                            c_calculseul2.chiffre4.Text = chiffre1g
                        Else
                            c_calculseul2.chiffre3.Text = chiffre1g
                            c_calculseul2.chiffre4.Text = chiffre3d
                        End If
                        c_calculseul2.signe2.Text = ":"
                    End If
                End If

                ' Row 3 pairs the piece below with this piece's b side, exactly as in the first
                ' window.
                If trh2 = 1 Then
                    If operation = 1 Then
                        c_calculseul2.chiffre5.Text = chiffre4h
                        c_calculseul2.chiffre6.Text = chiffre1b
                        c_calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            c_calculseul2.chiffre5.Text = chiffre4h
                            c_calculseul2.chiffre6.Text = chiffre1b
                        Else
                            c_calculseul2.chiffre5.Text = chiffre1b
                            c_calculseul2.chiffre6.Text = chiffre4h
                        End If
                        c_calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            c_calculseul2.chiffre5.Text = chiffre4h
                            c_calculseul2.chiffre6.Text = chiffre1b
                        Else
                            c_calculseul2.chiffre5.Text = chiffre1b
                            c_calculseul2.chiffre6.Text = chiffre4h
                        End If
                        c_calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            c_calculseul2.chiffre5.Text = chiffre4h
                            c_calculseul2.chiffre6.Text = chiffre1b
                        Else
                            c_calculseul2.chiffre5.Text = chiffre1b
                            c_calculseul2.chiffre6.Text = chiffre4h
                        End If
                        c_calculseul2.signe3.Text = ":"
                    End If
                End If

                ' The "/" filling and disabling follow the trd2 and trh2 flags from this try, not
                ' the first try's flags.
                If trd2 = 0 Then
                    c_calculseul2.chiffre3.Text = "/"
                    c_calculseul2.chiffre4.Text = "/"
                    c_calculseul2.resultat2.Text = "/"
                    c_calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    c_calculseul2.chiffre5.Text = "/"
                    c_calculseul2.chiffre6.Text = "/"
                    c_calculseul2.resultat3.Text = "/"
                    c_calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    c_calculseul2.total.Text = "/"
                    c_calculseul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    c_calculseul2.m1.Text = nombrechiffre & " x"
                    c_calculseul2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        c_calculseul2.m3.Text = nombrechiffre & " x"
                        c_calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        c_calculseul2.m5.Text = nombrechiffre & " x"
                        c_calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Third try, run only when neither side snap happened: this piece rests above a placed
        ' piece, whose h side is read.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The Top difference is offset by 53 and must land within ±10, and
                                ' Left must match within ±10. With ctrl at Top 300 and Left 200, a
                                ' drop at Top 250 and Left 204 gives 250 - 300 + 53 = 3 and 4, so
                                ' the piece snaps to Top 247, Left 200.
                                If triangle41_3.Top - ctrl.Top + 53 <= 10 And triangle41_3.Top - ctrl.Top + 53 >= -10 And triangle41_3.Left - ctrl.Left <= 10 And triangle41_3.Left - ctrl.Left >= -10 Then

                                    ' An h side accepts only couleur 2 or 4. chiffre2h then feeds
                                    ' row 1 against chiffre1b.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle41_3.Top = ctrl.Top - 53
                                        triangle41_3.Left = ctrl.Left
                                        triangle41_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle41_3.Top = triangle41_2.Top
                                        triangle41_3.Left = triangle41_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This looks for a left neighbour exactly 30 pixels left, reading its d side with
            ' couleur 1 or 4 accepted; the number is stored in chiffre3d for row 2. A rejection
            ' undoes the snap and re-enables the piece.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle41_3.Left - 30 = ctrl2.Left And triangle41_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle41_3.Top = triangle41_2.Top
                                            triangle41_3.Left = triangle41_2.Left
                                            triangle41_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This looks for a right neighbour exactly 30 pixels right on the same Top, reading
            ' its g side with couleur 1 to 4 accepted. Any other value undoes the snap and
            ' re-enables the piece.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle41_3.Left + 30 = ctrl3.Left And triangle41_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle41_3.Top = triangle41_2.Top
                                            triangle41_3.Left = triangle41_2.Left
                                            triangle41_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the overlap test for the position set by the third snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle41_3.Top = ctrl4.Top And triangle41_3.Left = ctrl4.Left And ctrl4.Name <> "triangle41_3" Then
                                    triangle41_3.Enabled = True
                                    triangle41_3.Top = triangle41_2.Top
                                    triangle41_3.Left = triangle41_2.Left
                                    triangle41_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the lower piece's h number chiffre2h with chiffre1b = 5. With chiffre2h
            ' = 8 and operation 4, the larger 8 goes first and the row reads 8 : 5.
            If trg3 = 1 Then
                Dim c_calculseul3 As New calculseul

                c_calculseul3.Show()

                If operation = 1 Then
                    c_calculseul3.chiffre1.Text = chiffre2h
                    c_calculseul3.chiffre2.Text = chiffre1b
                    c_calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        c_calculseul3.chiffre1.Text = chiffre2h
                        c_calculseul3.chiffre2.Text = chiffre1b
                    Else
                        c_calculseul3.chiffre1.Text = chiffre1b
                        c_calculseul3.chiffre2.Text = chiffre2h
                    End If
                    c_calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        c_calculseul3.chiffre1.Text = chiffre2h
                        c_calculseul3.chiffre2.Text = chiffre1b
                    Else
                        c_calculseul3.chiffre1.Text = chiffre1b
                        c_calculseul3.chiffre2.Text = chiffre2h
                    End If
                    c_calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        c_calculseul3.chiffre1.Text = chiffre2h
                        c_calculseul3.chiffre2.Text = chiffre1b
                    Else
                        c_calculseul3.chiffre1.Text = chiffre1b
                        c_calculseul3.chiffre2.Text = chiffre2h
                    End If
                    c_calculseul3.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbour's chiffre3d with this piece's chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        c_calculseul3.chiffre3.Text = chiffre3d
                        c_calculseul3.chiffre4.Text = chiffre1g
                        c_calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c_calculseul3.chiffre3.Text = chiffre3d
                            c_calculseul3.chiffre4.Text = chiffre1g
                        Else
                            c_calculseul3.chiffre3.Text = chiffre1g
                            c_calculseul3.chiffre4.Text = chiffre3d
                        End If
                        c_calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            c_calculseul3.chiffre3.Text = chiffre3d
                            c_calculseul3.chiffre4.Text = chiffre1g
                        Else
                            c_calculseul3.chiffre3.Text = chiffre1g
                            c_calculseul3.chiffre4.Text = chiffre3d
                        End If
                        c_calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c_calculseul3.chiffre3.Text = chiffre3d
                            c_calculseul3.chiffre4.Text = chiffre1g
                        Else
                            c_calculseul3.chiffre3.Text = chiffre1g
                            c_calculseul3.chiffre4.Text = chiffre3d
                        End If
                        c_calculseul3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        c_calculseul3.chiffre5.Text = chiffre4h
                        c_calculseul3.chiffre6.Text = chiffre1b
                        c_calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            c_calculseul3.chiffre5.Text = chiffre4h
                            c_calculseul3.chiffre6.Text = chiffre1b
                        Else
                            c_calculseul3.chiffre5.Text = chiffre1b
                            c_calculseul3.chiffre6.Text = chiffre4h
                        End If
                        c_calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            c_calculseul3.chiffre5.Text = chiffre4h
                            c_calculseul3.chiffre6.Text = chiffre1b
                        Else
                            c_calculseul3.chiffre5.Text = chiffre1b
                            c_calculseul3.chiffre6.Text = chiffre4h
                        End If
                        c_calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            c_calculseul3.chiffre5.Text = chiffre4h
                            c_calculseul3.chiffre6.Text = chiffre1b
                        Else
                            c_calculseul3.chiffre5.Text = chiffre1b
                            c_calculseul3.chiffre6.Text = chiffre4h
                        End If
                        c_calculseul3.signe3.Text = ":"
                    End If
                End If

                ' The "/" filling and disabling here follow this try's flags, trd3 and trh3.
                If trd3 = 0 Then
                    c_calculseul3.chiffre3.Text = "/"
                    c_calculseul3.chiffre4.Text = "/"
                    c_calculseul3.resultat2.Text = "/"
                    c_calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    c_calculseul3.chiffre5.Text = "/"
                    c_calculseul3.chiffre6.Text = "/"
                    c_calculseul3.resultat3.Text = "/"
                    c_calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    c_calculseul3.total.Text = "/"
                    c_calculseul3.total.Enabled = False
                End If
                ' The m labels follow the same rule as the other windows, using trd3 and trh3.
                If chiffremultiple = 1 Then
                    c_calculseul3.m1.Text = nombrechiffre & " x"
                    c_calculseul3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        c_calculseul3.m3.Text = nombrechiffre & " x"
                        c_calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        c_calculseul3.m5.Text = nombrechiffre & " x"
                        c_calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' The counter advances once per accepted drop, whichever try snapped. Drops rejected by a
        ' colour or overlap check have already left through Exit Sub and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No try found a placed piece within tolerance, so the piece goes back to triangle41_2's
        ' position. Enabled is left alone because nothing disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle41_3.Top = triangle41_2.Top
            triangle41_3.Left = triangle41_2.Left
        End If
    End Sub

End Class
