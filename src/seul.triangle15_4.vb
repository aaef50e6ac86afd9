' Handles the release of the draggable triangle15_4 piece on Panel1 and decides whether it joins
' the board. It tries three snaps in turn: beside the right side of a disabled odd-suffixed
' triangle, beside its left side, then below it. Each snap uses a 10-pixel window and needs the
' touching side's colour code to be accepted. After a snap it looks for up to two more neighbours
' at exact offsets of 30 pixels sideways or 53 up, and rejects the drop if a disabled
' even-suffixed piece already sits at the spot. An accepted snap opens a calculseul window whose
' rows pair each neighbour's edge number with this piece's own, under the current operation, and
' raises the placement counter.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Colour and number lookups go through shared fields. couleur1 is set before couleur_triangle
    ''' and couleur is read after it; chiffre is set before chiffrage and chiffreg, chiffred or
    ''' chiffreb is read after it. Every Exit Sub below leaves the counter unchanged.
    ''' </summary>
    Private Sub triangle15_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle15_4.MouseUpEvent
        ' The right button swaps the visible piece to triangle15_5. The placement checks below do
        ' not run for this drop.
        If e.button = 2 Then
            triangle15_4.Visible = False
            triangle15_5.Visible = True
            triangle15_5.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. Any other button except the right one
        ' still goes through every placement check below.
        If e.button = 1 Then _mouseDown = False
        ' Each attempt has three flags: trg for the snap itself, trd for a second neighbour and
        ' trh for a third. They are zeroed on every drop, so the attempt checks further down see
        ' only this drop's results.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own edge numbers for its g, d and h sides: 5, 4 and 4. Each row of the
        ' calculation window pairs one of them with the matching neighbour's number.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1h = 4
        ' Builds the names triangle1_1 through triangle61_5 with odd suffixes only, 183 names in
        ' all. For each name it makes a full pass over Panel1.Controls to find the control with
        ' that name.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only disabled controls count as neighbours, since this handler disables
                        ' a piece when it snaps. The drop must also sit at least one triangle1_1
                        ' height above socle1. For example, with socle1.Top 400 and a height of
                        ' 53, Top must be below 347.
                        If ctrl.Enabled = False And triangle15_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the leading "triangle", so "triangle7_3"
                            ' gives "7_3" and couleur1 becomes "coul7_3d". The length of 12 is
                            ' longer than any suffix up to "61_5", so the whole suffix is kept.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The target spot is the neighbour's Top with Left shifted 30 to the
                            ' right, and both offsets must fall within plus or minus 10. For a
                            ' neighbour at Left 100 the target is 130. A drop at 137 gives 7 and
                            ' snaps; a drop at 142 gives 12 and is ignored.
                            If triangle15_4.Top - ctrl.Top >= -10 And triangle15_4.Top - ctrl.Top <= 10 And triangle15_4.Left - (ctrl.Left + 30) >= -10 And triangle15_4.Left - (ctrl.Left + 30) <= 10 Then
                                ' A neighbour's d side accepts colour codes 3 or 4. Code 4 is
                                ' accepted on every side (g takes 1 or 4, b takes 2 or 4).
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' The neighbour's d-side number is kept as chiffre2d and
                                    ' paired with this piece's chiffre1g in the first row.
                                    chiffre2d = chiffred
                                    ' The piece snaps to exact coordinates because the neighbour
                                    ' searches that follow compare positions with strict equality,
                                    ' not with the 10-pixel window.
                                    triangle15_4.Top = ctrl.Top
                                    triangle15_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as fixed on the board. It can then
                                    ' match the even-suffix occupancy checks, which exclude it by
                                    ' name.
                                    triangle15_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A close neighbour with the wrong colour sends the piece back
                                    ' to triangle15_1's position and ends the handler. The other
                                    ' two attempts are never tried.
                                    triangle15_4.Top = triangle15_1.Top
                                    triangle15_4.Left = triangle15_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'trouver 2e triangle droite
        If trg1 = 1 Then
            ' Looks for a second neighbour directly to the right of the snapped piece. It must be
            ' exactly 30 pixels over and on the same Top.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle15_4.Left + 30 = ctrl2.Left And triangle15_4.Top = ctrl2.Top Then
                                    ' The second neighbour's g side faces this piece's d side, so
                                    ' it must carry colour 1 or 4. Its number goes to chiffre3g.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here undoes the snap: the piece returns to
                                        ' triangle15_1's spot and is re-enabled so it can be
                                        ' dragged again.
                                        triangle15_4.Top = triangle15_1.Top
                                        triangle15_4.Left = triangle15_1.Left
                                        triangle15_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        'trouver 3e triangle haut
        If trg1 = 1 Then
            ' Looks for a third neighbour exactly 53 pixels above with the same Left. Its b side
            ' faces this piece's h side.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()

                                If triangle15_4.Top - 53 = ctrl3.Top And triangle15_4.Left = ctrl3.Left Then
                                    ' The b side accepts colour 2 or 4. The number is stored in
                                    ' chiffre4b and paired with chiffre1h.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle15_4.Top = triangle15_1.Top
                                        triangle15_4.Left = triangle15_1.Left
                                        triangle15_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'detecter le triangle colorie

        For h = 1 To 61
            ' Scans the even-suffixed names (_2, _4, _6) for a disabled piece at exactly this
            ' position, and rejects the drop if one is found. This scan runs whether or not
            ' attempt 1 snapped. When nothing snapped, only an exact coincidence of coordinates
            ' can trigger it, and that ends the handler before attempts 2 and 3.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle15_4 is itself even-suffixed
                            ' and was just disabled, so without it the piece would always match
                            ' itself.
                            If triangle15_4.Top = ctrl4.Top And triangle15_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle15_4" Then

                                triangle15_4.Enabled = True

                                triangle15_4.Top = triangle15_1.Top
                                triangle15_4.Left = triangle15_1.Left
                                triangle15_4.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        'placer sur une case prevue si 3 triangles sont reuni
        If trg1 = 1 Then

            ' A new calculseul window is created and shown for each accepted drop. Its fields are
            ' filled after Show, and Timer2 and valide are set at the same moment.
            Dim calcul_affiche As New calculseul
            calcul_affiche.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' The sign written for each operation code: 1 gives "+", 2 gives "-", 3 gives "x" and
            ' 4 gives ":".
            If operation = 1 Then
                ' For addition the neighbour's number always goes first and this piece's number
                ' second.
                calcul_affiche.chiffre1.Text = chiffre2d
                calcul_affiche.chiffre2.Text = chiffre1g
                calcul_affiche.signe1.Text = "+"


            ElseIf operation = 2 Then
                ' For subtraction, whichever value the > test finds greater goes first. With
                ' chiffre2d 3 and chiffre1g 5, the row shows 5 - 3.
                If chiffre2d > chiffre1g Then
                    calcul_affiche.chiffre1.Text = chiffre2d
                    calcul_affiche.chiffre2.Text = chiffre1g
                Else
                    calcul_affiche.chiffre1.Text = chiffre1g
                    calcul_affiche.chiffre2.Text = chiffre2d
                End If
                calcul_affiche.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd + 1) is 1 or 2, and a coin flip
                ' picks the operand order. For example, 0.7 gives 2.4, which becomes 2, and this
                ' piece's number is put first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul_affiche.chiffre1.Text = chiffre2d
                    calcul_affiche.chiffre2.Text = chiffre1g
                Else
                    calcul_affiche.chiffre1.Text = chiffre1g
                    calcul_affiche.chiffre2.Text = chiffre2d
                End If

                calcul_affiche.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction, so 2 and 8 show as
                ' 8 : 2.
                If chiffre2d > chiffre1g Then
                    calcul_affiche.chiffre1.Text = chiffre2d
                    calcul_affiche.chiffre2.Text = chiffre1g
                Else
                    calcul_affiche.chiffre1.Text = chiffre1g
                    calcul_affiche.chiffre2.Text = chiffre2d
                End If
                calcul_affiche.signe1.Text = ":"
            End If
            ' The second row is filled only when a right-hand neighbour was found. It pairs
            ' chiffre3g with this piece's chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul_affiche.chiffre3.Text = chiffre3g
                    calcul_affiche.chiffre4.Text = chiffre1d
                    calcul_affiche.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul_affiche.chiffre3.Text = chiffre3g
                        calcul_affiche.chiffre4.Text = chiffre1d
                    Else
                        calcul_affiche.chiffre3.Text = chiffre1d
                        calcul_affiche.chiffre4.Text = chiffre3g
                    End If
                    calcul_affiche.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_affiche.chiffre3.Text = chiffre3g
                        calcul_affiche.chiffre4.Text = chiffre1d
                    Else
                        calcul_affiche.chiffre3.Text = chiffre1d
                        calcul_affiche.chiffre4.Text = chiffre3g
                    End If
                    calcul_affiche.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul_affiche.chiffre3.Text = chiffre3g
                        calcul_affiche.chiffre4.Text = chiffre1d
                    Else
                        calcul_affiche.chiffre3.Text = chiffre1d
                        calcul_affiche.chiffre4.Text = chiffre3g
                    End If
                    calcul_affiche.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only when an upper neighbour was found. It pairs chiffre4b
            ' with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul_affiche.chiffre5.Text = chiffre4b
                    calcul_affiche.chiffre6.Text = chiffre1h
                    calcul_affiche.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul_affiche.chiffre5.Text = chiffre4b
                        calcul_affiche.chiffre6.Text = chiffre1h
                    Else
                        calcul_affiche.chiffre5.Text = chiffre1h
                        calcul_affiche.chiffre6.Text = chiffre4b
                    End If
                    calcul_affiche.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_affiche.chiffre5.Text = chiffre4b
                        calcul_affiche.chiffre6.Text = chiffre1h
                    Else
                        calcul_affiche.chiffre5.Text = chiffre1h
                        calcul_affiche.chiffre6.Text = chiffre4b
                    End If
                    calcul_affiche.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul_affiche.chiffre5.Text = chiffre4b
                        calcul_affiche.chiffre6.Text = chiffre1h
                    Else
                        calcul_affiche.chiffre5.Text = chiffre1h
                        calcul_affiche.chiffre6.Text = chiffre4b
                    End If
                    calcul_affiche.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour shows "/" in its operands and answer box, and the answer box
            ' is disabled so nothing can be typed there.
            If trd1 = 0 Then
                calcul_affiche.chiffre3.Text = "/"
                calcul_affiche.chiffre4.Text = "/"
                calcul_affiche.resultat2.Text = "/"
                calcul_affiche.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul_affiche.chiffre5.Text = "/"
                calcul_affiche.chiffre6.Text = "/"
                calcul_affiche.resultat3.Text = "/"
                calcul_affiche.resultat3.Enabled = False
            End If
            ' The total is disabled only when the snap alone formed a row. If either extra row
            ' exists, the total stays usable.
            If trd1 = 0 And trh1 = 0 Then
                calcul_affiche.total.Text = "/"
                calcul_affiche.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m1 and m2 fields always get nombrechiffre followed by
            ' " x". The other pairs get it only when their row is filled.
            If chiffremultiple = 1 Then
                calcul_affiche.m1.Text = nombrechiffre & " x"
                calcul_affiche.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul_affiche.m3.Text = nombrechiffre & " x"
                    calcul_affiche.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul_affiche.m5.Text = nombrechiffre & " x"
                    calcul_affiche.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Attempt 2 runs only if attempt 1 did not snap. Here the piece lands to the left of a
        ' neighbour.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle15_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target is 30 pixels to the left of the neighbour, within
                                ' plus or minus 10. For a neighbour at Left 100 the target is 70,
                                ' so a drop at 64 (offset -6) snaps.
                                If triangle15_4.Top - ctrl.Top >= -10 And triangle15_4.Top - ctrl.Top <= 10 And triangle15_4.Left - (ctrl.Left - 30) >= -10 And triangle15_4.Left - (ctrl.Left - 30) <= 10 Then
                                    ' The neighbour's g side touches this piece's d side, so
                                    ' colour 1 or 4 is required. Its number, chiffre2g, is later
                                    ' paired with chiffre1d.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle15_4.Top = ctrl.Top
                                        triangle15_4.Left = ctrl.Left - 30
                                        triangle15_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt and is never reset in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        ' Wrong colour: the piece returns to the start spot, and
                                        ' attempt 3 is not tried.
                                        triangle15_4.Top = triangle15_1.Top
                                        triangle15_4.Left = triangle15_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
            'detecter le triangle colorie
            If trg2 = 1 Then
                ' The second neighbour sits exactly 30 pixels to the left. Its d side must be
                ' colour 3 or 4, and its number pairs with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle15_4.Left - 30 = ctrl2.Left And triangle15_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle15_4.Top = triangle15_1.Top
                                            triangle15_4.Left = triangle15_1.Left
                                            triangle15_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third neighbour sits exactly 53 pixels above, as in attempt 1, and is stored in
            ' the same chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle15_4.Top - 53 = ctrl3.Top And triangle15_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle15_4.Top = triangle15_1.Top
                                            triangle15_4.Left = triangle15_1.Left
                                            triangle15_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'detecter le triangle colorie
            For h = 1 To 61
                ' The same even-suffix occupancy check, repeated for attempt 2's position.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_4.Top = ctrl4.Top And triangle15_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle15_4" Then

                                    triangle15_4.Enabled = True

                                    triangle15_4.Top = triangle15_1.Top
                                    triangle15_4.Left = triangle15_1.Left
                                    triangle15_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'placer sur une case prevue si 3 triangles sont reuni
            If trg2 = 1 Then

                ' Builds the calculation window for a left-side snap. The row logic matches
                ' attempt 1, but the edge pairings differ.
                Dim calcul_affiche As New calculseul
                calcul_affiche.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    ' First row: the neighbour's g number with this piece's d number.
                    calcul_affiche.chiffre1.Text = chiffre2g
                    calcul_affiche.chiffre2.Text = chiffre1d
                    calcul_affiche.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul_affiche.chiffre1.Text = chiffre2g
                        calcul_affiche.chiffre2.Text = chiffre1d
                    Else
                        calcul_affiche.chiffre1.Text = chiffre1d
                        calcul_affiche.chiffre2.Text = chiffre2g
                    End If
                    calcul_affiche.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_affiche.chiffre1.Text = chiffre2g
                        calcul_affiche.chiffre2.Text = chiffre1d
                    Else
                        calcul_affiche.chiffre1.Text = chiffre1d
                        calcul_affiche.chiffre2.Text = chiffre2g
                    End If
                    calcul_affiche.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul_affiche.chiffre1.Text = chiffre2g
                        calcul_affiche.chiffre2.Text = chiffre1d
                    Else
                        calcul_affiche.chiffre1.Text = chiffre1d
                        calcul_affiche.chiffre2.Text = chiffre2g
                    End If
                    calcul_affiche.signe1.Text = ":"
                End If
                ' Second row: the left neighbour's d number chiffre3d with this piece's g number.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul_affiche.chiffre3.Text = chiffre3d
                        calcul_affiche.chiffre4.Text = chiffre1g
                        calcul_affiche.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_affiche.chiffre3.Text = chiffre3d
                            calcul_affiche.chiffre4.Text = chiffre1g
                        Else
                            calcul_affiche.chiffre3.Text = chiffre1g
                            calcul_affiche.chiffre4.Text = chiffre3d
                        End If
                        calcul_affiche.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_affiche.chiffre3.Text = chiffre3d
                            calcul_affiche.chiffre4.Text = chiffre1g
                        Else
                            calcul_affiche.chiffre3.Text = chiffre1g
                            calcul_affiche.chiffre4.Text = chiffre3d
                        End If
                        calcul_affiche.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_affiche.chiffre3.Text = chiffre3d
                            calcul_affiche.chiffre4.Text = chiffre1g
                        Else
                            calcul_affiche.chiffre3.Text = chiffre1g
                            calcul_affiche.chiffre4.Text = chiffre3d
                        End If
                        calcul_affiche.signe2.Text = ":"
                    End If


                End If
                ' Third row: the upper neighbour's b number with this piece's h number.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul_affiche.chiffre5.Text = chiffre4b
                        calcul_affiche.chiffre6.Text = chiffre1h
                        calcul_affiche.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul_affiche.chiffre5.Text = chiffre4b
                            calcul_affiche.chiffre6.Text = chiffre1h
                        Else
                            calcul_affiche.chiffre5.Text = chiffre1h
                            calcul_affiche.chiffre6.Text = chiffre4b
                        End If
                        calcul_affiche.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_affiche.chiffre5.Text = chiffre4b
                            calcul_affiche.chiffre6.Text = chiffre1h
                        Else
                            calcul_affiche.chiffre5.Text = chiffre1h
                            calcul_affiche.chiffre6.Text = chiffre4b
                        End If
                        calcul_affiche.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul_affiche.chiffre5.Text = chiffre4b
                            calcul_affiche.chiffre6.Text = chiffre1h
                        Else
                            calcul_affiche.chiffre5.Text = chiffre1h
                            calcul_affiche.chiffre6.Text = chiffre4b
                        End If
                        calcul_affiche.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked and disabled as in attempt 1.
                If trd2 = 0 Then
                    calcul_affiche.chiffre3.Text = "/"
                    calcul_affiche.chiffre4.Text = "/"
                    calcul_affiche.resultat2.Text = "/"
                    calcul_affiche.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul_affiche.chiffre5.Text = "/"
                    calcul_affiche.chiffre6.Text = "/"
                    calcul_affiche.resultat3.Text = "/"
                    calcul_affiche.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul_affiche.total.Text = "/"
                    calcul_affiche.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul_affiche.m1.Text = nombrechiffre & " x"
                    calcul_affiche.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul_affiche.m3.Text = nombrechiffre & " x"
                        calcul_affiche.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul_affiche.m5.Text = nombrechiffre & " x"
                        calcul_affiche.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Attempt 3 runs only when neither sideways snap succeeded. Here the piece lands directly
        ' below a neighbour.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle15_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The target is 53 pixels below the neighbour with the same Left,
                                ' each within plus or minus 10. For a neighbour at Top 200 the
                                ' target is 253, so a drop at 260 gives an offset of 7 and snaps.
                                If triangle15_4.Top - ctrl.Top - 53 >= -10 And triangle15_4.Top - ctrl.Top - 53 <= 10 And triangle15_4.Left - ctrl.Left >= -10 And triangle15_4.Left - ctrl.Left <= 10 Then
                                    ' The neighbour's b side touches this piece's h side, so
                                    ' colour 2 or 4 is required. chiffre2b is later paired with
                                    ' chiffre1h.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snaps to exactly 53 below, so the side searches that
                                        ' follow can use equality.
                                        triangle15_4.Top = ctrl.Top + 53
                                        triangle15_4.Left = ctrl.Left
                                        triangle15_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle15_4.Top = triangle15_1.Top
                                        triangle15_4.Left = triangle15_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            'detecter le triangle colorie
            If trg3 = 1 Then
                ' The second neighbour sits exactly 30 to the left with a d side of colour 3 or 4.
                ' It is stored as chiffre3d and paired with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle15_4.Left - 30 = ctrl2.Left And triangle15_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle15_4.Top = triangle15_1.Top
                                            triangle15_4.Left = triangle15_1.Left
                                            triangle15_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third neighbour in this attempt sits exactly 30 to the right, not above. Its g
            ' side must be 1 or 4, and it is stored as chiffre4g to pair with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle15_4.Left + 30 = ctrl3.Left And triangle15_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle15_4.Top = triangle15_1.Top
                                            triangle15_4.Left = triangle15_1.Left
                                            triangle15_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'detecter le triangle colorie
            For h = 1 To 61
                ' The same even-suffix occupancy check, for attempt 3's position.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_4.Top = ctrl4.Top And triangle15_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle15_4" Then

                                    triangle15_4.Enabled = True

                                    triangle15_4.Top = triangle15_1.Top
                                    triangle15_4.Left = triangle15_1.Left
                                    triangle15_4.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'placer sur une case prevue si 3 triangles sont reuni
            If trg3 = 1 Then

                ' Builds the calculation window for a snap below a neighbour.
                Dim calcul_affiche As New calculseul
                calcul_affiche.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    ' First row: the upper neighbour's b number with this piece's h number.
                    calcul_affiche.chiffre1.Text = chiffre2b
                    calcul_affiche.chiffre2.Text = chiffre1h
                    calcul_affiche.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul_affiche.chiffre1.Text = chiffre2b
                        calcul_affiche.chiffre2.Text = chiffre1h
                    Else
                        calcul_affiche.chiffre1.Text = chiffre1h
                        calcul_affiche.chiffre2.Text = chiffre2b
                    End If
                    calcul_affiche.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_affiche.chiffre1.Text = chiffre2b
                        calcul_affiche.chiffre2.Text = chiffre1h
                    Else
                        calcul_affiche.chiffre1.Text = chiffre1h
                        calcul_affiche.chiffre2.Text = chiffre2b
                    End If
                    calcul_affiche.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul_affiche.chiffre1.Text = chiffre2b
                        calcul_affiche.chiffre2.Text = chiffre1h
                    Else
                        calcul_affiche.chiffre1.Text = chiffre1h
                        calcul_affiche.chiffre2.Text = chiffre2b
                    End If
                    calcul_affiche.signe1.Text = ":"
                End If

                ' Second row: the left neighbour's d number with this piece's g number.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul_affiche.chiffre3.Text = chiffre3d
                        calcul_affiche.chiffre4.Text = chiffre1g
                        calcul_affiche.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_affiche.chiffre3.Text = chiffre3d
                            calcul_affiche.chiffre4.Text = chiffre1g
                        Else
                            calcul_affiche.chiffre3.Text = chiffre1g
                            calcul_affiche.chiffre4.Text = chiffre3d
                        End If
                        calcul_affiche.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_affiche.chiffre3.Text = chiffre3d
                            calcul_affiche.chiffre4.Text = chiffre1g
                        Else
                            calcul_affiche.chiffre3.Text = chiffre1g
                            calcul_affiche.chiffre4.Text = chiffre3d
                        End If
                        calcul_affiche.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_affiche.chiffre3.Text = chiffre3d
                            calcul_affiche.chiffre4.Text = chiffre1g
                        Else
                            calcul_affiche.chiffre3.Text = chiffre1g
                            calcul_affiche.chiffre4.Text = chiffre3d
                        End If
                        calcul_affiche.signe2.Text = ":"
                    End If

                End If
                ' Third row: the right neighbour's g number with this piece's d number.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul_affiche.chiffre5.Text = chiffre4g
                        calcul_affiche.chiffre6.Text = chiffre1d
                        calcul_affiche.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul_affiche.chiffre5.Text = chiffre4g
                            calcul_affiche.chiffre6.Text = chiffre1d
                        Else
                            calcul_affiche.chiffre5.Text = chiffre1d
                            calcul_affiche.chiffre6.Text = chiffre4g
                        End If
                        calcul_affiche.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_affiche.chiffre5.Text = chiffre4g
                            calcul_affiche.chiffre6.Text = chiffre1d
                        Else
                            calcul_affiche.chiffre5.Text = chiffre1d
                            calcul_affiche.chiffre6.Text = chiffre4g
                        End If
                        calcul_affiche.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul_affiche.chiffre5.Text = chiffre4g
                            calcul_affiche.chiffre6.Text = chiffre1d
                        Else
                            calcul_affiche.chiffre5.Text = chiffre1d
                            calcul_affiche.chiffre6.Text = chiffre4g
                        End If
                        calcul_affiche.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and disabled as in the other attempts.
                If trd3 = 0 Then
                    calcul_affiche.chiffre3.Text = "/"
                    calcul_affiche.chiffre4.Text = "/"
                    calcul_affiche.resultat2.Text = "/"
                    calcul_affiche.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul_affiche.chiffre5.Text = "/"
                    calcul_affiche.chiffre6.Text = "/"
                    calcul_affiche.resultat3.Text = "/"
                    calcul_affiche.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul_affiche.total.Text = "/"
                    calcul_affiche.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul_affiche.m1.Text = nombrechiffre & " x"
                    calcul_affiche.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul_affiche.m3.Text = nombrechiffre & " x"
                        calcul_affiche.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul_affiche.m5.Text = nombrechiffre & " x"
                        calcul_affiche.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt found a neighbour within the window, so the piece goes back to triangle15_1's
        ' position and stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle15_4.Top = triangle15_1.Top
            triangle15_4.Left = triangle15_1.Left

        End If
        ' Only drops that snapped and passed every later check reach this point. The counter
        ' therefore rises once per accepted piece and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
