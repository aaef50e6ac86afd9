' Handles the release of the triangle37_2 tile: it tries to snap the tile against a tile already
' placed on Panel1, checks the tile's other edges against nearby tiles, and then opens a
' calculseul form filled with the number pairs those edges form. Three placements are tried in a
' fixed order: to the right of a placed tile, then to its left, then below it. Each later attempt
' runs only when no earlier one set its trg flag. Edge checks pass data through shared state:
' couleur1 is set before couleur_triangle() and couleur is read after it, and chiffre is set
' before chiffrage() and chiffred, chiffreg or chiffreb is read after it. A rejected drop puts the
' tile back at triangle37_1's position and leaves early, and only a kept drop raises
' compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over the tile. Disabled controls on Panel1 count as placed tiles
    ''' throughout, so disabling triangle37_2 here is what makes it a placed tile for later drops.
    ''' Any Exit Sub below skips both the calculseul form and the counter update.
    ''' </summary>
    Private Sub triangle37_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle37_2.MouseUpEvent
        ' A right-click hides this tile and brings triangle37_3 forward. The rest of the handler
        ' does not run.
        If e.button = 2 Then
            triangle37_2.Visible = False
            triangle37_3.Visible = True
            triangle37_3.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. Any other button except the right one still runs
        ' the whole placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags start at zero on each release. trg1, trg2 and trg3 record which of the
        ' three placements succeeded. The trd and trh flags record whether a second or third edge
        ' pair was found for that placement, and they decide which rows of the calculseul form are
        ' filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The dragged tile's own edge numbers are fixed: 1 on its g edge, 4 on its d edge and 7 on
        ' its h edge. Each number is paired against the facing edge number of a neighbour.
        chiffre1g = 1
        chiffre1d = 4

        chiffre1h = 7

        ' First placement: the tile is tested for sitting to the right of any placed tile whose
        ' name ends in _1, _3 or _5, across indices 1 to 61. Every name is matched against every
        ' control on Panel1, so one release costs 183 full passes over the panel.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Snapping is allowed only while the tile is above the base row. For
                        ' example, with socle1.Top = 500 and triangle1_1.Height = 53, the tile's
                        ' Top must be below 447.
                        If ctrl.Enabled = False And triangle37_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest of the name. For example, "triangle12_3" gives couleur1 =
                            ' "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Tolerance is ±10 pixels around the spot 30 px to the right of ctrl.
                            ' For example, with ctrl at Top 100 and Left 200, a tile at Top 106
                            ' and Left 223 gives differences of 6 and -7, so it matches.
                            If triangle37_2.Top - ctrl.Top <= 10 And triangle37_2.Top - ctrl.Top >= -10 And triangle37_2.Left - (ctrl.Left + 30) <= 10 And triangle37_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' couleur_triangle() runs for every placed tile, but its result
                                ' matters only here. Colour 2 or 4 on ctrl's d edge accepts the
                                ' join; any other colour rejects the drop.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is required because the
                                    ' neighbour checks that follow use exact equality, not the ±10
                                    ' tolerance.
                                    triangle37_2.Top = ctrl.Top
                                    triangle37_2.Left = ctrl.Left + 30
                                    triangle37_2.Enabled = False
                                    trg1 = 1

                                Else
                                    ' The edge colours do not match, so the tile goes back to
                                    ' triangle37_1's spot. Enabled is left unchanged and nothing
                                    ' is counted.
                                    triangle37_2.Top = triangle37_1.Top
                                    triangle37_2.Left = triangle37_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-hand neighbour: a placed tile exactly 30 px to the right at the same Top. Its g
        ' edge is tested against this tile's d edge.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle37_2.Left + 30 = ctrl2.Left And triangle37_2.Top = ctrl2.Top Then
                                    ' Colour 3 or 4 on the neighbour's g edge is accepted.
                                    ' chiffre3g is later paired with chiffre1d in the second row
                                    ' of the form.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The tile was disabled when it snapped, so it is enabled
                                        ' again here. Otherwise a rejected tile would stay counted
                                        ' as placed in later scans.
                                        triangle37_2.Top = triangle37_1.Top
                                        triangle37_2.Left = triangle37_1.Left
                                        triangle37_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Neighbour above: a placed tile whose Top is exactly 53 px higher at the same Left. Its b
        ' edge faces this tile's h edge.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle37_2.Top - 53 = ctrl3.Top And triangle37_2.Left = ctrl3.Left Then
                                    ' Colour 1 or 4 on the b edge is accepted. chiffre4b goes into
                                    ' the third row of the form, paired with chiffre1h.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle37_2.Top = triangle37_1.Top
                                        triangle37_2.Left = triangle37_1.Left
                                        triangle37_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check: if any placed tile ending in _2, _4 or _6, other than this one, already
        ' sits at exactly the same position, the drop is undone. This runs even when no placement
        ' flag is set.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the tile from rejecting itself once it has been
                            ' disabled by a snap.
                            If triangle37_2.Top = ctrl4.Top And triangle37_2.Left = ctrl4.Left And ctrl4.Name <> "triangle37_2" Then
                                triangle37_2.Enabled = True
                                triangle37_2.Top = triangle37_1.Top
                                triangle37_2.Left = triangle37_1.Left
                                triangle37_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul form is created for each kept drop and shown before its labels are
        ' filled. Row 1 pairs the left tile's d number with this tile's g number.
        If trg1 = 1 Then
            Dim vol As New calculseul
            vol.Show()
            ' Operation 1 keeps the fixed order: the neighbour's number first, then the tile's own
            ' number.
            If operation = 1 Then
                vol.chiffre1.Text = chiffre2d
                vol.chiffre2.Text = chiffre1g
                vol.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Operations 2 and 4 put the larger number first. For example, chiffre2d = 3
                ' against chiffre1g = 1 shows 3 - 1, while chiffre2d = 0 shows 1 - 0.
                If chiffre2d > chiffre1g Then
                    vol.chiffre1.Text = chiffre2d
                    vol.chiffre2.Text = chiffre1g
                Else
                    vol.chiffre1.Text = chiffre1g
                    vol.chiffre2.Text = chiffre2d
                End If
                vol.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Because Rnd() lies in [0, 1), Int(2 * Rnd() +
                ' 1) is 1 or 2, so the order of the two factors is a coin toss.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    vol.chiffre1.Text = chiffre2d
                    vol.chiffre2.Text = chiffre1g
                Else
                    vol.chiffre1.Text = chiffre1g
                    vol.chiffre2.Text = chiffre2d
                End If
                vol.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    vol.chiffre1.Text = chiffre2d
                    vol.chiffre2.Text = chiffre1g
                Else
                    vol.chiffre1.Text = chiffre1g
                    vol.chiffre2.Text = chiffre2d
                End If
                vol.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour matched. It follows the same
            ' operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    vol.chiffre3.Text = chiffre3g
                    vol.chiffre4.Text = chiffre1d
                    vol.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        vol.chiffre3.Text = chiffre3g
                        vol.chiffre4.Text = chiffre1d
                    Else
                        vol.chiffre3.Text = chiffre1d
                        vol.chiffre4.Text = chiffre3g
                    End If
                    vol.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        vol.chiffre3.Text = chiffre3g

                        vol.chiffre4.Text = chiffre1d
                    Else
                        vol.chiffre3.Text = chiffre1d

                        vol.chiffre4.Text = chiffre3g
                    End If
                    vol.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        vol.chiffre3.Text = chiffre3g
                        vol.chiffre4.Text = chiffre1d
                    Else
                        vol.chiffre3.Text = chiffre1d

                        vol.chiffre4.Text = chiffre3g
                    End If
                    vol.signe2.Text = ":"
                End If
            End If
            ' les triangles H
            If trh1 = 1 Then
                ' Row 3 uses the neighbour above, pairing chiffre4b with the tile's h number 7.
                If operation = 1 Then
                    vol.chiffre5.Text = chiffre4b
                    vol.chiffre6.Text = chiffre1h
                    vol.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        vol.chiffre5.Text = chiffre4b
                        vol.chiffre6.Text = chiffre1h
                    Else
                        vol.chiffre5.Text = chiffre1h
                        vol.chiffre6.Text = chiffre4b
                    End If
                    vol.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        vol.chiffre5.Text = chiffre4b
                        vol.chiffre6.Text = chiffre1h
                    Else
                        vol.chiffre5.Text = chiffre1h
                        vol.chiffre6.Text = chiffre4b
                    End If
                    vol.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        vol.chiffre5.Text = chiffre4b
                        vol.chiffre6.Text = chiffre1h
                    Else
                        vol.chiffre5.Text = chiffre1h

                        vol.chiffre6.Text = chiffre4b
                    End If
                    vol.signe3.Text = ":"
                End If
            End If
            ' Rows with no matched neighbour show "/" and their result box is disabled, so only
            ' real pairs can be answered.
            If trd1 = 0 Then
                vol.chiffre3.Text = "/"
                vol.chiffre4.Text = "/"
                vol.resultat2.Text = "/"
                vol.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                vol.chiffre5.Text = "/"
                vol.chiffre6.Text = "/"
                vol.resultat3.Text = "/"
                vol.resultat3.Enabled = False
            End If
            ' The total box is disabled only when row 1 is the only pair.
            If trd1 = 0 And trh1 = 0 Then
                vol.total.Text = "/"
                vol.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of row 1 always get the nombrechiffre
            ' prefix. The labels of rows 2 and 3 get it only if those rows are in use.
            If chiffremultiple = 1 Then
                vol.m1.Text = nombrechiffre & " x"
                vol.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    vol.m3.Text = nombrechiffre & " x"
                    vol.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    vol.m5.Text = nombrechiffre & " x"
                    vol.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second placement, tried only when the tile did not land to the right of a placed tile:
        ' the tile is tested for sitting 30 px to the left of a placed tile.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle37_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 tolerance, centred on ctrl.Left - 30. For example, with
                                ' ctrl at Left 200, a tile Left between 160 and 180 matches.
                                If triangle37_2.Top - ctrl.Top <= 10 And triangle37_2.Top - ctrl.Top >= -10 And triangle37_2.Left - (ctrl.Left - 30) <= 10 And triangle37_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' This time ctrl's g edge faces this tile's d edge, so colour
                                    ' 3 or 4 is required.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle37_2.Top = ctrl.Top
                                        triangle37_2.Left = ctrl.Left - 30
                                        triangle37_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch and is not cleared at
                                        ' the start of the handler.
                                        gauche = 1
                                    Else
                                        triangle37_2.Top = triangle37_1.Top
                                        triangle37_2.Left = triangle37_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour: a placed tile exactly 30 px to the left. Its d edge needs
            ' colour 2 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle37_2.Left - 30 = ctrl2.Left And triangle37_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle37_2.Top = triangle37_1.Top
                                            triangle37_2.Left = triangle37_1.Left
                                            triangle37_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Neighbour above, checked the same way as in the first placement. It fills chiffre4b
            ' and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle37_2.Top - 53 = ctrl3.Top And triangle37_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle37_2.Top = triangle37_1.Top
                                            triangle37_2.Left = triangle37_1.Left
                                            triangle37_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap rejection as after the first placement.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_2.Top = ctrl4.Top And triangle37_2.Left = ctrl4.Left And ctrl4.Name <> "triangle37_2" Then
                                    triangle37_2.Enabled = True
                                    triangle37_2.Top = triangle37_1.Top
                                    triangle37_2.Left = triangle37_1.Left
                                    triangle37_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs chiffre2g with the tile's d number 4, row 2 pairs chiffre3d with the g
            ' number 1, and row 3 pairs chiffre4b with the h number 7.
            If trg2 = 1 Then

                Dim vol2 As New calculseul
                vol2.Show()
                ' The operation rules match the first placement: "+" keeps the order, "-" and ":"
                ' put the larger number first, and "x" picks a random order.
                If operation = 1 Then
                    vol2.chiffre1.Text = chiffre2g
                    vol2.chiffre2.Text = chiffre1d
                    vol2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        vol2.chiffre1.Text = chiffre2g
                        vol2.chiffre2.Text = chiffre1d
                    Else
                        vol2.chiffre1.Text = chiffre1d
                        vol2.chiffre2.Text = chiffre2g
                    End If
                    vol2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        vol2.chiffre1.Text = chiffre2g
                        vol2.chiffre2.Text = chiffre1d
                    Else
                        vol2.chiffre1.Text = chiffre1d
                        vol2.chiffre2.Text = chiffre2g
                    End If
                    vol2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        vol2.chiffre1.Text = chiffre2g
                        vol2.chiffre2.Text = chiffre1d
                    Else
                        vol2.chiffre1.Text = chiffre1d
                        vol2.chiffre2.Text = chiffre2g
                    End If
                    vol2.signe1.Text = ":"
                End If

                ' Row 2 is present only if the left-hand neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        vol2.chiffre3.Text = chiffre3d
                        vol2.chiffre4.Text = chiffre1g
                        vol2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            vol2.chiffre3.Text = chiffre3d
                            vol2.chiffre4.Text = chiffre1g
                        Else
                            vol2.chiffre3.Text = chiffre1g
                            vol2.chiffre4.Text = chiffre3d
                        End If
                        vol2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            vol2.chiffre3.Text = chiffre3d
                            vol2.chiffre4.Text = chiffre1g
                        Else
                            vol2.chiffre3.Text = chiffre1g
                            vol2.chiffre4.Text = chiffre3d
                        End If
                        vol2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            vol2.chiffre3.Text = chiffre3d
                            vol2.chiffre4.Text = chiffre1g
                        Else
                            vol2.chiffre3.Text = chiffre1g
                            vol2.chiffre4.Text = chiffre3d
                        End If
                        vol2.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is present only if a neighbour above matched.
                If trh2 = 1 Then
                    If operation = 1 Then
                        vol2.chiffre5.Text = chiffre4b
                        vol2.chiffre6.Text = chiffre1h
                        vol2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            vol2.chiffre5.Text = chiffre4b
                            vol2.chiffre6.Text = chiffre1h
                        Else
                            vol2.chiffre5.Text = chiffre1h
                            vol2.chiffre6.Text = chiffre4b
                        End If
                        vol2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            vol2.chiffre5.Text = chiffre4b
                            vol2.chiffre6.Text = chiffre1h
                        Else
                            vol2.chiffre5.Text = chiffre1h
                            vol2.chiffre6.Text = chiffre4b
                        End If
                        vol2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            vol2.chiffre5.Text = chiffre4b
                            vol2.chiffre6.Text = chiffre1h
                        Else
                            vol2.chiffre5.Text = chiffre1h
                            vol2.chiffre6.Text = chiffre4b
                        End If
                        vol2.signe3.Text = ":"
                    End If
                End If

                ' Missing rows get "/" placeholders and disabled result boxes, exactly as in the
                ' first placement's form.
                If trd2 = 0 Then
                    vol2.chiffre3.Text = "/"
                    vol2.chiffre4.Text = "/"
                    vol2.resultat2.Text = "/"
                    vol2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    vol2.chiffre5.Text = "/"
                    vol2.chiffre6.Text = "/"
                    vol2.resultat3.Text = "/"
                    vol2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    vol2.total.Text = "/"
                    vol2.total.Enabled = False
                End If
                ' The nombrechiffre prefix follows the same row rules as in the first form.
                If chiffremultiple = 1 Then
                    vol2.m1.Text = nombrechiffre & " x"
                    vol2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        vol2.m3.Text = nombrechiffre & " x"
                        vol2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        vol2.m5.Text = nombrechiffre & " x"
                        vol2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' Third placement, tried only when neither side placement succeeded: the tile is tested
        ' for sitting 53 px below a placed tile.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle37_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Tolerance is ±10 around Top = ctrl.Top + 53 and Left =
                                ' ctrl.Left. For example, with ctrl.Top = 100, a tile Top between
                                ' 143 and 163 matches.
                                If triangle37_2.Top - ctrl.Top - 53 <= 10 And triangle37_2.Top - ctrl.Top - 53 >= -10 And triangle37_2.Left - ctrl.Left <= 10 And triangle37_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap sets Top to exactly 53 px below ctrl, so the
                                        ' neighbour checks can compare exact coordinates.
                                        triangle37_2.Top = ctrl.Top + 53
                                        triangle37_2.Left = ctrl.Left
                                        triangle37_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle37_2.Top = triangle37_1.Top
                                        triangle37_2.Left = triangle37_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour, 30 px to the left. Its d number goes to chiffre3d and row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle37_2.Left - 30 = ctrl2.Left And triangle37_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle37_2.Top = triangle37_1.Top
                                            triangle37_2.Left = triangle37_1.Left
                                            triangle37_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' In this placement the third check looks at a right-hand neighbour, 30 px to the
            ' right, instead of a tile above. trh3 marks that match.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle37_2.Left + 30 = ctrl3.Left And triangle37_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre4g fills row 3 here, paired with the tile's d
                                            ' number 4, so row 3 means a different edge than in
                                            ' the other two forms.
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle37_2.Top = triangle37_1.Top
                                            triangle37_2.Left = triangle37_1.Left
                                            triangle37_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap rejection as after the other placements.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_2.Top = ctrl4.Top And triangle37_2.Left = ctrl4.Left And ctrl4.Name <> "triangle37_2" Then
                                    triangle37_2.Enabled = True
                                    triangle37_2.Top = triangle37_1.Top
                                    triangle37_2.Left = triangle37_1.Left
                                    triangle37_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the upper tile's b number with this tile's h number 7.
            If trg3 = 1 Then
                Dim vol3 As New calculseul
                vol3.Show()
                If operation = 1 Then
                    vol3.chiffre1.Text = chiffre2b
                    vol3.chiffre2.Text = chiffre1h
                    vol3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        vol3.chiffre1.Text = chiffre2b
                        vol3.chiffre2.Text = chiffre1h
                    Else
                        vol3.chiffre1.Text = chiffre1h
                        vol3.chiffre2.Text = chiffre2b
                    End If
                    vol3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        vol3.chiffre1.Text = chiffre2b
                        vol3.chiffre2.Text = chiffre1h
                    Else
                        vol3.chiffre1.Text = chiffre1h
                        vol3.chiffre2.Text = chiffre2b
                    End If
                    vol3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        vol3.chiffre1.Text = chiffre2b
                        vol3.chiffre2.Text = chiffre1h
                    Else
                        vol3.chiffre1.Text = chiffre1h
                        vol3.chiffre2.Text = chiffre2b
                    End If
                    vol3.signe1.Text = ":"
                End If

                ' Row 2 pairs the left neighbour's d number with this tile's g number 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        vol3.chiffre3.Text = chiffre3d
                        vol3.chiffre4.Text = chiffre1g
                        vol3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            vol3.chiffre3.Text = chiffre3d
                            vol3.chiffre4.Text = chiffre1g
                        Else
                            vol3.chiffre3.Text = chiffre1g
                            vol3.chiffre4.Text = chiffre3d
                        End If
                        vol3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            vol3.chiffre3.Text = chiffre3d
                            vol3.chiffre4.Text = chiffre1g
                        Else
                            vol3.chiffre3.Text = chiffre1g
                            vol3.chiffre4.Text = chiffre3d
                        End If
                        vol3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            vol3.chiffre3.Text = chiffre3d
                            vol3.chiffre4.Text = chiffre1g
                        Else
                            vol3.chiffre3.Text = chiffre1g
                            vol3.chiffre4.Text = chiffre3d
                        End If
                        vol3.signe2.Text = ":"
                    End If
                End If
                ' ajout premier triangle chiffre5 et 6

                If trh3 = 1 Then
                    ' Row 3 pairs the right neighbour's g number with this tile's d number 4.
                    If operation = 1 Then
                        vol3.chiffre5.Text = chiffre4g
                        vol3.chiffre6.Text = chiffre1d
                        vol3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            vol3.chiffre5.Text = chiffre4g
                            vol3.chiffre6.Text = chiffre1d
                        Else
                            vol3.chiffre5.Text = chiffre1d
                            vol3.chiffre6.Text = chiffre4g
                        End If
                        vol3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            vol3.chiffre5.Text = chiffre4g
                            vol3.chiffre6.Text = chiffre1d
                        Else
                            vol3.chiffre5.Text = chiffre1d
                            vol3.chiffre6.Text = chiffre4g
                        End If
                        vol3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            vol3.chiffre5.Text = chiffre4g
                            vol3.chiffre6.Text = chiffre1d
                        Else
                            vol3.chiffre5.Text = chiffre1d
                            vol3.chiffre6.Text = chiffre4g
                        End If
                        vol3.signe3.Text = ":"
                    End If
                End If

                ' Missing rows become "/" with disabled result boxes, as in the other two forms.
                If trd3 = 0 Then
                    vol3.chiffre3.Text = "/"
                    vol3.chiffre4.Text = "/"
                    vol3.resultat2.Text = "/"
                    vol3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    vol3.chiffre5.Text = "/"
                    vol3.chiffre6.Text = "/"
                    vol3.resultat3.Text = "/"
                    vol3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    vol3.total.Text = "/"
                    vol3.total.Enabled = False
                End If
                ' The nombrechiffre prefix follows the same row rules as in the other forms.
                If chiffremultiple = 1 Then
                    vol3.m1.Text = nombrechiffre & " x"
                    vol3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        vol3.m3.Text = nombrechiffre & " x"
                        vol3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        vol3.m5.Text = nombrechiffre & " x"
                        vol3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' No placement succeeded: the tile returns to triangle37_1's position and stays enabled
        ' for another drag.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle37_2.Top = triangle37_1.Top
            triangle37_2.Left = triangle37_1.Left
        End If
        ' Only one placement can succeed per release, so each kept drop raises compteurtriangle by
        ' exactly one. The new value is shown in the compteur label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
