' Handles the release of the draggable piece triangle12_2 on Panel1. It tries, in a fixed order,
' to snap the piece beside or below an already placed odd-numbered triangle, and it accepts an
' edge only when the colour code of the touching side fits. Each accepted edge pairs the value
' that chiffrage leaves in chiffred, chiffreg or chiffreb with one of the piece's own numbers (9,
' 3, 1). Those pairs become arithmetic rows in a new calculseul form, driven by the shared
' operation setting. A colour clash, or an exact overlap with a placed even-numbered triangle,
' sends the piece back to triangle12_1's position and ends the handler. The form-level flags trg*,
' trd* and trh* carry each attempt's outcome from the search loops to the form-filling code, and a
' successful drop increments compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Attempts two and three run only while no earlier attempt has matched. Each attempt first
    ''' snaps the piece, then looks for further touching triangles, then rejects overlaps, and only
    ''' after that opens its own calculseul form.
    ''' </summary>
    Private Sub triangle12_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle12_2.MouseUpEvent
        ' calc, calc2 and calc3 belong to attempts one, two and three; at most one of them is
        ' created per drop because the attempts exclude each other.
        Dim calc As calculseul
        Dim calc2 As calculseul
        Dim calc3 As calculseul

        ' The right button swaps visibility to triangle12_3, and the rest of the method does not
        ' run.
        If e.button = 2 Then
            ' The flags and the position of triangle12_2 are left untouched, so nothing is placed
            ' or counted on this path.
            triangle12_2.Visible = False
            triangle12_3.Visible = True
            triangle12_3.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown; any other button value except the right one
        ' still runs the placement logic with the drag flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags are not declared in this method and later blocks branch on them, so they
        ' must start at 0. trg marks the first edge of attempt 1, 2 or 3 (right of, left of, below
        ' a triangle), trd marks the second neighbour and trh the third.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own numbers for its g, d and h edges. Each accepted neighbour edge
        ' is paired with the number on the side it touches; for example, a triangle on the piece's
        ' left is paired with chiffre1g = 9.
        chiffre1g = 9
        chiffre1d = 3
        chiffre1h = 1


        ' Attempt 1 looks for a placed odd-numbered triangle whose right-hand slot the piece was
        ' dropped near. Only names triangle1_1 to triangle61_5 with an odd second index are
        ' generated.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Panel1.Controls is enumerated once per generated name and only the control whose
                ' Name equals it is examined, so a name with no matching control is simply
                ' skipped.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a triangle already fixed on the board. The Top
                        ' test accepts only drops whose Top is less than socle1.Top minus one
                        ' triangle height; for example, with socle1.Top 500 and a height of 50,
                        ' Top must be below 450.
                        If ctrl.Enabled = False And triangle12_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 strips the eight-letter prefix "triangle", so
                            ' "triangle5_3" gives couleur1 = "coul5_3d", naming that triangle's d
                            ' edge. couleur is read only after couleur_triangle has run with this
                            ' value.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a snap window of plus or minus 10 px on both axes around the
                            ' slot 30 px right of the candidate on the same row. Example: a
                            ' candidate at Left 100, Top 200 and the piece at Left 124, Top 207
                            ' give dx = 124 - 130 = -6 and dy = 7, so it matches.
                            If (triangle12_2.Top - ctrl.Top <= 10) And (triangle12_2.Top - ctrl.Top >= -10) And (((triangle12_2.Left) - ((ctrl.Left) + 30) <= 10) And ((triangle12_2.Left) - ((ctrl.Left) + 30) >= -10)) Then
                                ' A d edge is accepted with colour 2 or 4, a g edge with 3 or 4
                                ' and a b edge with 1 or 4, so code 4 passes every edge check in
                                ' this handler.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage works from chiffre; the value for a d edge is then
                                    ' taken from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is placed exactly on the slot and disabled,
                                    ' because the neighbour and overlap scans below compare exact
                                    ' coordinates and treat disabled controls as placed.
                                    triangle12_2.Top = ctrl.Top
                                    triangle12_2.Left = ctrl.Left + 30
                                    triangle12_2.Enabled = False
                                    ' trg1 = 1 gates the neighbour scans, the form and the counter
                                    ' below. The loops keep scanning the remaining names after a
                                    ' match.
                                    trg1 = 1
                                Else
                                    ' A near drop onto an incompatible edge rejects the whole
                                    ' drop: the piece returns to triangle12_1's position, and the
                                    ' Exit Sub skips the form and the counter.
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

        ' With the piece snapped, a placed triangle exactly 30 px further right on the same row is
        ' its second neighbour, and its g edge must have colour 3 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is used here because the piece now sits on the
                                ' snapped coordinates rather than at the raw drop point.
                                If ((triangle12_2.Left) + 30 = ctrl2.Left) And (triangle12_2.Top = ctrl2.Top) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The right neighbour's g number becomes chiffre3g and
                                        ' later fills the second exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clash on the second edge undoes the snap: the piece
                                        ' goes back to triangle12_1's position and is re-enabled
                                        ' so it can be dragged again.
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
        ' The third neighbour for attempt 1 is a placed triangle exactly 53 px higher at the same
        ' Left. Its b edge must have colour 1 or 4, and its number is later paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' A 53 px offset is the vertical contact distance throughout this
                                ' handler; attempt 3 snaps to ctrl.Top + 53 the same way.
                                If (triangle12_2.Top - 53 = ctrl3.Top) And (triangle12_2.Left = ctrl3.Left) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        ' trh1 only adds the third row; a missing upper neighbour
                                        ' never makes the drop fail.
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

        '-----------------------------------------
        '--- tests si egalite ou overlap-------

        For h = 1 To 61
            ' This is the overlap test. A placed even-numbered triangle at exactly the same Top
            ' and Left means the slot is taken, so the drop is undone before any form opens. The
            ' name check keeps the piece from matching itself. It runs even when attempt 1 found
            ' nothing, and then it compares the unsnapped drop position.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If (triangle12_2.Top = ctrl4.Top And triangle12_2.Left = ctrl4.Left) And Not (ctrl4.Name = "triangle12_2") Then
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

        '-------------------------------------------------------------------------------
        If trg1 = 1 Then

            ' One calculseul form is opened per successful drop. Its fields are filled after Show
            ' returns, which works because Show is non-modal.
            calc = New calculseul
            calc.Show()
            ' Timer2 is started and valide.Text set to "1" together with opening the form.
            Timer2.Enabled = True
            valide.Text = "1"
            ' In the first row, the matched triangle's d number goes in chiffre1 and the piece's g
            ' number (9) in chiffre2. Operation values 1 to 4 select the signs +, -, x and :; any
            ' other value leaves chiffre1, chiffre2 and signe1 untouched.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the operand that compares greater goes first; for example,
                ' chiffre2d = 4 against chiffre1g = 9 gives 9 - 4. Equal values take the Else
                ' branch, which puts the piece's own number first.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the operand order is random. Rnd returns 0 <= z < 1, so Int(2
                ' * z + 1) is 1 or 2; for example, z = 0.7 gives Int(2.4) = 2, which puts the
                ' piece's number first. Randomize reseeds from the system timer on each call.
                Randomize()
                Dim a As Integer
                Dim z As Single
                z = Rnd()
                a = Int(2 * z + 1)
                ' mul is not local, so after this handler returns it keeps the last draw made.
                mul = a
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction: the one that compares
                ' greater goes in chiffre1.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If
            ' The second row exists only if the right neighbour matched. It pairs that triangle's
            ' g number with the piece's d number (3) in chiffre3, chiffre4 and signe2, using the
            ' same four operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row makes a fresh draw, so the operand order of each multiplication row
                    ' is independent of the others.
                    Randomize()
                    Dim a As Integer
                    Dim z As Single
                    z = Rnd()
                    a = Int(2 * z + 1)
                    mul = a
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the upper triangle's b number with the piece's h number (1) in
            ' chiffre5, chiffre6 and signe3.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4b
                    calc.chiffre6.Text = chiffre1h
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre4b = 5 against chiffre1h = 1 gives 5 - 1 in this row.
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    Dim a As Integer
                    Dim z As Single
                    z = Rnd()
                    a = Int(2 * z + 1)
                    mul = a
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = ":"
                End If
            End If
            ' An absent row is marked with "/" in both operands and in its result box, and that
            ' result box is disabled.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            ' The total box is disabled only when neither extra row exists; with one extra row it
            ' keeps the state calculseul created it with.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If
            ' When chiffremultiple is 1, both operand labels of each active row read nombrechiffre
            ' followed by " x"; for example, nombrechiffre 10 shows "10 x" beside both numbers.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '_________________________________________________________________________________________________
        If trg1 = 0 Then
            ' Attempt 2 runs only when attempt 1 found no slot. It matches the slot 30 px left of
            ' a placed odd-numbered triangle, whose g edge must have colour 3 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle12_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This is the same plus or minus 10 px window, centred on
                                ' ctrl.Left - 30. Example: a candidate at Left 100 and the piece
                                ' at Left 65 give 65 - 70 = -5, which matches.
                                If ((triangle12_2.Top - ctrl.Top <= 10) And (triangle12_2.Top - ctrl.Top >= -10) And (((triangle12_2.Left) - ((ctrl.Left) - 30)) <= 10 And ((triangle12_2.Left) - ((ctrl.Left) - 30)) >= -10)) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g holds the matched triangle's g number for
                                        ' calc2's first row.
                                        chiffre2g = chiffreg
                                        triangle12_2.Top = ctrl.Top
                                        triangle12_2.Left = ctrl.Left - 30
                                        triangle12_2.Enabled = False
                                        trg2 = 1
                                        ' Only this attempt sets gauche, and this handler neither
                                        ' reads nor resets it, so it stays 1 after a left-side
                                        ' drop.
                                        gauche = 1
                                    Else
                                        ' A clash on the first edge sends the piece back to
                                        ' triangle12_1's position with no form and no counter
                                        ' change.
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
            ' The second neighbour for attempt 2 lies on the opposite side, exactly 30 px left of
            ' the snapped piece. It must offer a d edge of colour 2 or 4, and its number is paired
            ' with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If ((triangle12_2.Left) - 30 = ctrl2.Left) And (triangle12_2.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            ' chiffre3d and trd2 record that left neighbour for
                                            ' calc2's second row.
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
            ' The third neighbour is found as in attempt 1: a placed triangle 53 px above at the
            ' same Left, with a b edge of colour 1 or 4, stored in chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle12_2.Top - 53 = ctrl3.Top) And (triangle12_2.Left = ctrl3.Left) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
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
            '-----------------------------------------
            '--- tests si egalite ou overlap-------

            For h = 1 To 61
                ' This is the overlap test for attempt 2. As in attempt 1, it also runs when no
                ' slot was found and then compares the unsnapped drop position.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle12_2.Top = ctrl4.Top And triangle12_2.Left = ctrl4.Left) And Not (ctrl4.Name = "triangle12_2") Then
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
            If trg2 = 1 Then
                ' In attempt 2's form, the first row pairs the matched triangle's g number with
                ' the piece's d number (3).
                calc2 = New calculseul
                calc2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 7 against chiffre1d = 3 gives 7 - 3.
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    Dim a As Integer
                    Dim z As Single
                    z = Rnd()
                    a = Int(2 * z + 1)
                    mul = a
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = ":"
                End If
                ' The second row pairs the left neighbour's d number with the piece's g number
                ' (9).
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        Dim a As Integer
                        Dim z As Single
                        z = Rnd()
                        a = Int(2 * z + 1)
                        mul = a
                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = ":"
                    End If
                End If
                ' The third row is filled exactly as in attempt 1: chiffre4b against chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4b
                        calc2.chiffre6.Text = chiffre1h
                        calc2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        Dim a As Integer
                        Dim z As Single
                        z = Rnd()
                        a = Int(2 * z + 1)
                        mul = a
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = ":"
                    End If
                End If
                ' Absent rows get the same "/" placeholders and disabled boxes as in attempt 1.
                If trd2 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False
                End If
                ' The multiplier labels are applied only to rows that exist, with the same
                ' nombrechiffre text.
                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
            '____________________________________________________________
        End If
        ' Attempt 3 runs only when neither side slot matched. It matches the slot under a placed
        ' odd-numbered triangle, whose b edge must have colour 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle12_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is plus or minus 10 px around ctrl.Top + 53 and
                                ' ctrl.Left. Example: a candidate at Top 200, Left 100 and the
                                ' piece at Top 260, Left 96 give 260 - 200 - 53 = 7 and -4, a
                                ' match, and the piece snaps to Top 253, Left 100.
                                If ((triangle12_2.Top - ctrl.Top - 53 <= 10) And (triangle12_2.Top - ctrl.Top - 53 >= -10) And ((triangle12_2.Left - ctrl.Left <= 10) And (triangle12_2.Left - ctrl.Left >= -10))) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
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
            ' With the piece hanging below, its side neighbours are checked next. First comes a
            ' triangle 30 px to the left offering a d edge of colour 2 or 4, paired with
            ' chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If ((triangle12_2.Left) - 30 = ctrl2.Left) And (triangle12_2.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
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
            ' Then comes a triangle 30 px to the right offering a g edge of colour 3 or 4, stored
            ' in chiffre4g and trh3 and paired with chiffre1d. In this attempt the third row
            ' therefore comes from a side neighbour.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If ((triangle12_2.Left) + 30 = ctrl3.Left) And (triangle12_2.Top = ctrl3.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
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
            '-----------------------------------------
            '--- tests si egalite ou overlap-------

            For h = 1 To 61
                ' This is the overlap test for attempt 3, with the same rule as the other two
                ' attempts.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle12_2.Top = ctrl4.Top And triangle12_2.Left = ctrl4.Left) And Not (ctrl4.Name = "triangle12_2") Then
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
            If trg3 = 1 Then
                ' In attempt 3's form, the first row pairs the upper triangle's b number with the
                ' piece's h number (1).
                calc3 = New calculseul
                calc3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calc3.chiffre1.Text = chiffre2b
                    calc3.chiffre2.Text = chiffre1h
                    calc3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    Dim a As Integer
                    Dim z As Single
                    z = Rnd()
                    a = Int(2 * z + 1)
                    mul = a
                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = ":"
                End If
                ' The second row pairs the left neighbour's d number with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        Dim a As Integer
                        Dim z As Single
                        z = Rnd()
                        a = Int(2 * z + 1)
                        mul = a
                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = ":"
                    End If
                End If
                ' The third row pairs the right neighbour's g number with chiffre1d, using the
                ' same operation rules.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4g
                        calc3.chiffre6.Text = chiffre1d
                        calc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        Dim a As Integer
                        Dim z As Single
                        z = Rnd()
                        a = Int(2 * z + 1)
                        mul = a
                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = ":"
                    End If
                End If
                ' Absent rows are marked and disabled as in the other two forms.
                If trd3 = 0 Then
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc3.total.Text = "/"
                    calc3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc3.m1.Text = nombrechiffre & " x"
                    calc3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc3.m3.Text = nombrechiffre & " x"
                        calc3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"
                        calc3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
            '__________________________________________________________
        End If
        ' If no window matched in any attempt, the piece returns to triangle12_1's position; this
        ' path does not change Enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle12_2.Top = triangle12_1.Top
            triangle12_2.Left = triangle12_1.Left
        End If
        ' A flag can be set here only if the drop succeeded, since every rejection left through
        ' Exit Sub. compteurtriangle is incremented once per successful drop and shown in
        ' compteur.Text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
