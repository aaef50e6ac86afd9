' Handles the release of a draggable triangle piece on Panel1. A right-button release swaps it for
' the triangle18_3 control; any other release tries to snap it next to a triangle already placed,
' in this order: to that triangle's right, to its left, or below it. Placed triangles are
' recognised by Enabled = 0 and read through the form-level helpers couleur_triangle and
' chiffrage, which fill couleur and chiffred, chiffreg or chiffreb from a "coul…" key. If the
' touching sides have the wrong colour, or the target spot is already taken, the piece goes back
' to triangle18_1's position. A successful snap opens a calculseul form with one to three
' operations, each pairing one of this piece's side numbers with a neighbour's number, starts
' Timer2 and raises the piece counter.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Placement runs in up to three passes, and each pass keeps its own flags. The first pass
    ''' always runs. The second runs only if the first did not snap, and the third only if neither
    ''' did. Each pass ends in its own form block, so at most one calculseul form opens per release.
    ''' </summary>
    Private Sub triangle18_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle18_2.MouseUpEvent
        ' Right button (2) only exchanges visibility with triangle18_3 and returns at once. No
        ' flag is reset and the piece is not moved.
        If e.button = 2 Then
            ' Integer 0 and 1 are converted to False and True here and in every Visible and
            ' Enabled assignment in this handler.
            triangle18_2.Visible = 0
            triangle18_3.Visible = 1
            triangle18_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. The placement code below still runs for every
        ' button other than the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Flags are grouped by pass, and the suffix 1, 2 or 3 names the pass. trg says the piece
        ' snapped in that pass; trd and trh say a second and a third touching neighbour was
        ' accepted. All are zeroed on each release, so a previous drop cannot leak into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own side numbers: 9 on its g side, 9 on its d side and 3 on its h side.
        ' Each is shown in the form next to the number on the neighbour side it touches.
        chiffre1g = 9
        chiffre1d = 9
        chiffre1h = 3

        '--------- triangle de gauche Ⓐ

        ' triangle vide gauche ⓐ x = -30 et y=0
        For a = 1 To 61 Step 1
            ' Only the odd suffixes 1, 3 and 5 are scanned as anchors, so triangle18_2 (suffix 2)
            ' can never anchor to itself.
            For b = 1 To 5 Step 2
                ' For example, a = 12 and b = 5 give the name "triangle12_5". All 61 × 3 names are
                ' tried, and each one walks every control in Panel1.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A control with Enabled = 0 is a placed triangle. Snapping is also
                        ' refused unless the piece's top is higher than socle1's top by at least
                        ' one triangle1_1 height.
                        If ctrl.Enabled = 0 And triangle18_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8-letter "triangle" prefix, so
                            ' "triangle12_5" gives "12_5" and the key "coul12_5d", the d side of
                            ' that placed triangle. A length of 12 reaches past the end of every
                            ' name built here.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle reads couleur1 and leaves its answer in couleur. It
                            ' runs for every placed triangle, including ones far from the piece.
                            couleur_triangle()
                            ' The drop must be within 10 px of the spot 30 px right of the placed
                            ' triangle on the same row. Example: anchor at Left 100, Top 200 and a
                            ' drop at Left 135, Top 195 give 135 − 130 = 5 and 195 − 200 = −5,
                            ' both within ±10, so the piece snaps to Left 130, Top 200.
                            If triangle18_2.Top - ctrl.Top <= 10 And triangle18_2.Top - ctrl.Top >= -10 And triangle18_2.Left - (ctrl.Left + 30) <= 10 And triangle18_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d side must have colour 1, or colour 4, which every
                                ' side test in this handler accepts.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage is given the same key and fills chiffred. That
                                    ' number becomes the neighbour operand of the first pair.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle18_2.Top = ctrl.Top
                                    triangle18_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, so scans for Enabled =
                                    ' 0 now treat it like any other placed triangle. The rejection
                                    ' paths taken after a snap set it back to 1.
                                    triangle18_2.Enabled = 0
                                    trg1 = 1
                                Else
                                    ' Wrong colour on the touching side: the piece goes back to
                                    ' triangle18_1's spot and the handler ends with no flag set
                                    ' and no counter change.
                                    triangle18_2.Top = triangle18_1.Top
                                    triangle18_2.Left = triangle18_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If

                    End If
                Next
            Next
        Next
        ' Once snapped, the piece sits exactly on the grid, so the neighbour tests below use exact
        ' equality instead of the ±10 tolerance.
        If trg1 = 1 Then
            'vecteur trd1
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = 0 Then
                                ' The neighbour's g side is the one facing this piece's d side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The neighbour must sit exactly 30 px to the right on the same
                                ' row. A piece at Left 130, Top 200 needs it at Left 160, Top 200.
                                If triangle18_2.Left + 30 = ctrl2.Left And triangle18_2.Top = ctrl2.Top Then
                                    ' A g side accepts colour 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the whole snap: the piece returns to
                                        ' triangle18_1's spot and becomes draggable again. The
                                        ' handler exits before any form or counter code, even
                                        ' though trg1 is already 1.
                                        triangle18_2.Top = triangle18_1.Top
                                        triangle18_2.Left = triangle18_1.Left
                                        triangle18_2.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'vecteur trh1
        If trg1 = 1 Then
            ' The third neighbour is a placed triangle directly above, 53 px higher in the same
            ' column, whose b side meets this piece's h side.
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' A piece at Top 200 looks for a triangle at Top 147 with the same
                                ' Left.
                                If triangle18_2.Top - 53 = ctrl3.Top And triangle18_2.Left = ctrl3.Left Then
                                    ' A b side accepts colour 2 or 4, and its number goes to
                                    ' chiffre4b through chiffreb.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle18_2.Top = triangle18_1.Top
                                        triangle18_2.Left = triangle18_1.Left
                                        triangle18_2.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If

        ' Occupancy check. A placed triangle with an even suffix (2, 4 or 6) at exactly the
        ' piece's position blocks it. triangle18_2 is excluded by name because it is even too and,
        ' once snapped, is itself disabled at this spot. The check runs even when the first pass
        ' did not snap, and a hit then ends the handler before the other passes.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = 0 Then
                            If triangle18_2.Top = ctrl4.Top And triangle18_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle18_2" Then
                                ' The blocked piece returns to triangle18_1's spot, stays
                                ' draggable, and the counter is left unchanged.
                                triangle18_2.Enabled = 1
                                triangle18_2.Top = triangle18_1.Top
                                triangle18_2.Left = triangle18_1.Left
                                triangle18_2.Enabled = 1
                                Exit Sub
                            End If

                        End If

                    End If

                Next
            Next
        Next
        ' The calculation form is built only for a snap that passed every colour and occupancy
        ' test above. Its first pair is always filled; the second and third depend on trd1 and
        ' trh1.
        If trg1 = 1 Then
            ' A new calculseul opens for each successful snap. Show is non-modal, so the handler
            ' keeps filling the form's fields after the window appears.
            Dim vecteur As New calculseul
            vecteur.Show()

            ' Timer2 is started and valide is set to "1" only on this success path, never on a
            ' rejection.
            Timer2.Enabled = 1
            valide.Text = "1"

            ' operation selects the sign: 1 "+", 2 "-", 3 "x", 4 ":". For "+" the neighbour's
            ' number always comes first.
            If operation = 1 Then
                vecteur.chiffre1.Text = chiffre2d
                vecteur.chiffre2.Text = chiffre1g
                vecteur.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":" the operand that compares greater goes first. With chiffre2d = 4
                ' and chiffre1g = 9 the form shows 9 - 4.
                If chiffre2d > chiffre1g Then
                    vecteur.chiffre1.Text = chiffre2d
                    vecteur.chiffre2.Text = chiffre1g
                Else
                    vecteur.chiffre1.Text = chiffre1g
                    vecteur.chiffre2.Text = chiffre2d
                End If
                vecteur.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. Rnd 0.7 gives
                ' 2.4, then 2, which puts the piece's own number first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    vecteur.chiffre1.Text = chiffre2d
                    vecteur.chiffre2.Text = chiffre1g
                Else
                    vecteur.chiffre1.Text = chiffre1g
                    vecteur.chiffre2.Text = chiffre2d
                End If
                vecteur.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    vecteur.chiffre1.Text = chiffre2d
                    vecteur.chiffre2.Text = chiffre1g
                Else
                    vecteur.chiffre1.Text = chiffre1g
                    vecteur.chiffre2.Text = chiffre2d
                End If
                vecteur.signe1.Text = ":"
            End If

            ' Second pair: the right-hand neighbour's g number against this piece's d number (9).
            If trd1 = 1 Then
                If operation = 1 Then
                    vecteur.chiffre3.Text = chiffre3g
                    vecteur.chiffre4.Text = chiffre1d
                    vecteur.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        vecteur.chiffre3.Text = chiffre3g
                        vecteur.chiffre4.Text = chiffre1d
                    Else
                        vecteur.chiffre3.Text = chiffre1d
                        vecteur.chiffre4.Text = chiffre3g
                    End If
                    vecteur.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        vecteur.chiffre3.Text = chiffre3g
                        vecteur.chiffre4.Text = chiffre1d
                    Else
                        vecteur.chiffre3.Text = chiffre1d
                        vecteur.chiffre4.Text = chiffre3g
                    End If
                    vecteur.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        vecteur.chiffre3.Text = chiffre3g
                        vecteur.chiffre4.Text = chiffre1d
                    Else
                        vecteur.chiffre3.Text = chiffre1d
                        vecteur.chiffre4.Text = chiffre3g
                    End If
                    vecteur.signe2.Text = ":"
                End If
            End If
            ' Third pair: the upper neighbour's b number against this piece's h number (3).
            If trh1 = 1 Then
                If operation = 1 Then
                    vecteur.chiffre5.Text = chiffre4b
                    vecteur.chiffre6.Text = chiffre1h
                    vecteur.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        vecteur.chiffre5.Text = chiffre4b
                        vecteur.chiffre6.Text = chiffre1h
                    Else
                        vecteur.chiffre5.Text = chiffre1h
                        vecteur.chiffre6.Text = chiffre4b
                    End If
                    vecteur.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        vecteur.chiffre5.Text = chiffre4b
                        vecteur.chiffre6.Text = chiffre1h
                    Else
                        vecteur.chiffre5.Text = chiffre1h
                        vecteur.chiffre6.Text = chiffre4b
                    End If
                    vecteur.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        vecteur.chiffre5.Text = chiffre4b
                        vecteur.chiffre6.Text = chiffre1h
                    Else
                        vecteur.chiffre5.Text = chiffre1h
                        vecteur.chiffre6.Text = chiffre4b
                    End If
                    vecteur.signe3.Text = ":"
                End If
            End If
            ' For a missing neighbour, its operands and result show "/" and the result box is
            ' disabled so it cannot be filled.
            If trd1 = 0 Then
                vecteur.chiffre3.Text = "/"
                vecteur.chiffre4.Text = "/"
                vecteur.resultat2.Text = "/"
                vecteur.resultat2.Enabled = 0
            End If
            If trh1 = 0 Then
                vecteur.chiffre5.Text = "/"
                vecteur.chiffre6.Text = "/"
                vecteur.resultat3.Text = "/"
                vecteur.resultat3.Enabled = 0
            End If
            ' With neither extra neighbour, the total is blanked as well, leaving only the first
            ' operation.
            If trd1 = 0 And trh1 = 0 Then
                vecteur.total.Text = "/"
                vecteur.total.Enabled = 0
            End If
            ' When chiffremultiple is 1, each operand slot of a present pair is labelled with
            ' nombrechiffre and " x"; nombrechiffre 3 gives "3 x".
            If chiffremultiple = 1 Then
                vecteur.m1.Text = nombrechiffre & " x"
                vecteur.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    vecteur.m3.Text = nombrechiffre & " x"
                    vecteur.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    vecteur.m5.Text = nombrechiffre & " x"
                    vecteur.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ' Second pass, reached only when the first did not snap: the piece is dropped to the left
        ' of a placed triangle, with its d side against that triangle's g side.
        If trg1 = 0 Then

            '---------vecteur gauche ⓐ
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle18_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The key now names the anchor's g side, which accepts colour 3 or
                                ' 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is 30 px left of the anchor. An anchor at Left
                                ' 100 gives a target of 70, so a drop at Left 62 (difference −8)
                                ' snaps, while one at 58 (−12) does not.
                                If triangle18_2.Top - ctrl.Top <= 10 And triangle18_2.Top - ctrl.Top >= -10 And triangle18_2.Left - (ctrl.Left - 30) <= 10 And triangle18_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle18_2.Top = ctrl.Top
                                        triangle18_2.Left = ctrl.Left - 30
                                        triangle18_2.Enabled = 0
                                        trg2 = 1
                                        ' gauche = 1 is set only by this pass, and nothing in this
                                        ' handler resets it.
                                        gauche = 1

                                    Else
                                        triangle18_2.Top = triangle18_1.Top
                                        triangle18_2.Left = triangle18_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If

                    Next
                Next
            Next
            'aire triangle droit
            If trg2 = 1 Then

                ' The second neighbour for this pass is a placed triangle 30 px further left,
                ' whose d side (colour 1 or 4) meets the piece's g side. Its number goes to
                ' chiffre3d.
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The anchor sits at the piece's Left + 30, so this exact test
                                    ' looks at the opposite side. A piece at Left 70 needs a
                                    ' neighbour at Left 40.
                                    If triangle18_2.Left - 30 = ctrl2.Left And triangle18_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle18_2.Top = triangle18_1.Top
                                            triangle18_2.Left = triangle18_1.Left
                                            triangle18_2.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'vecteur trh2
            If trg2 = 1 Then
                ' The upper-neighbour test is the same as in the first pass and writes the shared
                ' chiffre4b, with trh2 as its flag.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle18_2.Top - 53 = ctrl3.Top And triangle18_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle18_2.Top = triangle18_1.Top
                                            triangle18_2.Left = triangle18_1.Left
                                            triangle18_2.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next

                    Next
                Next
            End If

            'verification de la présence d'un triangle 18
            For h = 1 To 61 Step 1
                ' The occupancy check is repeated for this pass because the piece has just moved
                ' to a new spot.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle18_2.Top = ctrl4.Top And triangle18_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle18_2" Then
                                    triangle18_2.Enabled = 1
                                    triangle18_2.Top = triangle18_1.Top
                                    triangle18_2.Left = triangle18_1.Left
                                    triangle18_2.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Pairs for this pass: chiffre2g with the piece's d number (9), chiffre3d with its g
            ' number (9), and chiffre4b with its h number (3).
            If trg2 = 1 Then
                Dim vecteur As New calculseul
                vecteur.Show()

                Timer2.Enabled = 1
                valide.Text = "1"

                If operation = 1 Then
                    vecteur.chiffre1.Text = chiffre2g
                    vecteur.chiffre2.Text = chiffre1d
                    vecteur.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        vecteur.chiffre1.Text = chiffre2g
                        vecteur.chiffre2.Text = chiffre1d
                    Else
                        vecteur.chiffre1.Text = chiffre1d
                        vecteur.chiffre2.Text = chiffre2g
                    End If
                    vecteur.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        vecteur.chiffre1.Text = chiffre2g
                        vecteur.chiffre2.Text = chiffre1d
                    Else
                        vecteur.chiffre1.Text = chiffre1d
                        vecteur.chiffre2.Text = chiffre2g
                    End If
                    vecteur.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        vecteur.chiffre1.Text = chiffre2g
                        vecteur.chiffre2.Text = chiffre1d
                    Else
                        vecteur.chiffre1.Text = chiffre1d
                        vecteur.chiffre2.Text = chiffre2g
                    End If
                    vecteur.signe1.Text = ":"
                End If

                ' The left-hand neighbour's d number is paired with the piece's g side, the side
                ' it touches.
                If trd2 = 1 Then
                    If operation = 1 Then
                        vecteur.chiffre3.Text = chiffre3d
                        vecteur.chiffre4.Text = chiffre1g
                        vecteur.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            vecteur.chiffre3.Text = chiffre3d
                            vecteur.chiffre4.Text = chiffre1g
                        Else
                            vecteur.chiffre3.Text = chiffre1g
                            vecteur.chiffre4.Text = chiffre3d
                        End If
                        vecteur.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            vecteur.chiffre3.Text = chiffre3d
                            vecteur.chiffre4.Text = chiffre1g
                        Else
                            vecteur.chiffre3.Text = chiffre1g
                            vecteur.chiffre4.Text = chiffre3d
                        End If
                        vecteur.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            vecteur.chiffre3.Text = chiffre3d
                            vecteur.chiffre4.Text = chiffre1g
                        Else
                            vecteur.chiffre3.Text = chiffre1g
                            vecteur.chiffre4.Text = chiffre3d
                        End If
                        vecteur.signe2.Text = ":"
                    End If
                End If
                ' The upper neighbour again meets the h side, so 3 is its partner.
                If trh2 = 1 Then
                    If operation = 1 Then
                        vecteur.chiffre5.Text = chiffre4b
                        vecteur.chiffre6.Text = chiffre1h
                        vecteur.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            vecteur.chiffre5.Text = chiffre4b
                            vecteur.chiffre6.Text = chiffre1h
                        Else
                            vecteur.chiffre5.Text = chiffre1h
                            vecteur.chiffre6.Text = chiffre4b
                        End If
                        vecteur.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            vecteur.chiffre5.Text = chiffre4b
                            vecteur.chiffre6.Text = chiffre1h
                        Else
                            vecteur.chiffre5.Text = chiffre1h
                            vecteur.chiffre6.Text = chiffre4b
                        End If
                        vecteur.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            vecteur.chiffre5.Text = chiffre4b
                            vecteur.chiffre6.Text = chiffre1h
                        Else
                            vecteur.chiffre5.Text = chiffre1h
                            vecteur.chiffre6.Text = chiffre4b
                        End If
                        vecteur.signe3.Text = ":"
                    End If
                End If
                ' Slots of absent neighbours are blanked and disabled, as in the first pass.
                If trd2 = 0 Then
                    vecteur.chiffre3.Text = "/"
                    vecteur.chiffre4.Text = "/"
                    vecteur.resultat2.Text = "/"
                    vecteur.resultat2.Enabled = 0
                End If
                If trh2 = 0 Then
                    vecteur.chiffre5.Text = "/"
                    vecteur.chiffre6.Text = "/"
                    vecteur.resultat3.Text = "/"
                    vecteur.resultat3.Enabled = 0
                End If
                If trd2 = 0 And trh2 = 0 Then
                    vecteur.total.Text = "/"
                    vecteur.total.Enabled = 0
                End If
                If chiffremultiple = 1 Then
                    vecteur.m1.Text = nombrechiffre & " x"
                    vecteur.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        vecteur.m3.Text = nombrechiffre & " x"
                        vecteur.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        vecteur.m5.Text = nombrechiffre & " x"
                        vecteur.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        '---------vecteur bas ⓑ
        If trg1 = 0 And trg2 = 0 Then

            ' Third pass, only when neither horizontal snap happened: the piece is dropped under a
            ' placed triangle, with its h side against that triangle's b side.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle18_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is 53 px below the anchor in the same column. Anchor
                                ' Top 200 and a drop at Top 258 give 258 − 200 − 53 = 5, so the
                                ' piece snaps to Top 253.
                                If triangle18_2.Top - ctrl.Top - 53 <= 10 And triangle18_2.Top - ctrl.Top - 53 >= -10 And triangle18_2.Left - ctrl.Left <= 10 And triangle18_2.Left - ctrl.Left >= -10 Then
                                    ' The anchor's b side must have colour 2 or 4, and its number
                                    ' becomes chiffre2b.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle18_2.Top = ctrl.Top + 53
                                        triangle18_2.Left = ctrl.Left
                                        triangle18_2.Enabled = 0
                                        trg3 = 1
                                    Else
                                        triangle18_2.Top = triangle18_1.Top
                                        triangle18_2.Left = triangle18_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then

                ' The second neighbour here is on the left. Its d side (colour 1 or 4) meets the
                ' piece's g side and fills chiffre3d and trd3.
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle18_2.Left - 30 = ctrl2.Left And triangle18_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle18_2.Top = triangle18_1.Top
                                            triangle18_2.Left = triangle18_1.Left
                                            triangle18_2.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            'vecteur trg
            If trg3 = 1 Then
                ' In this pass the third neighbour is on the right, not above. Its g side (colour
                ' 3 or 4) fills chiffre4g, and trh3 marks it.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' A piece at Left 130 needs this neighbour at Left 160 on the
                                    ' same row.
                                    If triangle18_2.Left + 30 = ctrl3.Left And triangle18_2.Top = ctrl3.Top Then


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle18_2.Top = triangle18_1.Top
                                            triangle18_2.Left = triangle18_1.Left
                                            triangle18_2.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If


            'verification de la présence d'un triangle 18


            For h = 1 To 61 Step 1
                ' The occupancy check runs once more at the position taken in this pass.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle18_2.Top = ctrl4.Top And triangle18_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle18_2" Then
                                    triangle18_2.Enabled = 1


                                    triangle18_2.Top = triangle18_1.Top
                                    triangle18_2.Left = triangle18_1.Left
                                    triangle18_2.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Pairs for this pass: chiffre2b with the piece's h number (3), chiffre3d with its g
            ' number (9), and chiffre4g with its d number (9).
            If trg3 = 1 Then
                Dim vecteur As New calculseul
                vecteur.Show()

                Timer2.Enabled = 1
                valide.Text = "1"

                ' For "+" the anchor's number leads, so the first line reads like chiffre2b + 3.
                If operation = 1 Then


                    vecteur.chiffre1.Text = chiffre2b
                    vecteur.chiffre2.Text = chiffre1h
                    vecteur.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        vecteur.chiffre1.Text = chiffre2b
                        vecteur.chiffre2.Text = chiffre1h
                    Else
                        vecteur.chiffre1.Text = chiffre1h
                        vecteur.chiffre2.Text = chiffre2b
                    End If
                    vecteur.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        vecteur.chiffre1.Text = chiffre2b
                        vecteur.chiffre2.Text = chiffre1h
                    Else
                        vecteur.chiffre1.Text = chiffre1h
                        vecteur.chiffre2.Text = chiffre2b
                    End If
                    vecteur.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        vecteur.chiffre1.Text = chiffre2b
                        vecteur.chiffre2.Text = chiffre1h
                    Else
                        vecteur.chiffre1.Text = chiffre1h
                        vecteur.chiffre2.Text = chiffre2b
                    End If
                    vecteur.signe1.Text = ":"

                End If

                ' The left neighbour's number is compared with 9, the piece's g number.
                If trd3 = 1 Then
                    If operation = 1 Then
                        vecteur.chiffre3.Text = chiffre3d
                        vecteur.chiffre4.Text = chiffre1g
                        vecteur.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            vecteur.chiffre3.Text = chiffre3d
                            vecteur.chiffre4.Text = chiffre1g
                        Else
                            vecteur.chiffre3.Text = chiffre1g
                            vecteur.chiffre4.Text = chiffre3d
                        End If
                        vecteur.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            vecteur.chiffre3.Text = chiffre3d
                            vecteur.chiffre4.Text = chiffre1g
                        Else
                            vecteur.chiffre3.Text = chiffre1g
                            vecteur.chiffre4.Text = chiffre3d
                        End If
                        vecteur.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            vecteur.chiffre3.Text = chiffre3d
                            vecteur.chiffre4.Text = chiffre1g
                        Else
                            vecteur.chiffre3.Text = chiffre1g
                            vecteur.chiffre4.Text = chiffre3d
                        End If
                        vecteur.signe2.Text = ":"
                    End If
                End If
                ' The right neighbour fills the third slot even though it is horizontal, because
                ' the vertical contact is already the first pair.
                If trh3 = 1 Then
                    If operation = 1 Then
                        vecteur.chiffre5.Text = chiffre4g
                        vecteur.chiffre6.Text = chiffre1d
                        vecteur.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            vecteur.chiffre5.Text = chiffre4g
                            vecteur.chiffre6.Text = chiffre1d
                        Else
                            vecteur.chiffre5.Text = chiffre1d
                            vecteur.chiffre6.Text = chiffre4g
                        End If
                        vecteur.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            vecteur.chiffre5.Text = chiffre4g
                            vecteur.chiffre6.Text = chiffre1d
                        Else
                            vecteur.chiffre5.Text = chiffre1d
                            vecteur.chiffre6.Text = chiffre4g
                        End If
                        vecteur.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            vecteur.chiffre5.Text = chiffre4g
                            vecteur.chiffre6.Text = chiffre1d
                        Else
                            vecteur.chiffre5.Text = chiffre1d
                            vecteur.chiffre6.Text = chiffre4g
                        End If
                        vecteur.signe3.Text = ":"
                    End If
                End If
                ' Absent neighbours blank their operands and disable their results in this pass
                ' too.
                If trd3 = 0 Then
                    vecteur.chiffre3.Text = "/"
                    vecteur.chiffre4.Text = "/"
                    vecteur.resultat2.Text = "/"
                    vecteur.resultat2.Enabled = 0
                End If
                If trh3 = 0 Then
                    vecteur.chiffre5.Text = "/"
                    vecteur.chiffre6.Text = "/"
                    vecteur.resultat3.Text = "/"
                    vecteur.resultat3.Enabled = 0
                End If
                If trd3 = 0 And trh3 = 0 Then
                    vecteur.total.Text = "/"
                    vecteur.total.Enabled = 0
                End If
                ' Multiplier labels go only on the slots that hold real operands.
                If chiffremultiple = 1 Then
                    vecteur.m1.Text = nombrechiffre & " x"
                    vecteur.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        vecteur.m3.Text = nombrechiffre & " x"
                        vecteur.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        vecteur.m5.Text = nombrechiffre & " x"
                        vecteur.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' No pass snapped: the piece returns to triangle18_1's position. This also covers a drop
        ' that landed near no placed triangle.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle18_2.Top = triangle18_1.Top
            triangle18_2.Left = triangle18_1.Left
        End If
        ' The counter goes up only for a snap that survived every check, because each rejection
        ' leaves the handler earlier. compteur shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
