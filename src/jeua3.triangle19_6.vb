' Handles the release of the draggable piece triangle19_6 on Panel1. It tries to snap the piece
' against pieces already fixed there and, when it fits, opens a calculseul exercise form built
' from the numbers on the touching sides. Three placements are tried in turn: to the right of a
' fixed neighbour, to the left of one, then 53 pixels below one, and each later placement runs
' only if none before it snapped. A placement snaps within a ±10 pixel window and then looks for
' more neighbours at exact offsets of 30 pixels sideways or 53 pixels up. Before each call the
' code sets couleur1 or chiffre, and after it reads couleur or chiffred/chiffreg/chiffreb, so
' couleur_triangle and chiffrage must be called in the order shown. A colour mismatch, or a fixed
' even-suffixed piece already on the spot, sends the piece back to triangle19_1's position, while
' a completed snap adds one to compteurtriangle.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs once per mouse release on triangle19_6. Each drop starts over from fresh flags, so
    ''' nothing from an earlier drop decides this one except the Enabled state and position of the
    ''' other pieces.
    ''' </summary>
    Private Sub triangle19_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle19_6.MouseUpEvent
        ' Only one of these forms can be created per drop, because the second and third placements
        ' run only when the ones before them did not snap.
        Dim calcul As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul
        ' Right button (2) swaps this piece out for triangle19_1, brings that one to the front and
        ' skips placement entirely. Any other button still goes through placement.
        If e.button = 2 Then
            Me.triangle19_6.Visible = False
            Me.triangle19_1.Visible = True
            triangle19_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button (1) clears the drag flag. Other non-right buttons skip this but
        ' still run placement.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' trg1, trg2 and trg3 record which placement snapped the piece. trd and trh with the same
        ' digit record which further sides of that placement found a matching neighbour. They
        ' choose which exercise rows get filled and whether the counter moves, so all nine must
        ' start at 0 on every drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The numbers this piece offers on its g, d and h sides. Each one is paired in an exercise
        ' row with the number read from the neighbour side it touches: 9 goes against a
        ' neighbour's d side, 2 against a g side, and 2 against a b side.
        chiffre1g = 9
        chiffre1d = 2
        chiffre1h = 2
        ' Walks every name from triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5. For each
        ' name it does a full pass over Panel1.Controls to find the control with that name.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = ("triangle" & a) & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is what marks a piece as already fixed on the board. The
                        ' height guard allows a snap only while the piece's Top is above
                        ' socle1.Top minus one piece height, measured with triangle1_1.Height.
                        If ctrl.Enabled = False And triangle19_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle". For
                            ' example "triangle19_1" becomes "coul19_1d", and the trailing letter
                            ' chooses which side of the neighbour is looked up. couleur is then
                            ' read to judge the match.
                            couleur1 = ("coul" & Mid(triangle, 9, 12)) & "d"
                            Call couleur_triangle()
                            ' The piece must lie within 10 pixels, on both axes, of the spot 30
                            ' pixels right of the neighbour. Example: a neighbour at Left 100, Top
                            ' 200 and a drop at Left 137, Top 195 give 137-130 = 7 and 195-200 =
                            ' -5. Both are inside ±10, so the piece snaps to Left 130, Top 200.
                            If triangle19_6.Top - ctrl.Top <= 10 And triangle19_6.Top - ctrl.Top >= -10 And triangle19_6.Left - (ctrl.Left + 30) <= 10 And triangle19_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d side accepts couleur 2 or 4, and 4 is accepted for every
                                ' side in this handler. Any other value for a neighbour inside the
                                ' window sends the piece back and ends the handler with no form
                                ' and no count.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre names the same side so chiffrage can read its
                                    ' number, which is taken from chiffred. The piece is then
                                    ' moved onto the exact snapped coordinates and disabled, which
                                    ' marks it as fixed in the scans that follow.
                                    chiffre = ("coul" & Mid(triangle, 9, 12)) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle19_6.Top = ctrl.Top
                                    triangle19_6.Left = ctrl.Left + 30
                                    triangle19_6.Enabled = False
                                    ' The scan keeps running after a snap, so a later control
                                    ' inside the same window still gets its colour test and can
                                    ' send the piece back.
                                    trg1 = 1
                                Else
                                    triangle19_6.Top = triangle19_1.Top
                                    triangle19_6.Left = triangle19_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Once snapped, the piece looks for a second fixed neighbour exactly 30 pixels to its
        ' right at the same Top. No tolerance is used because the piece now sits on snapped
        ' coordinates. That neighbour's g side must give couleur 1 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = ("triangle" & c) & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = ("coul" & Mid(triangle2, 9, 12)) & "g"
                                Call couleur_triangle()
                                If (triangle19_6.Left + 30) = ctrl2.Left And triangle19_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle2, 9, 12)) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        ' chiffre3g, the right neighbour's g number, later fills
                                        ' the second exercise row.
                                        trd1 = 1
                                    Else
                                        ' The piece was already disabled by the snap, so a
                                        ' rejection here also re-enables it. trg1 stays 1, but
                                        ' Exit Sub means no form is shown and the counter is not
                                        ' changed.
                                        triangle19_6.Top = triangle19_1.Top
                                        triangle19_6.Left = triangle19_1.Left
                                        triangle19_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third side check: a fixed neighbour exactly 53 pixels above at the same Left. Its b side
        ' must give couleur 3 or 4, and its number is kept in chiffre4b for the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = ("triangle" & f) & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = ("coul" & Mid(triangle3, 9, 12)) & "b"
                                Call couleur_triangle()
                                If (triangle19_6.Top - 53) = ctrl3.Top And triangle19_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle3, 9, 12)) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle19_6.Top = triangle19_1.Top
                                        triangle19_6.Left = triangle19_1.Left
                                        triangle19_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Occupancy check over even-suffixed names (_2, _4, _6). If a fixed one sits at exactly
        ' the piece's coordinates, the spot is taken and the piece goes back. triangle19_6 is
        ' itself even-suffixed and may now be disabled, so it is excluded by name. This runs even
        ' when trg1 is 0, and an exit here also skips the other two placements.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = ("triangle" & h) & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle19_6.Top = ctrl4.Top And triangle19_6.Left = ctrl4.Left And ctrl4.Name <> "triangle19_6" Then
                                triangle19_6.Enabled = True
                                triangle19_6.Top = triangle19_1.Top
                                triangle19_6.Left = triangle19_1.Left
                                triangle19_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' calculseul rows: chiffre1/chiffre2 with signe1 are for the contact that caused the snap,
        ' chiffre3/chiffre4 with signe2 for the trd contact, and chiffre5/chiffre6 with signe3 for
        ' the trh contact.
        If trg1 = 1 Then
            calcul = New calculseul
            calcul.Show()
            ' operation picks the arithmetic. 1 is addition with the neighbour's number first. 2
            ' is subtraction and 4 is division, both with whichever number compares greater first.
            ' 3 is multiplication in random order. Any other value leaves the row's fields
            ' untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: with chiffre2d = 5 and chiffre1g = 9 the comparison fails, so the row
                ' reads 9 - 5. Equal numbers fall to the Else branch, which shows the same pair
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
                ' Randomize reseeds from the system timer. Since Rnd returns a value from 0 up to
                ' but not including 1, Int(2 * Rnd() + 1) is always 1 or 2. Rnd 0.3 gives Int(1.6)
                ' = 1, so the neighbour's number comes first; Rnd 0.7 gives Int(2.4) = 2, so this
                ' piece's number comes first.
                Randomize()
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
            ' The second row is filled only when a matching right neighbour was found. It pairs
            ' that neighbour's g number with this piece's d number using the same operation rules.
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
            ' The third row is filled only when a matching neighbour above was found. It pairs
            ' that neighbour's b number with this piece's h number.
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
            ' A row with no neighbour shows "/" in its operands and answer box, and the answer box
            ' is disabled so nothing can be typed there.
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
            ' With only the snapping contact present there is a single row, so the total box is
            ' also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of every filled row get nombrechiffre
            ' followed by " x". Rows left as "/" keep whatever their m labels already held.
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
        ' Second placement, tried only when the first did not snap. The piece snaps 30 pixels left
        ' of a fixed neighbour, and that neighbour's g side must give couleur 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = ("triangle" & a) & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle19_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12)) & "g"
                                Call couleur_triangle()
                                ' Example: a neighbour at Left 100, Top 200 and a drop at Left 64,
                                ' Top 206 give 64-70 = -6 and 206-200 = 6. Both are inside ±10, so
                                ' the piece snaps to Left 70, Top 200.
                                If triangle19_6.Top - ctrl.Top <= 10 And triangle19_6.Top - ctrl.Top >= -10 And triangle19_6.Left - (ctrl.Left - 30) <= 10 And triangle19_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12)) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle19_6.Top = ctrl.Top
                                        triangle19_6.Left = ctrl.Left - 30
                                        triangle19_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this placement and is never
                                        ' cleared in this handler.
                                        gauche = 1
                                    Else
                                        triangle19_6.Top = triangle19_1.Top
                                        triangle19_6.Left = triangle19_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a fixed neighbour exactly 30 pixels to the left at the same Top. Its d
            ' side must give couleur 2 or 4, and its number goes to chiffre3d for the second row.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = ("triangle" & c) & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12)) & "d"
                                    Call couleur_triangle()
                                    If (triangle19_6.Left - 30) = ctrl2.Left And triangle19_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12)) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle19_6.Top = triangle19_1.Top
                                            triangle19_6.Left = triangle19_1.Left
                                            triangle19_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same check as in the first placement for a neighbour exactly 53 pixels above. Its b
            ' number also goes to chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = ("triangle" & f) & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12)) & "b"
                                    Call couleur_triangle()
                                    If (triangle19_6.Top - 53) = ctrl3.Top And triangle19_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12)) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle19_6.Top = triangle19_1.Top
                                            triangle19_6.Left = triangle19_1.Left
                                            triangle19_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same occupancy rule as before: a fixed even-suffixed piece on the exact snapped spot
            ' sends this piece back and ends the handler before any form is shown.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = ("triangle" & h) & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle19_6.Top = ctrl4.Top And triangle19_6.Left = ctrl4.Left And ctrl4.Name <> "triangle19_6" Then
                                    triangle19_6.Enabled = True
                                    triangle19_6.Top = triangle19_1.Top
                                    triangle19_6.Left = triangle19_1.Left
                                    triangle19_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' calcul2 pairs chiffre2g with chiffre1d in the first row, chiffre3d with chiffre1g in
            ' the second, and chiffre4b with chiffre1h in the third. The operation rules are the
            ' same as for calcul.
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

                ' The "/" filling and disabling work as for calcul, keyed on trd2 and trh2.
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
                ' The m labels follow the same rule, keyed on trd2 and trh2.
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
        ' Third placement, tried only when neither side placement snapped. The piece snaps 53
        ' pixels below a fixed neighbour at the same Left, and that neighbour's b side must give
        ' couleur 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = ("triangle" & a) & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle19_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12)) & "b"
                                Call couleur_triangle()
                                ' Example: a neighbour at Top 200, Left 100 and a drop at Top 258,
                                ' Left 95 give (258-200)-53 = 5 and 95-100 = -5. Both are inside
                                ' ±10, so the piece snaps to Top 253, Left 100.
                                If (triangle19_6.Top - ctrl.Top) - 53 <= 10 And (triangle19_6.Top - ctrl.Top) - 53 >= -10 And triangle19_6.Left - ctrl.Left <= 10 And triangle19_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12)) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle19_6.Top = ctrl.Top + 53
                                        triangle19_6.Left = ctrl.Left
                                        triangle19_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle19_6.Top = triangle19_1.Top
                                        triangle19_6.Left = triangle19_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a fixed neighbour exactly 30 pixels left at the same Top. Its d side must
            ' give couleur 2 or 4, and its number goes to chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = ("triangle" & c) & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12)) & "d"
                                    Call couleur_triangle()
                                    If (triangle19_6.Left - 30) = ctrl2.Left And triangle19_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12)) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle19_6.Top = triangle19_1.Top
                                            triangle19_6.Left = triangle19_1.Left
                                            triangle19_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Looks for a fixed neighbour exactly 30 pixels right at the same Top. Its g side must
            ' give couleur 1 or 4, and its number goes to chiffre4g and sets trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = ("triangle" & f) & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12)) & "g"
                                    Call couleur_triangle()
                                    If (triangle19_6.Left + 30) = ctrl3.Left And triangle19_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12)) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle19_6.Top = triangle19_1.Top
                                            triangle19_6.Left = triangle19_1.Left
                                            triangle19_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same occupancy rule as in the other placements, checked before calcul3 is created.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = ("triangle" & h) & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle19_6.Top = ctrl4.Top And triangle19_6.Left = ctrl4.Left And ctrl4.Name <> "triangle19_6" Then
                                    triangle19_6.Enabled = True
                                    triangle19_6.Top = triangle19_1.Top
                                    triangle19_6.Left = triangle19_1.Left
                                    triangle19_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' calcul3 pairs chiffre2b with chiffre1h in the first row, chiffre3d with chiffre1g in
            ' the second, and chiffre4g with chiffre1d in the third.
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

                ' In this placement the third row holds the right neighbour's g number against
                ' this piece's d number, not a neighbour above.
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

                ' The "/" filling and disabling work as for calcul, keyed on trd3 and trh3.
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
                ' The m labels follow the same rule, keyed on trd3 and trh3.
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
        ' No placement snapped, so the piece returns to triangle19_1's position. This branch
        ' leaves its Enabled state unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle19_6.Top = triangle19_1.Top
            triangle19_6.Left = triangle19_1.Left
        End If

        ' The counter goes up by one only when a placement snapped and the handler reached this
        ' point without an early exit. The new value is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
