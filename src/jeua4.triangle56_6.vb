' Handles the release of the draggable piece triangle56_6 on Panel1. A right-button release swaps
' it for triangle56_1; any other release tries to snap it next to an already placed, disabled
' piece. Placement is tried in up to three mutually exclusive branches, and each one starts from
' an anchor found within 10 pixels and then looks for neighbours at exact offsets.
' couleur_triangle is called with couleur1 naming a side, and the couleur value read afterwards
' decides whether each contact is accepted; chiffrage then supplies the number for that side. A
' refused contact, or landing exactly on a disabled even-suffixed piece, sends the piece back to
' triangle56_1's position and ends the handler. Otherwise a new calculseul form shows one to three
' number pairs built from this piece's fixed values and its neighbours' values, and
' compteurtriangle is incremented.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Work runs in a fixed order: reset the flags, try branch 1, then branch 2 only if branch 1
    ''' found no anchor, then branch 3 only if neither did, and finally return the piece home or
    ''' bump the counter. The counters a to i, the ctrl variables and the name strings are not
    ''' declared in this method, so every loop overwrites values other handlers may also use.
    ''' </summary>
    Private Sub triangle56_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle56_6.MouseUpEvent
        ' Button 2 hides this piece and shows triangle56_1 in its place. The placement tests below
        ' do not run afterwards.
        If e.button = 2 Then
            triangle56_6.Visible = False
            triangle56_1.Visible = True
            ' BringToFront puts triangle56_1 above any sibling in Panel1 that overlaps it, so the
            ' swapped-in piece is not hidden.
            triangle56_1.BringToFront()
            Exit Sub
        End If
        ' Button 1 ends the drag by clearing _mouseDown. The tests below run for any button but the
        ' right one.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The flags must be cleared on every release because their values pick which branch runs
        ' and which rows the result form fills. The trg flag of a branch means an anchor was
        ' found; its trd and trh flags mean the two extra neighbours checked in that branch were
        ' found.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own numbers. chiffre1g is paired with a value read from a
        ' neighbour's "d" side, chiffre1d with a "g" side, and chiffre1h with a "b" side.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1h = 4
        ' Branch 1 scans the names triangle1_1 to triangle61_5 with odd suffixes only (b goes 1,
        ' 3, 5), which gives 183 names. Each name is compared against every control in Panel1, so
        ' the whole control list is walked once per name.
        a = 1
        Do While a <= 61
            b = 1
            Do While b <= 5
                ' For example, a = 12 and b = 3 give "triangle12_3".
                triangle = "triangle" & CStr(a) & "_" & CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = (triangle) Then
                        ' Only disabled controls, which are pieces already placed, can serve as
                        ' anchors. The piece's Top must also lie above socle1.Top minus
                        ' triangle1_1's height; if socle1.Top is 400 and that height is 50, only a
                        ' Top below 350 qualifies.
                        If ctrl.Enabled = False And triangle56_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid starting at character 9 drops the 8 letters of "triangle". Its
                            ' length of 12 is larger than any remaining suffix here, so
                            ' "triangle12_3" becomes "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, and only once the position
                            ' test below passes. The call itself runs for every disabled candidate
                            ' in range, whether it is close or not.
                            couleur_triangle()
                            ' The piece must sit within 10 pixels of the spot 30 pixels to the
                            ' right of the anchor. With the anchor at Left 100 and Top 200, a drop
                            ' at Left 125 and Top 205 gives -5 and 5, so it is accepted.
                            If triangle56_6.Top - ctrl.Top <= 10 And triangle56_6.Top - ctrl.Top >= -10 And triangle56_6.Left - (ctrl.Left + 30) <= 10 And triangle56_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' For this anchor side, any couleur from 1 to 4 is accepted. Any
                                ' other value rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the name stored in chiffre. Its
                                    ' chiffred result is copied into chiffre2d at once, because
                                    ' later chiffrage calls in this handler may overwrite it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the anchor's exact grid spot is what lets the
                                    ' neighbour tests below use exact equality instead of a
                                    ' tolerance.
                                    triangle56_6.Top = ctrl.Top
                                    triangle56_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which lets it act as
                                    ' an anchor for later drops. Every later rejection path sets
                                    ' Enabled back to True for that reason.
                                    triangle56_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A refused contact returns the piece to triangle56_1's
                                    ' position. Exit Sub skips the counter and the result form.
                                    triangle56_6.Top = triangle56_1.Top
                                    triangle56_6.Left = triangle56_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
                ' The step of 2 keeps anchors to odd suffixes; even suffixes are only used by the
                ' overlap check further down.
                b = b + 2
            Loop
            a = a + 1
        Loop
        ' Neighbour checks run only after a snap, because they compare against the snapped
        ' coordinates exactly.
        If trg1 = 1 Then
            c = 1
            Do While c <= 61
                d = 1
                Do While d <= 5
                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = (triangle2) Then
                            If ctrl2.Enabled = False Then
                                ' The "g" side name of each candidate is the one passed to
                                ' couleur_triangle for this neighbour.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The neighbour must sit exactly 30 pixels to the right at the
                                ' same Top. A piece snapped to Left 130 and Top 200 matches a
                                ' placed piece at Left 160 and Top 200.
                                If triangle56_6.Left + 30 = ctrl2.Left And triangle56_6.Top = ctrl2.Top Then
                                    ' This side only accepts couleur 2 or 4. A touching neighbour
                                    ' with any other value undoes the whole placement.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Enabled is restored here because the snap above disabled
                                        ' the piece. Without this, the piece would be stuck as an
                                        ' inert placed piece back at its home spot.
                                        triangle56_6.Top = triangle56_1.Top
                                        triangle56_6.Left = triangle56_1.Left
                                        triangle56_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    d = d + 2
                Loop
                c = c + 1
            Loop
        End If
        ' This scan runs on the same trg1 condition and looks for a placed piece directly above
        ' the snapped position.
        If trg1 = 1 Then
            f = 1
            Do While f <= 61
                g = 1
                Do While g <= 5
                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = (triangle3) Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The piece above must sit exactly 53 pixels higher at the same
                                ' Left. A piece at Top 200 matches one at Top 147.
                                If triangle56_6.Top - 53 = ctrl3.Top And triangle56_6.Left = ctrl3.Left Then
                                    ' The "b" side only accepts couleur 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' The value read from the "b" side is kept in chiffre4b,
                                        ' which pairs with this piece's chiffre1h on the result
                                        ' form.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle56_6.Top = triangle56_1.Top
                                        triangle56_6.Left = triangle56_1.Left
                                        triangle56_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    g = g + 2
                Loop
                f = f + 1
            Loop
        End If
        ' This overlap check runs whether or not an anchor was found. It walks the even-suffixed
        ' names triangle1_2 to triangle61_6, that is suffixes 2, 4 and 6.
        h = 1
        Do While h <= 61
            i = 2
            Do While i <= 6
                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = (triangle4) Then
                        If ctrl4.Enabled = False Then
                            ' An exact match of both Top and Left with another disabled piece
                            ' means the spot is already taken. The name test keeps the piece from
                            ' matching itself.
                            If triangle56_6.Top = ctrl4.Top And triangle56_6.Left = ctrl4.Left And ctrl4.Name <> "triangle56_6" Then
                                ' Exit Sub here runs before the result form and the counter, so a
                                ' successful snap that lands on an occupied spot is not counted.
                                triangle56_6.Enabled = True
                                triangle56_6.Top = triangle56_1.Top
                                triangle56_6.Left = triangle56_1.Left
                                triangle56_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
                i = i + 2
            Loop
            h = h + 1
        Loop
        If trg1 = 1 Then
            ' Every successful placement creates and shows a new calculseul instance. Nothing in
            ' this handler closes earlier instances.
            Dim calculseul As New calculseul
            calculseul.Show()
            ' operation picks the sign. 1 adds in a fixed order, 2 subtracts, 3 multiplies in a
            ' random order and 4 divides; any other value leaves the first row without numbers or
            ' a sign.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so the shown difference is not
                ' negative. With chiffre2d = 5 and chiffre1g = 3, "5 - 3" is shown; with chiffre2d
                ' = 1, "3 - 1" is shown.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize seeds from the system timer. Rnd returns a value in [0, 1), so Int(2 *
                ' Rnd() + 1) is 1 or 2 with equal chance and only decides the order of the two
                ' factors.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, the same way as subtraction.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If
            ' The second row pairs the neighbour 30 pixels to the right, read from its "g" side,
            ' with this piece's chiffre1d. It is filled only if that neighbour was found.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the piece above, read from its "b" side, with this piece's
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If
            ' A missing neighbour turns its row into "/" placeholders and disables its result box,
            ' so no answer can be typed there.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing, leaving only the first pair
            ' to answer.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels show nombrechiffre followed by " x". The
            ' first pair always gets them; the others only when their neighbour exists.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Branch 2 is tried only when branch 1 found no anchor. Here the piece is placed 30 pixels
        ' to the left of an anchor.
        If trg1 = 0 Then
            a = 1
            Do While a <= 61
                b = 1
                Do While b <= 5
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = (triangle) Then
                            If ctrl.Enabled = False And triangle56_6.Top < socle1.Top - triangle1_1.Height Then
                                ' This time the anchor's "g" side is tested, because the piece now
                                ' touches that side of the anchor.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is 30 pixels left of the anchor. With the anchor
                                ' at Left 100, a drop at Left 65 gives 65 - 70 = -5, which is
                                ' within the 10-pixel window, so the piece snaps to Left 70.
                                If triangle56_6.Top - ctrl.Top <= 10 And triangle56_6.Top - ctrl.Top >= -10 And triangle56_6.Left - (ctrl.Left - 30) <= 10 And triangle56_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' As with the "g" neighbour in branch 1, only couleur 2 or 4
                                    ' is accepted here.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle56_6.Top = ctrl.Top
                                        triangle56_6.Left = ctrl.Left - 30
                                        triangle56_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle56_6.Top = triangle56_1.Top
                                        triangle56_6.Left = triangle56_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop
            ' After the snap, this branch checks for a placed piece exactly 30 pixels to the left,
            ' testing its "d" side.
            If trg2 = 1 Then
                c = 1
                Do While c <= 61
                    d = 1
                    Do While d <= 5
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = (triangle2) Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' A piece snapped to Left 70 and Top 200 matches a neighbour
                                    ' at Left 40 and Top 200.
                                    If triangle56_6.Left - 30 = ctrl2.Left And triangle56_6.Top = ctrl2.Top Then
                                        ' A "d" side accepts any couleur from 1 to 4, the same
                                        ' rule used for the branch 1 anchor.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle56_6.Top = triangle56_1.Top
                                            triangle56_6.Left = triangle56_1.Left
                                            triangle56_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If
            ' The piece-above check is the same as in branch 1, using Top minus 53 and the "b"
            ' side, and it sets trh2.
            If trg2 = 1 Then
                f = 1
                Do While f <= 61
                    g = 1
                    Do While g <= 5
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = (triangle3) Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle56_6.Top - 53 = ctrl3.Top And triangle56_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle56_6.Top = triangle56_1.Top
                                            triangle56_6.Left = triangle56_1.Left
                                            triangle56_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If
            ' This overlap check repeats branch 1's and must pass before branch 2 shows its form.
            h = 1
            Do While h <= 61
                i = 2
                Do While i <= 6
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = (triangle4) Then
                            If ctrl4.Enabled = False Then
                                If triangle56_6.Top = ctrl4.Top And triangle56_6.Left = ctrl4.Left And ctrl4.Name <> "triangle56_6" Then
                                    triangle56_6.Enabled = True
                                    triangle56_6.Top = triangle56_1.Top
                                    triangle56_6.Left = triangle56_1.Left
                                    triangle56_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop
            ' The rows pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and chiffre4b with
            ' chiffre1h. Each row keeps the same rules as before: larger first for - and :, random
            ' order for x.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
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
        ' Branch 3 is tried only if neither side-by-side branch found an anchor. Here the piece is
        ' placed 53 pixels below an anchor.
        If trg1 = 0 And trg2 = 0 Then
            a = 1
            Do While a <= 61
                b = 1
                Do While b <= 5
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = (triangle) Then
                            ' The same height threshold against socle1 applies here as in the
                            ' other two branches.
                            If ctrl.Enabled = False And triangle56_6.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's "b" side is tested, since the piece sits under it.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' With the anchor at Top 200 and Left 100, a drop at Top 258 and
                                ' Left 95 gives 258 - 200 - 53 = 5 and 95 - 100 = -5, both within
                                ' 10, so the piece snaps to Top 253 and Left 100.
                                If triangle56_6.Top - ctrl.Top - 53 <= 10 And triangle56_6.Top - ctrl.Top - 53 >= -10 And triangle56_6.Left - ctrl.Left <= 10 And triangle56_6.Left - ctrl.Left >= -10 Then
                                    ' Like every "b" side in this handler, the anchor needs
                                    ' couleur 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle56_6.Top = ctrl.Top + 53
                                        triangle56_6.Left = ctrl.Left
                                        triangle56_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle56_6.Top = triangle56_1.Top
                                        triangle56_6.Left = triangle56_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop
            ' In this branch trd3 tracks the neighbour 30 pixels to the left, tested on its "d"
            ' side.
            If trg3 = 1 Then
                c = 1
                Do While c <= 61
                    d = 1
                    Do While d <= 5
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = (triangle2) Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle56_6.Left - 30 = ctrl2.Left And triangle56_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle56_6.Top = triangle56_1.Top
                                            triangle56_6.Left = triangle56_1.Left
                                            triangle56_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If
            ' In this branch trh3 tracks the neighbour 30 pixels to the right, tested on its "g"
            ' side, not a piece above.
            If trg3 = 1 Then
                f = 1
                Do While f <= 61
                    g = 1
                    Do While g <= 5
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = (triangle3) Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The neighbour's Left must be exactly 30 more than the
                                    ' snapped Left, at the same Top.
                                    If triangle56_6.Left + 30 = ctrl3.Left And triangle56_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' The "g" side value goes into chiffre4g, which is
                                            ' only used by this branch's third row.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle56_6.Top = triangle56_1.Top
                                            triangle56_6.Left = triangle56_1.Left
                                            triangle56_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If
            ' The overlap check runs a third time before this branch's form is shown.
            h = 1
            Do While h <= 61
                i = 2
                Do While i <= 6
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = (triangle4) Then
                            If ctrl4.Enabled = False Then
                                If triangle56_6.Top = ctrl4.Top And triangle56_6.Left = ctrl4.Left And ctrl4.Name <> "triangle56_6" Then
                                    triangle56_6.Enabled = True
                                    triangle56_6.Top = triangle56_1.Top
                                    triangle56_6.Left = triangle56_1.Left
                                    triangle56_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop
            ' The rows pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g with
            ' chiffre1d.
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
                    mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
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
        ' No anchor was accepted in any branch, so the piece goes back to triangle56_1's position.
        ' It was never disabled on this path, so Enabled is left as it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle56_6.Top = triangle56_1.Top
            triangle56_6.Left = triangle56_1.Left
        End If
        ' At most one trg flag can be 1, because each later branch runs only when the earlier ones
        ' failed. The counter therefore goes up by exactly one per counted placement.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' compteur.Text is assigned the number directly, which relies on Visual Basic's
            ' implicit conversion to text.
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
