' Handles the release of the mouse over the draggable triangle piece triangle47_2 on Panel1. A
' right click swaps it for triangle47_3; any other button tries to attach it to a piece already
' placed. The attachment is tried against three anchor positions in turn: just right of a placed
' piece, just left of one, then directly below one. Each test reads a side's colour and number
' through the shared fields couleur1/couleur and chiffre, using the routines couleur_triangle and
' chiffrage. Once an anchor is accepted, the piece's other two sides are matched against exactly
' adjacent placed pieces, and an exact overlap with another placed piece sends it back. An
' accepted placement opens a calculseul form with one operation per matched pair of sides and
' raises the placed-piece counter.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Every flag, number and counter this handler reads or writes is a class field, not a local.
    ''' These fields are shared with couleur_triangle and chiffrage, so the order of assignments
    ''' before each call matters.
    ''' </summary>
    Private Sub triangle47_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle47_2.MouseUpEvent
        Dim resumer As calculseul
        Dim resumerg As calculseul
        Dim resumerh As calculseul
        ' Button value 2 is the right button. The piece is hidden and triangle47_3 is shown in
        ' front of the other controls. The handler then stops, so no snapping, form or counting
        ' happens on a right-button release.
        If e.button = 2 Then
            triangle47_2.Visible = False
            triangle47_3.Visible = True
            triangle47_3.BringToFront()
            Exit Sub
        End If
        ' Button 1 clears the shared _mouseDown flag. The placement logic below still runs for
        ' every button value except 2.
        If e.button = 1 Then
            _mouseDown = False

        End If

        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The numbers on this piece's own three sides: 7 on g, 3 on d and 2 on h. Each one is
        ' paired with the number on the touching side of a neighbour when the operations are
        ' written into the result form.
        chiffre1g = 7
        chiffre1d = 3
        chiffre1h = 2
        ' First anchor: look for a placed piece that this one sits just to the right of. The names
        ' tried are triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5, so 183 names. Each
        ' name is found by scanning every control in Panel1, and the scan does not stop after a
        ' match.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed, because a piece is disabled when
                        ' it snaps. The drop is only considered while the piece's top is above
                        ' socle1's top by at least the height of triangle1_1.
                        If ctrl.Enabled = False And triangle47_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter prefix "triangle". For
                            ' triangle12_3 this gives "coul12_3d", the key for that piece's d
                            ' side. couleur_triangle is called with this key in couleur1, and
                            ' couleur is read right after.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap tolerance: the piece must be within 10 pixels vertically of the
                            ' placed piece and within 10 pixels horizontally of a spot 30 pixels
                            ' to its right. Example: a placed piece at Top 100, Left 200 and a
                            ' drop at Top 105, Left 236 give differences 5 and 6, so the piece
                            ' snaps to Top 100, Left 230.
                            If triangle47_2.Top - ctrl.Top <= 10 And triangle47_2.Top - ctrl.Top >= -10 And triangle47_2.Left - (ctrl.Left + 30) <= 10 And triangle47_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side only colour values 1 and 4 are accepted. Any other
                                ' value returns the piece to its home spot and ends the handler.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre names the side to read. After chiffrage runs, its
                                    ' result is taken from chiffred and kept as chiffre2d, the
                                    ' number facing this piece's g side (7).
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Move to the exact offset position so the later neighbour and
                                    ' overlap tests can use exact equality instead of a tolerance.
                                    triangle47_2.Top = ctrl.Top
                                    triangle47_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same marker the
                                    ' scans in this handler use for every fixed piece.
                                    triangle47_2.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Rejected colour: the piece goes back to triangle47_1's
                                    ' position and the handler stops before any flag, form or
                                    ' counter is touched.
                                    triangle47_2.Top = triangle47_1.Top
                                    triangle47_2.Left = triangle47_1.Left

                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next

        Next
        ' Second side for the right-of anchor: a placed piece exactly 30 pixels further right on
        ' the same row. No tolerance is needed, because this piece now has snapped coordinates.
        ' That piece's g side must have colour 2 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle47_2.Left + 30 = ctrl2.Left And triangle47_2.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with this piece's d number (3)
                                        ' in row 2 of the result form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle47_2.Top = triangle47_1.Top
                                        triangle47_2.Left = triangle47_1.Left

                                        ' A rejection after snapping also re-enables the piece,
                                        ' undoing the placed marker set in the first pass so it
                                        ' can be dragged again.
                                        triangle47_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If
                    Next
                Next
            Next
        End If
        ' Third side: a placed piece whose top is exactly 53 pixels higher at the same Left. Any
        ' colour from 1 to 4 is accepted here, so only a value outside that range rejects the
        ' drop.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle47_2.Top - 53 = ctrl3.Top And triangle47_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        ' chiffre4b, the number on the upper piece's b side, is
                                        ' later paired with this piece's h number (2) in row 3.
                                        trh1 = 1

                                    Else
                                        triangle47_2.Top = triangle47_1.Top
                                        triangle47_2.Left = triangle47_1.Left
                                        triangle47_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If
                    Next
                Next
            Next
        End If



        ' Overlap check over even-suffixed names (_2, _4, _6). If another placed piece already has
        ' exactly this Top and Left, the drop is undone. It runs whether or not an anchor was
        ' found.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle47_2 is excluded by name: it is itself disabled after
                            ' snapping and would otherwise always match itself. Only an exact
                            ' position match counts; partial overlaps are not tested.
                            If triangle47_2.Top = ctrl4.Top And triangle47_2.Left = ctrl4.Left And ctrl4.Name <> "triangle47_2" Then

                                triangle47_2.Enabled = True

                                triangle47_2.Top = triangle47_1.Top
                                triangle47_2.Left = triangle47_1.Left
                                triangle47_2.Enabled = True
                                Exit Sub
                            End If

                        End If

                    End If
                Next
            Next

        Next
        ' Right-of anchor accepted: a new calculseul form is opened and up to three rows are
        ' filled, one operation per pair of touching numbers.
        If trg1 = 1 Then
            resumer = New calculseul
            resumer.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the kind of sum. 1 is addition in the given order. 2 is subtraction
            ' with the operand that compares greater written first. 3 is multiplication in random
            ' order. 4 is division with the greater operand first.
            If operation = 1 Then
                resumer.chiffre1.Text = chiffre2d
                resumer.chiffre2.Text = chiffre1g
                resumer.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: chiffre2d 9 against 7 writes 9 - 7, while chiffre2d 4 writes 7 - 4, so
                ' the first operand is never the smaller one.
                If chiffre2d > chiffre1g Then
                    resumer.chiffre1.Text = chiffre2d
                    resumer.chiffre2.Text = chiffre1g
                Else
                    resumer.chiffre1.Text = chiffre1g
                    resumer.chiffre2.Text = chiffre2d
                End If
                resumer.signe1.Text = "-"

            ElseIf operation = 3 Then

                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with about equal chance. That choice decides which operand is written
                ' first. Randomize reseeds the generator before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    resumer.chiffre1.Text = chiffre2d
                    resumer.chiffre2.Text = chiffre1g

                Else
                    resumer.chiffre1.Text = chiffre1g
                    resumer.chiffre2.Text = chiffre2d
                End If
                resumer.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    resumer.chiffre1.Text = chiffre2d
                    resumer.chiffre2.Text = chiffre1g
                Else
                    resumer.chiffre1.Text = chiffre1g
                    resumer.chiffre2.Text = chiffre2d
                End If
                resumer.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour matched; otherwise it is blanked
            ' further down.
            If trd1 = 1 Then
                If operation = 1 Then
                    resumer.chiffre3.Text = chiffre3g
                    resumer.chiffre4.Text = chiffre1d
                    resumer.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        resumer.chiffre3.Text = chiffre3g
                        resumer.chiffre4.Text = chiffre1d
                    Else
                        resumer.chiffre3.Text = chiffre1d
                        resumer.chiffre4.Text = chiffre3g
                    End If
                    resumer.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resumer.chiffre3.Text = chiffre3g
                        resumer.chiffre4.Text = chiffre1d
                    Else
                        resumer.chiffre3.Text = chiffre1d
                        resumer.chiffre4.Text = chiffre3g
                    End If
                    resumer.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resumer.chiffre3.Text = chiffre3g
                        resumer.chiffre4.Text = chiffre1d
                    Else
                        resumer.chiffre3.Text = chiffre1d
                        resumer.chiffre4.Text = chiffre3g
                    End If
                    resumer.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's b number with this piece's h number, and is filled
            ' only if that neighbour matched.
            If trh1 = 1 Then
                If operation = 1 Then
                    resumer.chiffre5.Text = chiffre4b
                    resumer.chiffre6.Text = chiffre1h
                    resumer.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        resumer.chiffre5.Text = chiffre4b
                        resumer.chiffre6.Text = chiffre1h

                    Else
                        resumer.chiffre5.Text = chiffre1h
                        resumer.chiffre6.Text = chiffre4b
                    End If
                    resumer.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resumer.chiffre5.Text = chiffre4b
                        resumer.chiffre6.Text = chiffre1h
                    Else
                        resumer.chiffre5.Text = chiffre1h
                        resumer.chiffre6.Text = chiffre4b
                    End If
                    resumer.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        resumer.chiffre5.Text = chiffre4b
                        resumer.chiffre6.Text = chiffre1h

                    Else
                        resumer.chiffre5.Text = chiffre1h
                        resumer.chiffre6.Text = chiffre4b
                    End If
                    resumer.signe3.Text = ":"
                End If
            End If
            ' For a missing neighbour, its row shows "/" in both operands and in the result box,
            ' and the result box is disabled.
            If trd1 = 0 Then
                resumer.chiffre3.Text = "/"
                resumer.chiffre4.Text = "/"
                resumer.resultat2.Text = "/"
                resumer.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                resumer.chiffre5.Text = "/"
                resumer.chiffre6.Text = "/"
                resumer.resultat3.Text = "/"
                resumer.resultat3.Enabled = False
            End If
            ' When only row 1 is filled, the total box is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                resumer.total.Text = "/"
                resumer.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a filled row is prefixed with
            ' nombrechiffre followed by " x". Rows left as "/" keep their labels.
            If chiffremultiple = 1 Then
                resumer.m1.Text = nombrechiffre & " x"
                resumer.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    resumer.m3.Text = nombrechiffre & " x"
                    resumer.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    resumer.m5.Text = nombrechiffre & " x"
                    resumer.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If
        ' Second anchor, tried only when the first found nothing: the piece sits just to the left
        ' of a placed piece. It meets that piece's g side, which must have colour 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle47_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10-pixel tolerance, but around a spot 30 pixels left of
                                ' the placed piece. Example: a placed piece at Left 200 and a drop
                                ' at Left 165 give 165 - 170 = -5, so the piece snaps to Left 170.
                                If triangle47_2.Top - ctrl.Top <= 10 And triangle47_2.Top - ctrl.Top >= -10 And triangle47_2.Left - (ctrl.Left - 30) <= 10 And triangle47_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle47_2.Top = ctrl.Top
                                        triangle47_2.Left = ctrl.Left - 30
                                        triangle47_2.Enabled = False
                                        trg2 = 1

                                        ' gauche is set to 1 only on this anchor; this handler
                                        ' never sets it back to 0.
                                        gauche = 1
                                    Else
                                        triangle47_2.Top = triangle47_1.Top
                                        triangle47_2.Left = triangle47_1.Left

                                        Exit Sub
                                    End If

                                End If


                            End If
                        End If

                    Next


                Next
            Next
            ' Left-of anchor: the second side is a placed piece exactly 30 pixels further left.
            ' Its d side must have colour 1 or 4, and its number is later paired with this piece's
            ' g number (7).
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle47_2.Left - 30 = ctrl2.Left And triangle47_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle47_2.Top = triangle47_1.Top
                                            triangle47_2.Left = triangle47_1.Left
                                            triangle47_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' The neighbour above is tested exactly as for the first anchor. It reuses the field
            ' chiffre4b and records its match in trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle47_2.Top - 53 = ctrl3.Top And triangle47_2.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle47_2.Top = triangle47_1.Top
                                            triangle47_2.Left = triangle47_1.Left
                                            triangle47_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If


            ' Same exact-overlap check over even-suffixed pieces as after the first anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_2.Top = ctrl4.Top And triangle47_2.Left = ctrl4.Left And ctrl4.Name <> "triangle47_2" Then

                                    triangle47_2.Enabled = True

                                    triangle47_2.Top = triangle47_1.Top
                                    triangle47_2.Left = triangle47_1.Left
                                    triangle47_2.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If
                    Next
                Next

            Next
            ' Left-of anchor accepted. Row 1 pairs the anchor's g number with this piece's d
            ' number (3). Row 2 pairs the left neighbour's d number with 7, and row 3 pairs the
            ' upper neighbour's b number with 2.
            If trg2 = 1 Then

                resumerg = New calculseul
                resumerg.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    resumerg.chiffre1.Text = chiffre2g
                    resumerg.chiffre2.Text = chiffre1d
                    resumerg.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        resumerg.chiffre1.Text = chiffre2g
                        resumerg.chiffre2.Text = chiffre1d
                    Else
                        resumerg.chiffre1.Text = chiffre1d
                        resumerg.chiffre2.Text = chiffre2g
                    End If
                    resumerg.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Same 1-or-2 draw as above; it decides which operand of the product is
                    ' written first.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resumerg.chiffre1.Text = chiffre2g

                        resumerg.chiffre2.Text = chiffre1d
                    Else
                        resumerg.chiffre1.Text = chiffre1d
                        resumerg.chiffre2.Text = chiffre2g
                    End If
                    resumerg.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resumerg.chiffre1.Text = chiffre2g
                        resumerg.chiffre2.Text = chiffre1d
                    Else
                        resumerg.chiffre1.Text = chiffre1d
                        resumerg.chiffre2.Text = chiffre2g
                    End If
                    resumerg.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        resumerg.chiffre3.Text = chiffre3d
                        resumerg.chiffre4.Text = chiffre1g
                        resumerg.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resumerg.chiffre3.Text = chiffre3d
                            resumerg.chiffre4.Text = chiffre1g
                        Else
                            resumerg.chiffre3.Text = chiffre1g
                            resumerg.chiffre4.Text = chiffre3d
                        End If
                        resumerg.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resumerg.chiffre3.Text = chiffre3d
                            resumerg.chiffre4.Text = chiffre1g
                        Else
                            resumerg.chiffre3.Text = chiffre1g
                            resumerg.chiffre4.Text = chiffre3d
                        End If
                        resumerg.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resumerg.chiffre3.Text = chiffre3d
                            resumerg.chiffre4.Text = chiffre1g
                        Else
                            resumerg.chiffre3.Text = chiffre1g
                            resumerg.chiffre4.Text = chiffre3d
                        End If
                        resumerg.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        resumerg.chiffre5.Text = chiffre4b
                        resumerg.chiffre6.Text = chiffre1h
                        resumerg.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            resumerg.chiffre5.Text = chiffre4b
                            resumerg.chiffre6.Text = chiffre1h
                        Else
                            resumerg.chiffre5.Text = chiffre1h
                            resumerg.chiffre6.Text = chiffre4b
                        End If
                        resumerg.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resumerg.chiffre5.Text = chiffre4b
                            resumerg.chiffre6.Text = chiffre1h
                        Else
                            resumerg.chiffre5.Text = chiffre1h
                            resumerg.chiffre6.Text = chiffre4b
                        End If
                        resumerg.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            resumerg.chiffre5.Text = chiffre4b
                            resumerg.chiffre6.Text = chiffre1h
                        Else
                            resumerg.chiffre5.Text = chiffre1h
                            resumerg.chiffre6.Text = chiffre4b
                        End If
                        resumerg.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    resumerg.chiffre3.Text = "/"
                    resumerg.chiffre4.Text = "/"
                    resumerg.resultat2.Text = "/"
                    resumerg.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    resumerg.chiffre5.Text = "/"
                    resumerg.chiffre6.Text = "/"
                    resumerg.resultat3.Text = "/"
                    resumerg.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    resumerg.total.Text = "/"
                    resumerg.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    resumerg.m1.Text = nombrechiffre & " x"
                    resumerg.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        resumerg.m3.Text = nombrechiffre & " x"
                        resumerg.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        resumerg.m5.Text = nombrechiffre & " x"
                        resumerg.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' Third anchor, tried only when neither side anchor matched: the piece sits directly below
        ' a placed piece, at the same Left.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle47_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Tolerance of ±10 pixels around a point 53 pixels below the
                                ' placed piece. Example: a placed piece at Top 100 and a drop at
                                ' Top 160 give 160 - 100 - 53 = 7, so the piece snaps to Top 153
                                ' at the same Left.
                                If triangle47_2.Top - ctrl.Top - 53 <= 10 And triangle47_2.Top - ctrl.Top - 53 >= -10 And triangle47_2.Left - ctrl.Left <= 10 And triangle47_2.Left - ctrl.Left >= -10 Then
                                    ' Any colour from 1 to 4 on the upper piece's b side accepts
                                    ' the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle47_2.Top = ctrl.Top + 53
                                        triangle47_2.Left = ctrl.Left
                                        triangle47_2.Enabled = False
                                        trg3 = 1


                                    Else
                                        triangle47_2.Top = triangle47_1.Top
                                        triangle47_2.Left = triangle47_1.Left

                                        Exit Sub
                                    End If

                                End If


                            End If
                        End If


                    Next


                Next
            Next
            ' Below anchor: both side neighbours must be at an exact 30-pixel offset. On the left,
            ' the neighbour's d side must have colour 1 or 4, recorded in trd3.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle47_2.Left - 30 = ctrl2.Left And triangle47_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle47_2.Top = triangle47_1.Top
                                            triangle47_2.Left = triangle47_1.Left
                                            triangle47_2.Enabled = True

                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' On the right, the neighbour's g side must have colour 2 or 4. Here trh3 marks this
            ' right-hand neighbour, not one above.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle47_2.Left + 30 = ctrl3.Left And triangle47_2.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle47_2.Top = triangle47_1.Top
                                            triangle47_2.Left = triangle47_1.Left
                                            triangle47_2.Enabled = True

                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' Same exact-overlap check; like the others, it runs even when this anchor found
            ' nothing.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_2.Top = ctrl4.Top And triangle47_2.Left = ctrl4.Left And ctrl4.Name <> "triangle47_2" Then
                                    triangle47_2.Enabled = True

                                    triangle47_2.Top = triangle47_1.Top
                                    triangle47_2.Left = triangle47_1.Left
                                    triangle47_2.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If
                    Next
                Next

            Next
            ' Below anchor accepted. Row 1 pairs the upper piece's b number with this piece's h
            ' number (2). Row 2 pairs the left neighbour's d number with 7, and row 3 pairs the
            ' right neighbour's g number with 3.
            If trg3 = 1 Then

                resumerh = New calculseul
                resumerh.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    resumerh.chiffre1.Text = chiffre2b
                    resumerh.chiffre2.Text = chiffre1h
                    resumerh.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        resumerh.chiffre1.Text = chiffre2b
                        resumerh.chiffre2.Text = chiffre1h
                    Else
                        resumerh.chiffre1.Text = chiffre1h
                        resumerh.chiffre2.Text = chiffre2b
                    End If
                    resumerh.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resumerh.chiffre1.Text = chiffre2b
                        resumerh.chiffre2.Text = chiffre1h
                    Else
                        resumerh.chiffre1.Text = chiffre1h
                        resumerh.chiffre2.Text = chiffre2b
                    End If
                    resumerh.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        resumerh.chiffre1.Text = chiffre2b
                        resumerh.chiffre2.Text = chiffre1h
                    Else
                        resumerh.chiffre1.Text = chiffre1h
                        resumerh.chiffre2.Text = chiffre2b
                    End If
                    resumerh.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        resumerh.chiffre3.Text = chiffre3d
                        resumerh.chiffre4.Text = chiffre1g
                        resumerh.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resumerh.chiffre3.Text = chiffre3d
                            resumerh.chiffre4.Text = chiffre1g
                        Else
                            resumerh.chiffre3.Text = chiffre1g
                            resumerh.chiffre4.Text = chiffre3d
                        End If
                        resumerh.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resumerh.chiffre3.Text = chiffre3d
                            resumerh.chiffre4.Text = chiffre1g
                        Else
                            resumerh.chiffre3.Text = chiffre1g
                            resumerh.chiffre4.Text = chiffre3d
                        End If
                        resumerh.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resumerh.chiffre3.Text = chiffre3d
                            resumerh.chiffre4.Text = chiffre1g
                        Else
                            resumerh.chiffre3.Text = chiffre1g
                            resumerh.chiffre4.Text = chiffre3d
                        End If
                        resumerh.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        resumerh.chiffre5.Text = chiffre4g
                        resumerh.chiffre6.Text = chiffre1d
                        resumerh.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            resumerh.chiffre5.Text = chiffre4g
                            resumerh.chiffre6.Text = chiffre1d
                        Else
                            resumerh.chiffre5.Text = chiffre1d
                            resumerh.chiffre6.Text = chiffre4g
                        End If
                        resumerh.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resumerh.chiffre5.Text = chiffre4g
                            resumerh.chiffre6.Text = chiffre1d
                        Else
                            resumerh.chiffre5.Text = chiffre1d
                            resumerh.chiffre6.Text = chiffre4g
                        End If
                        resumerh.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            resumerh.chiffre5.Text = chiffre4g
                            resumerh.chiffre6.Text = chiffre1d
                        Else
                            resumerh.chiffre5.Text = chiffre1d
                            resumerh.chiffre6.Text = chiffre4g
                        End If
                        resumerh.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    resumerh.chiffre3.Text = "/"
                    resumerh.chiffre4.Text = "/"
                    resumerh.resultat2.Text = "/"
                    resumerh.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    resumerh.chiffre5.Text = "/"
                    resumerh.chiffre6.Text = "/"
                    resumerh.resultat3.Text = "/"
                    resumerh.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    resumerh.total.Text = "/"
                    resumerh.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    resumerh.m1.Text = nombrechiffre & " x"
                    resumerh.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        resumerh.m3.Text = nombrechiffre & " x"
                        resumerh.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        resumerh.m5.Text = nombrechiffre & " x"
                        resumerh.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' No anchor was accepted on any of the three tries, so the piece goes back to
        ' triangle47_1's position. Rejections never reach this point, because they exit earlier.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle47_2.Top = triangle47_1.Top
            triangle47_2.Left = triangle47_1.Left
        End If
        ' Each accepted placement raises compteurtriangle by one and shows it in compteur.
        ' Rejected drops and right clicks leave the count unchanged.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
