' Handles the release of the draggable triangle piece triangle23_2. A right-button release swaps
' it for its rotated twin; any other release tries to lock it against a triangle already placed in
' Panel1. Three anchorings are tried in turn: to the right of a placed triangle, to its left, then
' below it. Once snapped, each anchoring looks for exactly aligned neighbours on the piece's other
' sides, and edge colour codes must match before any contact is accepted, while a clash or overlap
' sends the piece back to triangle23_1's position and ends the handler. A successful lock opens a
' calculseul window whose rows pair the piece's fixed edge numbers with the numbers found for the
' touching edges, then bumps the placed-piece counter. couleur_triangle and chiffrage are reached
' only through shared fields (couleur1/couleur and chiffre/chiffreg, chiffred, chiffreb), so each
' call must come right after its input field is set.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Button 2 leaves early. Button 1 additionally clears _mouseDown, so a release with any other
    ''' button value still runs the full placement logic below.
    ''' </summary>
    Private Sub triangle23_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle23_2.MouseUpEvent
        ' monCalcul, monCalcul2 and monCalcul3 each belong to one anchoring. At most one is
        ' created per release, because the second anchoring runs only when the first found
        ' nothing, and the third only when both earlier ones did.
        Dim monCalcul As calculseul
        Dim monCalcul2 As calculseul
        Dim monCalcul3 As calculseul
        ' Rotation swaps controls: this piece is hidden and triangle23_3 is shown on top. The
        ' handler leaves after this, so the placement checks below do not run.
        If e.button = 2 Then
            'ajout (rotation)
            triangle23_2.Visible = False
            triangle23_3.Visible = True
            triangle23_3.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags record, per anchoring (1 = right of anchor, 2 = left of anchor, 3 = below
        ' anchor), whether the anchor (trg), the second contact (trd) and the third contact (trh)
        ' were accepted. They are not declared in this method, so they must be zeroed on every
        ' release or a previous drop would leak into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed edge numbers of this piece. g is paired with a triangle on its left, d with one on
        ' its right, and h with one 53 pixels higher at the same Left; every row of the
        ' calculation window uses one of them.
        chiffre1g = 3
        chiffre1d = 8
        chiffre1h = 7
        ' Only odd-numbered triangles (b = 1, 3, 5) are scanned as partners. Names are built for a
        ' from 1 to 61, giving 183 names, and each is matched against every control in Panel1.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' The control is found by comparing names; a built name with no matching control
                ' in Panel1 simply matches nothing and costs one pass.
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A triangle counts as placed when it is disabled, the same marker the
                        ' snap below puts on this piece. The height test accepts only drops whose
                        ' Top is more than one triangle1_1 height above socle1's Top; a lower drop
                        ' skips anchoring entirely.
                        If ctrl.Enabled = False And triangle23_2.Top < socle1.Top - (triangle1_1.Height) Then
                            ' Mid(triangle, 9, 12) drops the eight-character "triangle" prefix and
                            ' keeps up to twelve characters after it. For example, "triangle5_3"
                            ' gives "5_3", so couleur1 becomes "coul5_3d", where the "d" selects
                            ' the side the piece touches when it sits 30 pixels to the right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle gets its input only through couleur1, and the next
                            ' lines read its outcome from couleur. It runs for every placed odd
                            ' triangle, before the distance test.
                            couleur_triangle()
                            ' Snap window: the piece's Top must be within 10 pixels of the
                            ' candidate's Top, and its Left within 10 of the candidate's Left +
                            ' 30. Example: candidate at Left 100, Top 200; a drop at Left 137, Top
                            ' 195 gives offsets 7 and -5, so the piece snaps to Left 130, Top 200.
                            If triangle23_2.Top - ctrl.Top <= 10 And triangle23_2.Top - ctrl.Top >= -10 And triangle23_2.Left - (ctrl.Left + 30) <= 10 And triangle23_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' A right edge accepts codes 1 and 4, a left edge 3 and 4, a
                                ' bottom edge 2 and 4. Code 4 therefore passes every edge test in
                                ' this handler.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage takes the edge name from chiffre, and the value
                                    ' for a right edge is picked up from chiffred right after.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset is what lets the neighbour
                                    ' tests below use plain equality instead of the 10-pixel
                                    ' window.
                                    triangle23_2.Top = ctrl.Top
                                    triangle23_2.Left = ctrl.Left + 30
                                    triangle23_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour clash inside the snap window returns the piece to
                                    ' triangle23_1's position. Exit Sub then skips the rest of the
                                    ' scan, the later anchorings and the counter update.
                                    triangle23_2.Top = triangle23_1.Top
                                    triangle23_2.Left = triangle23_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Right neighbour: its Left must equal the piece's Left + 30 and its Top must match
        ' exactly. Its left edge (g) is then checked for codes 3 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle23_2.Left + 30 = ctrl2.Left And triangle23_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clash with a neighbour undoes the whole placement. The
                                        ' piece returns home and is re-enabled, because the anchor
                                        ' snap already disabled it, and no window is opened.
                                        triangle23_2.Top = triangle23_1.Top
                                        triangle23_2.Left = triangle23_1.Left
                                        triangle23_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Upper neighbour: a placed triangle at the same Left and exactly 53 pixels higher, e.g.
        ' Top 147 for a piece at Top 200. Its bottom edge (b) must carry code 2 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle23_2.Top - 53 = ctrl3.Top And triangle23_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is also written by anchoring 2, but that
                                        ' anchoring runs only when this one found no anchor, so
                                        ' the two never mix in one release.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle23_2.Top = triangle23_1.Top
                                        triangle23_2.Left = triangle23_1.Left
                                        triangle23_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard: even-numbered triangles (i = 2, 4, 6) are not partners, but a placed one
        ' must not share the piece's exact spot. The name test excludes the piece itself, which is
        ' even-numbered and may be disabled by now. The guard runs even when no anchor was found.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle23_2.Top = ctrl4.Top And triangle23_2.Left = ctrl4.Left And ctrl4.Name <> "triangle23_2" Then
                                triangle23_2.Enabled = True
                                triangle23_2.Top = triangle23_1.Top
                                triangle23_2.Left = triangle23_1.Left
                                triangle23_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The new calculseul window is shown non-modally, so Show returns at once and the handler
        ' fills its fields afterwards. Timer2 is started and valide.Text set to "1" on every
        ' accepted anchoring.
        If trg1 = 1 Then
            monCalcul = New calculseul
            monCalcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' Row 1 pairs the anchor's right-edge number with the piece's left-edge number.
            ' operation 1 keeps that order with "+"; 2 and 4 put the larger value first with "-"
            ' or ":"; 3 picks the order at random with "x". Example for operation 2: chiffre2d = 5
            ' with chiffre1g = 3 gives "5 - 3", while chiffre2d = 2 gives "3 - 2". Any other
            ' operation value leaves row 1 as calculseul creates it.
            If operation = 1 Then
                monCalcul.chiffre1.Text = chiffre2d
                monCalcul.chiffre2.Text = chiffre1g
                monCalcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    monCalcul.chiffre1.Text = chiffre2d
                    monCalcul.chiffre2.Text = chiffre1g
                Else
                    monCalcul.chiffre1.Text = chiffre1g
                    monCalcul.chiffre2.Text = chiffre2d
                End If
                monCalcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so 2 *
                ' Rnd() + 1 lies in [1, 3) and Int truncates it to 1 or 2. mul = 1 keeps the
                ' anchor's number first; 2 swaps the pair.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    monCalcul.chiffre1.Text = chiffre2d
                    monCalcul.chiffre2.Text = chiffre1g
                Else
                    monCalcul.chiffre1.Text = chiffre1g
                    monCalcul.chiffre2.Text = chiffre2d
                End If
                monCalcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders like subtraction: with numbers 8 and 3, either arrangement shows
                ' as "8 : 3".
                If chiffre2d > chiffre1g Then
                    monCalcul.chiffre1.Text = chiffre2d
                    monCalcul.chiffre2.Text = chiffre1g
                Else
                    monCalcul.chiffre1.Text = chiffre1g
                    monCalcul.chiffre2.Text = chiffre2d
                End If
                monCalcul.signe1.Text = ":"
            End If

            ' Row 2 uses the same four layouts for the right neighbour's left-edge number against
            ' the piece's right-edge number (chiffre1d, 8).
            If trd1 = 1 Then
                If operation = 1 Then
                    monCalcul.chiffre3.Text = chiffre3g
                    monCalcul.chiffre4.Text = chiffre1d
                    monCalcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        monCalcul.chiffre3.Text = chiffre3g
                        monCalcul.chiffre4.Text = chiffre1d
                    Else
                        monCalcul.chiffre3.Text = chiffre1d
                        monCalcul.chiffre4.Text = chiffre3g
                    End If
                    monCalcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        monCalcul.chiffre3.Text = chiffre3g
                        monCalcul.chiffre4.Text = chiffre1d
                    Else
                        monCalcul.chiffre3.Text = chiffre1d
                        monCalcul.chiffre4.Text = chiffre3g
                    End If
                    monCalcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        monCalcul.chiffre3.Text = chiffre3g
                        monCalcul.chiffre4.Text = chiffre1d
                    Else
                        monCalcul.chiffre3.Text = chiffre1d
                        monCalcul.chiffre4.Text = chiffre3g
                    End If
                    monCalcul.signe2.Text = ":"
                End If
            End If
            ' Row 3 does the same for the upper neighbour's bottom-edge number against chiffre1h
            ' (7).
            If trh1 = 1 Then
                If operation = 1 Then
                    monCalcul.chiffre5.Text = chiffre4b
                    monCalcul.chiffre6.Text = chiffre1h
                    monCalcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        monCalcul.chiffre5.Text = chiffre4b
                        monCalcul.chiffre6.Text = chiffre1h
                    Else
                        monCalcul.chiffre5.Text = chiffre1h
                        monCalcul.chiffre6.Text = chiffre4b
                    End If
                    monCalcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        monCalcul.chiffre5.Text = chiffre4b
                        monCalcul.chiffre6.Text = chiffre1h
                    Else
                        monCalcul.chiffre5.Text = chiffre1h
                        monCalcul.chiffre6.Text = chiffre4b
                    End If
                    monCalcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        monCalcul.chiffre5.Text = chiffre4b
                        monCalcul.chiffre6.Text = chiffre1h
                    Else
                        monCalcul.chiffre5.Text = chiffre1h
                        monCalcul.chiffre6.Text = chiffre4b
                    End If
                    monCalcul.signe3.Text = ":"
                End If
            End If


            ' A row with no neighbour is filled with "/" and its answer box disabled, so the
            ' window asks only for rows that have a real contact.
            If trd1 = 0 Then
                monCalcul.chiffre3.Text = "/"
                monCalcul.chiffre4.Text = "/"
                monCalcul.resultat2.Text = "/"
                monCalcul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                monCalcul.chiffre5.Text = "/"
                monCalcul.chiffre6.Text = "/"
                monCalcul.resultat3.Text = "/"
                monCalcul.resultat3.Enabled = False
            End If
            ' When neither extra row exists, the total field is closed too, leaving only the first
            ' row's answer.
            If trd1 = 0 And trh1 = 0 Then
                monCalcul.total.Text = "/"
                monCalcul.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each active row's m labels get nombrechiffre followed by "
            ' x". Row 1 always gets them, because this block runs only after an anchor was
            ' accepted.
            If chiffremultiple = 1 Then
                monCalcul.m1.Text = nombrechiffre & " x"
                monCalcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    monCalcul.m3.Text = nombrechiffre & " x"
                    monCalcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    monCalcul.m5.Text = nombrechiffre & " x"
                    monCalcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Anchoring 2 runs only when anchoring 1 found nothing. The piece is sought just left of a
        ' placed triangle, at that triangle's Left - 30, and the anchor's left edge (g) must carry
        ' code 3 or 4.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle23_2.Top < socle1.Top - (triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Mirrored window: a candidate at Left 100 needs a drop Left
                                ' between 60 and 80, centred on 70. A drop at 75 snaps to Left 70.
                                If triangle23_2.Top - ctrl.Top <= 10 And triangle23_2.Top - ctrl.Top >= -10 And triangle23_2.Left - (ctrl.Left - 30) <= 10 And triangle23_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle23_2.Top = ctrl.Top
                                        triangle23_2.Left = ctrl.Left - 30
                                        triangle23_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle23_2.Top = triangle23_1.Top
                                        triangle23_2.Left = triangle23_1.Left
                                        ' A clash here also returns early, so anchoring 3 is never
                                        ' tried after a colour clash in this anchoring.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Left neighbour: a placed triangle exactly 30 pixels to the left at the same Top,
            ' checked on its right edge (d) for codes 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle23_2.Left - 30 = ctrl2.Left And triangle23_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle23_2.Top = triangle23_1.Top
                                            triangle23_2.Left = triangle23_1.Left
                                            triangle23_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Upper neighbour, tested exactly as in anchoring 1; its number goes to chiffre4b and
            ' sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle23_2.Top - 53 = ctrl3.Top And triangle23_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle23_2.Top = triangle23_1.Top
                                            triangle23_2.Left = triangle23_1.Left
                                            triangle23_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard as in anchoring 1, applied to the position this anchoring
            ' produced.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle23_2.Top = ctrl4.Top And triangle23_2.Left = ctrl4.Left And ctrl4.Name <> "triangle23_2" Then
                                    triangle23_2.Enabled = True
                                    triangle23_2.Top = triangle23_1.Top
                                    triangle23_2.Left = triangle23_1.Left
                                    triangle23_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The layouts mirror anchoring 1 with sides swapped. Row 1 pairs the anchor's
            ' left-edge number with chiffre1d, row 2 pairs the left neighbour's right-edge number
            ' with chiffre1g, and row 3 pairs the upper neighbour with chiffre1h.
            If trg2 = 1 Then
                monCalcul2 = New calculseul
                monCalcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    monCalcul2.chiffre1.Text = chiffre2g
                    monCalcul2.chiffre2.Text = chiffre1d
                    monCalcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        monCalcul2.chiffre1.Text = chiffre2g
                        monCalcul2.chiffre2.Text = chiffre1d
                    Else
                        monCalcul2.chiffre1.Text = chiffre1d
                        monCalcul2.chiffre2.Text = chiffre2g
                    End If
                    monCalcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        monCalcul2.chiffre1.Text = chiffre2g
                        monCalcul2.chiffre2.Text = chiffre1d
                    Else
                        monCalcul2.chiffre1.Text = chiffre1d
                        monCalcul2.chiffre2.Text = chiffre2g
                    End If
                    monCalcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        monCalcul2.chiffre1.Text = chiffre2g
                        monCalcul2.chiffre2.Text = chiffre1d
                    Else
                        monCalcul2.chiffre1.Text = chiffre1d
                        monCalcul2.chiffre2.Text = chiffre2g
                    End If
                    monCalcul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        monCalcul2.chiffre3.Text = chiffre3d
                        monCalcul2.chiffre4.Text = chiffre1g
                        monCalcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            monCalcul2.chiffre3.Text = chiffre3d
                            monCalcul2.chiffre4.Text = chiffre1g
                        Else
                            monCalcul2.chiffre3.Text = chiffre1g
                            monCalcul2.chiffre4.Text = chiffre3d
                        End If
                        monCalcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            monCalcul2.chiffre3.Text = chiffre3d
                            monCalcul2.chiffre4.Text = chiffre1g
                        Else
                            monCalcul2.chiffre3.Text = chiffre1g
                            monCalcul2.chiffre4.Text = chiffre3d
                        End If
                        monCalcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            monCalcul2.chiffre3.Text = chiffre3d
                            monCalcul2.chiffre4.Text = chiffre1g
                        Else
                            monCalcul2.chiffre3.Text = chiffre1g
                            monCalcul2.chiffre4.Text = chiffre3d
                        End If
                        monCalcul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        monCalcul2.chiffre5.Text = chiffre4b
                        monCalcul2.chiffre6.Text = chiffre1h
                        monCalcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            monCalcul2.chiffre5.Text = chiffre4b
                            monCalcul2.chiffre6.Text = chiffre1h
                        Else
                            monCalcul2.chiffre5.Text = chiffre1h
                            monCalcul2.chiffre6.Text = chiffre4b
                        End If
                        monCalcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            monCalcul2.chiffre5.Text = chiffre4b
                            monCalcul2.chiffre6.Text = chiffre1h
                        Else
                            monCalcul2.chiffre5.Text = chiffre1h
                            monCalcul2.chiffre6.Text = chiffre4b
                        End If
                        monCalcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            monCalcul2.chiffre5.Text = chiffre4b
                            monCalcul2.chiffre6.Text = chiffre1h
                        Else
                            monCalcul2.chiffre5.Text = chiffre1h
                            monCalcul2.chiffre6.Text = chiffre4b
                        End If
                        monCalcul2.signe3.Text = ":"
                    End If
                End If

                If trd2 = 0 Then
                    monCalcul2.chiffre3.Text = "/"
                    monCalcul2.chiffre4.Text = "/"
                    monCalcul2.resultat2.Text = "/"
                    monCalcul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    monCalcul2.chiffre5.Text = "/"
                    monCalcul2.chiffre6.Text = "/"
                    monCalcul2.resultat3.Text = "/"
                    monCalcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    monCalcul2.total.Text = "/"
                    monCalcul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    monCalcul2.m1.Text = nombrechiffre & " x"
                    monCalcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        monCalcul2.m3.Text = nombrechiffre & " x"
                        monCalcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        monCalcul2.m5.Text = nombrechiffre & " x"
                        monCalcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' Anchoring 3 runs only after both side anchorings failed. The piece is placed under a
        ' placed triangle, 53 pixels lower at the same Left, and the anchor's bottom edge (b) must
        ' carry code 2 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle23_2.Top < socle1.Top - (triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred on ctrl.Top + 53. An anchor at Top 100,
                                ' Left 40 accepts a drop with Top 143 to 163 and Left 30 to 50,
                                ' and the piece snaps to Top 153, Left 40.
                                If triangle23_2.Top - ctrl.Top - 53 <= 10 And triangle23_2.Top - ctrl.Top - 53 >= -10 And triangle23_2.Left - ctrl.Left <= 10 And triangle23_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle23_2.Top = ctrl.Top + 53
                                        triangle23_2.Left = ctrl.Left
                                        triangle23_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle23_2.Top = triangle23_1.Top
                                        triangle23_2.Left = triangle23_1.Left
                                        ' A clash with the anchor above returns the piece home
                                        ' before any neighbour is checked.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Side neighbours for a piece hanging below: the left one (Left - 30) is checked on
            ' its right edge (d) and fills chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle23_2.Left - 30 = ctrl2.Left And triangle23_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle23_2.Top = triangle23_1.Top
                                            triangle23_2.Left = triangle23_1.Left
                                            triangle23_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right one (Left + 30) is checked on its left edge (g) and fills chiffre4g and
            ' trh3. In this anchoring, row 3 therefore holds a side contact rather than an upper
            ' one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle23_2.Left + 30 = ctrl3.Left And triangle23_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle23_2.Top = triangle23_1.Top
                                            triangle23_2.Left = triangle23_1.Left
                                            triangle23_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap guard again, for the position found by anchoring 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle23_2.Top = ctrl4.Top And triangle23_2.Left = ctrl4.Left And ctrl4.Name <> "triangle23_2" Then
                                    triangle23_2.Enabled = True
                                    triangle23_2.Top = triangle23_1.Top
                                    triangle23_2.Left = triangle23_1.Left
                                    triangle23_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the anchor's bottom-edge number with the piece's upper number chiffre1h.
            ' Row 2 pairs the left neighbour with chiffre1g, and row 3 pairs the right neighbour
            ' with chiffre1d.
            If trg3 = 1 Then
                monCalcul3 = New calculseul
                monCalcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    monCalcul3.chiffre1.Text = chiffre2b
                    monCalcul3.chiffre2.Text = chiffre1h
                    monCalcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        monCalcul3.chiffre1.Text = chiffre2b
                        monCalcul3.chiffre2.Text = chiffre1h
                    Else
                        monCalcul3.chiffre1.Text = chiffre1h
                        monCalcul3.chiffre2.Text = chiffre2b
                    End If
                    monCalcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        monCalcul3.chiffre1.Text = chiffre2b
                        monCalcul3.chiffre2.Text = chiffre1h
                    Else
                        monCalcul3.chiffre1.Text = chiffre1h
                        monCalcul3.chiffre2.Text = chiffre2b
                    End If
                    monCalcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        monCalcul3.chiffre1.Text = chiffre2b
                        monCalcul3.chiffre2.Text = chiffre1h
                    Else
                        monCalcul3.chiffre1.Text = chiffre1h
                        monCalcul3.chiffre2.Text = chiffre2b
                    End If
                    monCalcul3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        monCalcul3.chiffre3.Text = chiffre3d
                        monCalcul3.chiffre4.Text = chiffre1g
                        monCalcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            monCalcul3.chiffre3.Text = chiffre3d
                            monCalcul3.chiffre4.Text = chiffre1g
                        Else
                            monCalcul3.chiffre3.Text = chiffre1g
                            monCalcul3.chiffre4.Text = chiffre3d
                        End If
                        monCalcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            monCalcul3.chiffre3.Text = chiffre3d
                            monCalcul3.chiffre4.Text = chiffre1g
                        Else
                            monCalcul3.chiffre3.Text = chiffre1g
                            monCalcul3.chiffre4.Text = chiffre3d
                        End If
                        monCalcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            monCalcul3.chiffre3.Text = chiffre3d
                            monCalcul3.chiffre4.Text = chiffre1g
                        Else
                            monCalcul3.chiffre3.Text = chiffre1g
                            monCalcul3.chiffre4.Text = chiffre3d
                        End If
                        monCalcul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        monCalcul3.chiffre5.Text = chiffre4g
                        monCalcul3.chiffre6.Text = chiffre1d
                        monCalcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            monCalcul3.chiffre5.Text = chiffre4g
                            monCalcul3.chiffre6.Text = chiffre1d
                        Else
                            monCalcul3.chiffre5.Text = chiffre1d
                            monCalcul3.chiffre6.Text = chiffre4g
                        End If
                        monCalcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            monCalcul3.chiffre5.Text = chiffre4g
                            monCalcul3.chiffre6.Text = chiffre1d
                        Else
                            monCalcul3.chiffre5.Text = chiffre1d
                            monCalcul3.chiffre6.Text = chiffre4g
                        End If
                        monCalcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            monCalcul3.chiffre5.Text = chiffre4g
                            monCalcul3.chiffre6.Text = chiffre1d
                        Else
                            monCalcul3.chiffre5.Text = chiffre1d
                            monCalcul3.chiffre6.Text = chiffre4g
                        End If
                        monCalcul3.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then
                    monCalcul3.chiffre3.Text = "/"
                    monCalcul3.chiffre4.Text = "/"
                    monCalcul3.resultat2.Text = "/"
                    monCalcul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    monCalcul3.chiffre5.Text = "/"
                    monCalcul3.chiffre6.Text = "/"
                    monCalcul3.resultat3.Text = "/"
                    monCalcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    monCalcul3.total.Text = "/"
                    monCalcul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    monCalcul3.m1.Text = nombrechiffre & " x"
                    monCalcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        monCalcul3.m3.Text = nombrechiffre & " x"
                        monCalcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        monCalcul3.m5.Text = nombrechiffre & " x"
                        monCalcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' No anchoring matched, which includes every drop too close to socle1. The piece goes back
        ' to triangle23_1's position and keeps its current Enabled state.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle23_2.Top = triangle23_1.Top
            triangle23_2.Left = triangle23_1.Left
        End If
        ' At most one anchoring succeeds per release, so compteurtriangle grows by exactly one per
        ' locked drop, and compteur shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
