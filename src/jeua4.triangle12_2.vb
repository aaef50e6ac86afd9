' Handles the release of the dragged tile triangle12_2 on Panel1. It tries to lock the tile
' against an odd-numbered tile that is already placed (disabled), checks the colour of every edge
' it now touches, and opens a calculseul arithmetic sheet built from the numbers on the matched
' edges. Three placement attempts run in a fixed order: to the right of a tile, to its left, then
' below it. Each attempt runs only if the previous ones found nothing, so at most one sheet opens
' per release. Edge checks talk to couleur_triangle and chiffrage through the form fields
' couleur1/couleur and chiffre/chiffred/chiffreg/chiffreb. A mismatch or an overlap sends the tile
' back onto triangle12_1's position.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Any button other than 1 or 2 skips both early branches and still runs the full placement
    ''' logic. The tile's final Top/Left after this handler is either a snapped grid position or
    ''' triangle12_1's position, except when no candidate is near and the tile stays where it was
    ''' dropped.
    ''' </summary>
    Private Sub triangle12_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle12_2.MouseUpEvent
        ' One sheet variable per placement path. Only the path whose flag ends up at 1 ever
        ' creates its form.
        Dim formulaire1 As calculseul
        Dim formulaire2 As calculseul
        Dim formulaire3 As calculseul
        ' The right button swaps this tile for triangle12_3 and raises that tile. The rest of the
        ' handler does not run after a right release.
        If e.button = 2 Then
            triangle12_2.Visible = False
            triangle12_3.Visible = True
            triangle12_3.BringToFront()
            Exit Sub
        End If
        ' Button 1 is the left button in the same numbering. Clearing _mouseDown ends the drag
        ' state that the move handlers rely on.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags record which edges matched. trg1/trg2/trg3 mean the tile snapped by path
        ' 1, 2 or 3. trdN and trhN mean the second and third edge of that path also found a
        ' neighbour. They must start at 0 because they are form fields that keep their values
        ' between releases.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' The tile's own three edge numbers, fixed for this tile. Each exercise row pairs one of
        ' them with the number read from a neighbour's touching edge, so changing these changes
        ' every sheet this tile produces.
        chiffre1g = 9 : chiffre1d = 3 : chiffre1h = 1
        ' Path 1 looks for a placed tile that the dropped tile can sit to the right of. Only
        ' odd-suffix names (_1, _3, _5) are candidates, and every name is matched by scanning all
        ' Panel1 controls, so the cost grows with 61 × 3 × the control count.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate counts only if it is already placed (Enabled = False). The
                        ' dropped tile must also be higher than socle1's top minus one tile
                        ' height, so a drop down on the base never snaps.
                        If ctrl.Enabled = False And triangle12_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the 8-letter "triangle" prefix. For
                            ' example, "triangle5_3" gives "5_3", and couleur1 becomes "coul5_3d",
                            ' the key for that tile's d side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Tolerance snap: both offsets from the slot at (ctrl.Left + 30,
                            ' ctrl.Top) must lie within ±10 px. Example: ctrl at Left 200, Top
                            ' 100, and tile dropped at Left 236, Top 95 gives offsets 6 and −5, so
                            ' it is accepted and moved to 230/100.
                            If triangle12_2.Top - ctrl.Top <= 10 And triangle12_2.Top - ctrl.Top >= -10 And triangle12_2.Left - (ctrl.Left + 30) <= 10 And triangle12_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' couleur is read just after couleur_triangle ran with the key
                                ' above. Value 4 is accepted on every side in this handler; for
                                ' this side, 2 is the only other value accepted.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage is fed the same key, and its d-side result is
                                    ' copied at once into chiffre2d. The next chiffrage call
                                    ' overwrites chiffred, so the copy must happen here.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" : chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact grid slot is what lets the later
                                    ' neighbour checks use exact equality instead of a tolerance.
                                    triangle12_2.Top = ctrl.Top
                                    triangle12_2.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed. Other tiles' handlers,
                                    ' and this one's own overlap scan, treat disabled tiles as
                                    ' occupied.
                                    triangle12_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Colour mismatch: the tile goes back onto triangle12_1's
                                    ' position and the handler returns before any sheet or counter
                                    ' update. The tile was not disabled yet here, so Enabled needs
                                    ' no reset.
                                    triangle12_2.Top = triangle12_1.Top
                                    triangle12_2.Left = triangle12_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The second edge check runs only after a snap, since it looks for an exact neighbour 30
        ' px to the right of the snapped position.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour on the right touches this tile with its g side, so
                                ' the key ends in "g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle12_2.Left + 30 = ctrl2.Left And triangle12_2.Top = ctrl2.Top Then
                                    ' On the g side, colour 3 or 4 is accepted. The number goes to
                                    ' chiffre3g, which feeds the second exercise row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g" : chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' An adjacent mismatch undoes the snap. The tile was
                                        ' disabled above, so it must be re-enabled to become
                                        ' draggable again.
                                        triangle12_2.Top = triangle12_1.Top
                                        triangle12_2.Left = triangle12_1.Left
                                        triangle12_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third edge: a placed tile exactly 53 px above with the same Left. Its b side touches
        ' this tile.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle12_2.Top - 53 = ctrl3.Top And triangle12_2.Left = ctrl3.Left Then
                                    ' The b side accepts colour 1 or 4. chiffre4b is shared with
                                    ' path 2, which also reads the tile above into it.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b" : chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle12_2.Top = triangle12_1.Top
                                        triangle12_2.Left = triangle12_1.Left
                                        triangle12_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap scan over the even-suffix tiles (_2, _4, _6), which the snap loops never
        ' consider. It runs whether or not path 1 snapped, so a drop exactly onto a placed even
        ' tile is also rejected.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle12_2 itself. It belongs to this even
                            ' set and is disabled after a snap, so it would otherwise always match
                            ' its own position.
                            If triangle12_2.Top = ctrl4.Top And triangle12_2.Left = ctrl4.Left And ctrl4.Name <> "triangle12_2" Then
                                ' Enabled is set before and after the move. The tile ends up
                                ' draggable at triangle12_1's position, and no sheet or counter
                                ' update follows.
                                triangle12_2.Enabled = True
                                triangle12_2.Top = triangle12_1.Top
                                triangle12_2.Left = triangle12_1.Left
                                triangle12_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Path 1 succeeded, so the sheet is built. Row 1 always exists; rows 2 and 3 exist only
        ' when trd1/trh1 found neighbours.
        If trg1 = 1 Then
            ' The form is shown before its fields are filled, so the text boxes are written on a
            ' visible form.
            formulaire1 = New calculseul()
            formulaire1.Show()
            ' operation selects the exercise type: 1 is addition, 2 subtraction, 3 multiplication,
            ' 4 division. Any other value leaves every row's numbers and signs untouched.
            If operation = 1 Then
                formulaire1.chiffre1.Text = chiffre2d
                formulaire1.chiffre2.Text = chiffre1g
                formulaire1.signe1.Text = "+"
            End If
            ' For subtraction, the larger number goes first so the expected answer is not
            ' negative. Example: chiffre2d = 4 against chiffre1g = 9 puts 9 − 4. On a tie the Else
            ' branch runs, which gives the same pair.
            If operation = 2 Then
                If chiffre2d > chiffre1g Then
                    formulaire1.chiffre1.Text = chiffre2d
                    formulaire1.chiffre2.Text = chiffre1g
                Else
                    formulaire1.chiffre1.Text = chiffre1g
                    formulaire1.chiffre2.Text = chiffre2d
                End If
                formulaire1.signe1.Text = "-"
            End If
            If operation = 3 Then
                ' Randomize reseeds from the timer. Rnd lies in [0, 1), so 2·Rnd + 1 lies in [1,
                ' 3), and Int gives 1 or 2 with equal chance. This decides which factor is shown
                ' first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    formulaire1.chiffre1.Text = chiffre2d
                    formulaire1.chiffre2.Text = chiffre1g
                Else
                    formulaire1.chiffre1.Text = chiffre1g
                    formulaire1.chiffre2.Text = chiffre2d
                End If
                formulaire1.signe1.Text = "x"
            End If
            ' Division orders the pair like subtraction, with the larger first. Nothing here
            ' checks that it divides evenly.
            If operation = 4 Then
                If chiffre2d > chiffre1g Then
                    formulaire1.chiffre1.Text = chiffre2d
                    formulaire1.chiffre2.Text = chiffre1g
                Else
                    formulaire1.chiffre1.Text = chiffre1g
                    formulaire1.chiffre2.Text = chiffre2d
                End If
                formulaire1.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's g number with this tile's own d number (3).
            If trd1 = 1 Then
                If operation = 1 Then
                    formulaire1.chiffre3.Text = chiffre3g
                    formulaire1.chiffre4.Text = chiffre1d
                    formulaire1.signe2.Text = "+"
                End If
                If operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        formulaire1.chiffre3.Text = chiffre3g
                        formulaire1.chiffre4.Text = chiffre1d
                    Else
                        formulaire1.chiffre3.Text = chiffre1d
                        formulaire1.chiffre4.Text = chiffre3g
                    End If
                    formulaire1.signe2.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        formulaire1.chiffre3.Text = chiffre3g
                        formulaire1.chiffre4.Text = chiffre1d
                    Else
                        formulaire1.chiffre3.Text = chiffre1d
                        formulaire1.chiffre4.Text = chiffre3g
                    End If
                    formulaire1.signe2.Text = "x"
                End If
                If operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        formulaire1.chiffre3.Text = chiffre3g
                        formulaire1.chiffre4.Text = chiffre1d
                    Else
                        formulaire1.chiffre3.Text = chiffre1d
                        formulaire1.chiffre4.Text = chiffre3g
                    End If
                    formulaire1.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the upper neighbour's b number with this tile's own h number (1).
            If trh1 = 1 Then
                If operation = 1 Then
                    formulaire1.chiffre5.Text = chiffre4b
                    formulaire1.chiffre6.Text = chiffre1h
                    formulaire1.signe3.Text = "+"
                End If
                If operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        formulaire1.chiffre5.Text = chiffre4b
                        formulaire1.chiffre6.Text = chiffre1h
                    Else
                        formulaire1.chiffre5.Text = chiffre1h
                        formulaire1.chiffre6.Text = chiffre4b
                    End If
                    formulaire1.signe3.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        formulaire1.chiffre5.Text = chiffre4b
                        formulaire1.chiffre6.Text = chiffre1h
                    Else
                        formulaire1.chiffre5.Text = chiffre1h
                        formulaire1.chiffre6.Text = chiffre4b
                    End If
                    formulaire1.signe3.Text = "x"
                End If
                If operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        formulaire1.chiffre5.Text = chiffre4b
                        formulaire1.chiffre6.Text = chiffre1h
                    Else
                        formulaire1.chiffre5.Text = chiffre1h
                        formulaire1.chiffre6.Text = chiffre4b
                    End If
                    formulaire1.signe3.Text = ":"
                End If
            End If
            ' Rows with no neighbour are filled with "/" and their answer box is disabled, so the
            ' sheet shows only the edges that actually touch.
            If trd1 = 0 Then
                formulaire1.chiffre3.Text = "/"
                formulaire1.chiffre4.Text = "/"
                formulaire1.resultat2.Text = "/"
                formulaire1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                formulaire1.chiffre5.Text = "/"
                formulaire1.chiffre6.Text = "/"
                formulaire1.resultat3.Text = "/"
                formulaire1.resultat3.Enabled = False
            End If
            ' With only row 1 present, the total box is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                formulaire1.total.Text = "/"
                formulaire1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown number gets the prefix nombrechiffre & " x".
            ' m1 and m2 are always set; the other labels are set only for rows that exist.
            If chiffremultiple = 1 Then
                formulaire1.m1.Text = nombrechiffre & " x"
                formulaire1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    formulaire1.m3.Text = nombrechiffre & " x"
                    formulaire1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    formulaire1.m5.Text = nombrechiffre & " x"
                    formulaire1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Path 2 runs only when path 1 did not snap. It looks for a placed odd tile that the
        ' dropped tile can sit to the left of, at (ctrl.Left − 30, ctrl.Top) within ±10 px.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle12_2.Top < socle1.Top - triangle1_1.Height Then
                                ' This tile's right edge meets the candidate's g side, so the key
                                ' ends in "g", and the accepted colours are 3 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle12_2.Top - ctrl.Top <= 10 And triangle12_2.Top - ctrl.Top >= -10 And triangle12_2.Left - (ctrl.Left - 30) <= 10 And triangle12_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" : chiffrage()
                                        chiffre2g = chiffreg
                                        triangle12_2.Top = ctrl.Top
                                        triangle12_2.Left = ctrl.Left - 30
                                        triangle12_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path.
                                        gauche = 1
                                    Else
                                        triangle12_2.Top = triangle12_1.Top
                                        triangle12_2.Left = triangle12_1.Left
                                        ' A mismatch returns before the overlap scan and before
                                        ' any counter update, as in path 1.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Second edge for path 2: an exact placed neighbour 30 px further left, whose d side
            ' touches this tile.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle12_2.Left - 30 = ctrl2.Left And triangle12_2.Top = ctrl2.Top Then
                                        ' The d side accepts colour 2 or 4. chiffre3d is shared
                                        ' with path 3, which reads a left neighbour the same way.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" : chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle12_2.Top = triangle12_1.Top
                                            triangle12_2.Left = triangle12_1.Left
                                            triangle12_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third edge for path 2, the same as in path 1: a tile 53 px above, b side, colour 1
            ' or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle12_2.Top - 53 = ctrl3.Top And triangle12_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b" : chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle12_2.Top = triangle12_1.Top
                                            triangle12_2.Left = triangle12_1.Left
                                            triangle12_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same even-tile overlap scan as path 1. It runs even when path 2 did not snap,
            ' checking the raw drop position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle12_2.Top = ctrl4.Top And triangle12_2.Left = ctrl4.Left And ctrl4.Name <> "triangle12_2" Then
                                    triangle12_2.Enabled = True
                                    triangle12_2.Top = triangle12_1.Top
                                    triangle12_2.Left = triangle12_1.Left
                                    triangle12_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The sheet for path 2 mirrors path 1 with the sides swapped. Row 1 is the snapped
            ' tile's g number against this tile's d number (3).
            If trg2 = 1 Then
                formulaire2 = New calculseul()
                formulaire2.Show()
                If operation = 1 Then
                    formulaire2.chiffre1.Text = chiffre2g
                    formulaire2.chiffre2.Text = chiffre1d
                    formulaire2.signe1.Text = "+"
                End If
                If operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        formulaire2.chiffre1.Text = chiffre2g
                        formulaire2.chiffre2.Text = chiffre1d
                    Else
                        formulaire2.chiffre1.Text = chiffre1d
                        formulaire2.chiffre2.Text = chiffre2g
                    End If
                    formulaire2.signe1.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        formulaire2.chiffre1.Text = chiffre2g
                        formulaire2.chiffre2.Text = chiffre1d
                    Else
                        formulaire2.chiffre1.Text = chiffre1d
                        formulaire2.chiffre2.Text = chiffre2g
                    End If
                    formulaire2.signe1.Text = "x"
                End If
                If operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        formulaire2.chiffre1.Text = chiffre2g
                        formulaire2.chiffre2.Text = chiffre1d
                    Else
                        formulaire2.chiffre1.Text = chiffre1d
                        formulaire2.chiffre2.Text = chiffre2g
                    End If
                    formulaire2.signe1.Text = ":"
                End If

                ' Row 2 pairs the left neighbour's d number with this tile's g number (9).
                If trd2 = 1 Then
                    If operation = 1 Then
                        formulaire2.chiffre3.Text = chiffre3d
                        formulaire2.chiffre4.Text = chiffre1g
                        formulaire2.signe2.Text = "+"
                    End If
                    If operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            formulaire2.chiffre3.Text = chiffre3d
                            formulaire2.chiffre4.Text = chiffre1g
                        Else
                            formulaire2.chiffre3.Text = chiffre1g
                            formulaire2.chiffre4.Text = chiffre3d
                        End If
                        formulaire2.signe2.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            formulaire2.chiffre3.Text = chiffre3d
                            formulaire2.chiffre4.Text = chiffre1g
                        Else
                            formulaire2.chiffre3.Text = chiffre1g
                            formulaire2.chiffre4.Text = chiffre3d
                        End If
                        formulaire2.signe2.Text = "x"
                    End If
                    If operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            formulaire2.chiffre3.Text = chiffre3d
                            formulaire2.chiffre4.Text = chiffre1g
                        Else
                            formulaire2.chiffre3.Text = chiffre1g
                            formulaire2.chiffre4.Text = chiffre3d
                        End If
                        formulaire2.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is identical to path 1: the upper tile's b number against this tile's h
                ' number (1).
                If trh2 = 1 Then
                    If operation = 1 Then
                        formulaire2.chiffre5.Text = chiffre4b
                        formulaire2.chiffre6.Text = chiffre1h
                        formulaire2.signe3.Text = "+"
                    End If
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            formulaire2.chiffre5.Text = chiffre4b
                            formulaire2.chiffre6.Text = chiffre1h
                        Else
                            formulaire2.chiffre5.Text = chiffre1h
                            formulaire2.chiffre6.Text = chiffre4b
                        End If
                        formulaire2.signe3.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            formulaire2.chiffre5.Text = chiffre4b
                            formulaire2.chiffre6.Text = chiffre1h
                        Else
                            formulaire2.chiffre5.Text = chiffre1h
                            formulaire2.chiffre6.Text = chiffre4b
                        End If
                        formulaire2.signe3.Text = "x"
                    End If
                    If operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            formulaire2.chiffre5.Text = chiffre4b
                            formulaire2.chiffre6.Text = chiffre1h
                        Else
                            formulaire2.chiffre5.Text = chiffre1h
                            formulaire2.chiffre6.Text = chiffre4b
                        End If
                        formulaire2.signe3.Text = ":"
                    End If
                End If
                ' Missing neighbours blank rows 2 and 3 with "/" and disable their answer boxes,
                ' the same rule as in path 1.
                If trd2 = 0 Then
                    formulaire2.chiffre3.Text = "/"
                    formulaire2.chiffre4.Text = "/"
                    formulaire2.resultat2.Text = "/"
                    formulaire2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    formulaire2.chiffre5.Text = "/"
                    formulaire2.chiffre6.Text = "/"
                    formulaire2.resultat3.Text = "/"
                    formulaire2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    formulaire2.total.Text = "/"
                    formulaire2.total.Enabled = False
                End If
                ' Same multiplier labelling as path 1, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    formulaire2.m1.Text = nombrechiffre & " x"
                    formulaire2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        formulaire2.m3.Text = nombrechiffre & " x"
                        formulaire2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        formulaire2.m5.Text = nombrechiffre & " x"
                        formulaire2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Path 3 runs only when neither side snap worked. It places the tile 53 px below a placed
        ' odd tile, and only the tile's h edge touches that tile's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle12_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Tolerance test around the slot directly below. Example: ctrl.Top
                                ' 100 and tile dropped at Top 158 gives 158 − 100 − 53 = 5, which
                                ' is within ±10, so the tile snaps to Top 153.
                                If triangle12_2.Top - ctrl.Top - 53 <= 10 And triangle12_2.Top - ctrl.Top - 53 >= -10 And triangle12_2.Left - ctrl.Left <= 10 And triangle12_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b" : chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snapping below reuses the same 53 px vertical step that
                                        ' paths 1 and 2 use to find the tile above.
                                        triangle12_2.Top = ctrl.Top + 53
                                        triangle12_2.Left = ctrl.Left
                                        triangle12_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle12_2.Top = triangle12_1.Top
                                        triangle12_2.Left = triangle12_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second edge for path 3: an exact placed neighbour 30 px to the left, d side, colour
            ' 2 or 4, stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle12_2.Left - 30 = ctrl2.Left And triangle12_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" : chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle12_2.Top = triangle12_1.Top
                                            triangle12_2.Left = triangle12_1.Left
                                            triangle12_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third edge for path 3: an exact placed neighbour 30 px to the right, g side, colour
            ' 3 or 4. The number goes to chiffre4g, so row 3 here uses the g side instead of b.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle12_2.Left + 30 = ctrl3.Left And triangle12_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g" : chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle12_2.Top = triangle12_1.Top
                                            triangle12_2.Left = triangle12_1.Left
                                            triangle12_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap scan for path 3, with the same even-tile rule and self-exclusion as the
            ' other paths.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle12_2.Top = ctrl4.Top And triangle12_2.Left = ctrl4.Left And ctrl4.Name <> "triangle12_2" Then
                                    triangle12_2.Enabled = True
                                    triangle12_2.Top = triangle12_1.Top
                                    triangle12_2.Left = triangle12_1.Left
                                    triangle12_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The sheet for path 3: row 1 is the upper tile's b number against this tile's h
            ' number (1).
            If trg3 = 1 Then
                formulaire3 = New calculseul()
                formulaire3.Show()
                If operation = 1 Then
                    formulaire3.chiffre1.Text = chiffre2b
                    formulaire3.chiffre2.Text = chiffre1h
                    formulaire3.signe1.Text = "+"
                End If
                If operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        formulaire3.chiffre1.Text = chiffre2b
                        formulaire3.chiffre2.Text = chiffre1h
                    Else
                        formulaire3.chiffre1.Text = chiffre1h
                        formulaire3.chiffre2.Text = chiffre2b
                    End If
                    formulaire3.signe1.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        formulaire3.chiffre1.Text = chiffre2b
                        formulaire3.chiffre2.Text = chiffre1h
                    Else
                        formulaire3.chiffre1.Text = chiffre1h
                        formulaire3.chiffre2.Text = chiffre2b
                    End If
                    formulaire3.signe1.Text = "x"
                End If
                If operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        formulaire3.chiffre1.Text = chiffre2b
                        formulaire3.chiffre2.Text = chiffre1h
                    Else
                        formulaire3.chiffre1.Text = chiffre1h
                        formulaire3.chiffre2.Text = chiffre2b
                    End If
                    formulaire3.signe1.Text = ":"
                End If

                ' Row 2 pairs the left neighbour's d number with this tile's g number (9).
                If trd3 = 1 Then
                    If operation = 1 Then
                        formulaire3.chiffre3.Text = chiffre3d
                        formulaire3.chiffre4.Text = chiffre1g
                        formulaire3.signe2.Text = "+"
                    End If
                    If operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            formulaire3.chiffre3.Text = chiffre3d
                            formulaire3.chiffre4.Text = chiffre1g
                        Else
                            formulaire3.chiffre3.Text = chiffre1g
                            formulaire3.chiffre4.Text = chiffre3d
                        End If
                        formulaire3.signe2.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            formulaire3.chiffre3.Text = chiffre3d
                            formulaire3.chiffre4.Text = chiffre1g
                        Else
                            formulaire3.chiffre3.Text = chiffre1g
                            formulaire3.chiffre4.Text = chiffre3d
                        End If
                        formulaire3.signe2.Text = "x"
                    End If
                    If operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            formulaire3.chiffre3.Text = chiffre3d
                            formulaire3.chiffre4.Text = chiffre1g
                        Else
                            formulaire3.chiffre3.Text = chiffre1g
                            formulaire3.chiffre4.Text = chiffre3d
                        End If
                        formulaire3.signe2.Text = ":"
                    End If
                End If

                ' Row 3 pairs the right neighbour's g number with this tile's d number (3).
                If trh3 = 1 Then
                    If operation = 1 Then
                        formulaire3.chiffre5.Text = chiffre4g
                        formulaire3.chiffre6.Text = chiffre1d
                        formulaire3.signe3.Text = "+"
                    End If
                    If operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            formulaire3.chiffre5.Text = chiffre4g
                            formulaire3.chiffre6.Text = chiffre1d
                        Else
                            formulaire3.chiffre5.Text = chiffre1d
                            formulaire3.chiffre6.Text = chiffre4g
                        End If
                        formulaire3.signe3.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            formulaire3.chiffre5.Text = chiffre4g
                            formulaire3.chiffre6.Text = chiffre1d
                        Else
                            formulaire3.chiffre5.Text = chiffre1d
                            formulaire3.chiffre6.Text = chiffre4g
                        End If
                        formulaire3.signe3.Text = "x"
                    End If
                    If operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            formulaire3.chiffre5.Text = chiffre4g
                            formulaire3.chiffre6.Text = chiffre1d
                        Else
                            formulaire3.chiffre5.Text = chiffre1d
                            formulaire3.chiffre6.Text = chiffre4g
                        End If
                        formulaire3.signe3.Text = ":"
                    End If
                End If
                ' Rows 2 and 3 are blanked with "/" and disabled when their neighbour was not
                ' found, as in the other paths.
                If trd3 = 0 Then
                    formulaire3.chiffre3.Text = "/"
                    formulaire3.chiffre4.Text = "/"
                    formulaire3.resultat2.Text = "/"
                    formulaire3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    formulaire3.chiffre5.Text = "/"
                    formulaire3.chiffre6.Text = "/"
                    formulaire3.resultat3.Text = "/"
                    formulaire3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    formulaire3.total.Text = "/"
                    formulaire3.total.Enabled = False
                End If
                ' Multiplier labels for path 3, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    formulaire3.m1.Text = nombrechiffre & " x"
                    formulaire3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        formulaire3.m3.Text = nombrechiffre & " x"
                        formulaire3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        formulaire3.m5.Text = nombrechiffre & " x"
                        formulaire3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No path snapped, so the tile returns onto triangle12_1's position. Early exits above
        ' have already done this, so this line handles drops that were near no candidate at all.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle12_2.Top = triangle12_1.Top
            triangle12_2.Left = triangle12_1.Left
        End If
        ' Exactly one path can set its flag, so the placed-tile counter rises by one per
        ' successful release. The new count is shown in the compteur label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
