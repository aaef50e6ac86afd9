' Handles the release of the mouse on the triangle piece triangle24_4, which has the fixed edge
' values 9, 4 and 6, and either swaps it for triangle24_5 or tries to lock it into the board in
' Panel1. The handler looks for an already placed piece next to the drop point in three ways, in a
' fixed order: to its left, then to its right, then above it. It snaps onto the first one whose
' shared edge colour fits, then looks for more fitting neighbours at exact offsets. Any mismatch
' or overlap sends the piece back to triangle24_1's position. A successful placement opens a
' calculseul window filled with one calculation per touching edge, and increments the placed-piece
' counter.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' The form-level fields trg1..trh3, chiffre*, couleur, couleur1, chiffre, a..i and the ctrl
    ''' variables are shared with couleur_triangle and chiffrage, so the order "set couleur1 or
    ''' chiffre, call, read the result" must be kept at every step.
    ''' </summary>
    Private Sub triangle24_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle24_4.MouseUpEvent
        ' Right button: the piece is hidden and its twin triangle24_5 is shown in front in its
        ' place; no placement logic runs for that click.
        If e.button = 2 Then
            triangle24_4.Visible = False
            triangle24_5.Visible = True
            triangle24_5.BringToFront()
            Exit Sub
        End If

        ' Left button ends the drag, so mouse-move handling stops moving the piece; other buttons
        ' still fall through to the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Flags for the three placement cases: g = anchor found, d = second neighbour found, h =
        ' third neighbour found; suffix 1 is "right of", 2 "left of", 3 "below" an anchor piece.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Edge values this piece contributes to the calculations; every handler call resets them
        ' to 9, 4 and 6, whatever earlier code left in them.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1h = 6


        ' Scans names triangle1_1 to triangle61_5 with odd second index only (1, 3, 5), so 61 × 3
        ' = 183 candidate names; even indices are looked at only in the overlap check further
        ' down.
        a = 1
        Do Until a > 61

            b = 1
            Do Until b > 5
                ' Example: a = 12, b = 3 gives "triangle12_3".
                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                ' Each candidate name costs a full pass over Panel1.Controls, because the control
                ' is matched by name rather than looked up.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is a piece already placed on the board; the Top test
                        ' only allows snapping while this piece is higher than socle1.Top minus
                        ' one triangle height, so a drop on or near the base strip never anchors
                        ' here.
                        If ctrl.Enabled = False And triangle24_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8 letters of "triangle", so
                            ' "triangle12_3" yields "coul12_3d", the key for that piece's
                            ' right-hand edge colour.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle reads couleur1 and leaves the colour code in
                            ' couleur, which the tests below rely on.
                            couleur_triangle()

                            ' Accepts a drop within 10 pixels in each axis of the spot 30 pixels
                            ' right of the placed piece. Example: ctrl at Left 100, Top 200 and
                            ' this piece at Left 135, Top 195 gives 135 − 130 = 5 and 195 − 200 =
                            ' −5, both inside, so it snaps.
                            If (triangle24_4.Top - ctrl.Top <= 10 And triangle24_4.Top - ctrl.Top >= -10) And (triangle24_4.Left - (ctrl.Left + 30) <= 10 And triangle24_4.Left - (ctrl.Left + 30) >= -10) Then
                                ' Colour codes 3 and 4 are the ones accepted for a right-hand
                                ' edge; 4 also appears in every other edge test, so it fits any
                                ' side.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage reads the key in chiffre and fills chiffred with
                                    ' the number printed on that right edge.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the later
                                    ' neighbour searches use plain equality instead of a
                                    ' tolerance.
                                    triangle24_4.Top = ctrl.Top
                                    triangle24_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which also makes it
                                    ' visible to the overlap scan below and to other pieces'
                                    ' scans.
                                    triangle24_4.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Wrong colour on the facing edge: the piece is returned to
                                    ' triangle24_1's position and the handler stops, so no
                                    ' exercise is shown and the counter is unchanged.
                                    triangle24_4.Top = triangle24_1.Top
                                    triangle24_4.Left = triangle24_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
                ' Steps 1, 3, 5; the loop ends once b reaches 7.
                b = b + 2
            Loop
            a = a + 1
        Loop
        ' Second neighbour: a placed piece exactly 30 pixels to the right on the same row, whose
        ' left edge must face this piece's right edge.
        If trg1 = 1 Then
            c = 1
            Do Until c > 61
                d = 1
                Do Until d > 5
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Suffix "g" asks for the left-edge colour of the candidate.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Exact equality is enough here because the piece was just snapped
                                ' to grid coordinates in the first scan.
                                If triangle24_4.Left + 30 = ctrl2.Left And triangle24_4.Top = ctrl2.Top Then
                                    ' Left edges accept colour codes 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        ' chiffrage fills chiffreg for the "g" key; it is kept as
                                        ' chiffre3g for the second calculation row.
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else

                                        ' A mismatch after snapping also re-enables the piece,
                                        ' because it was disabled when it snapped to the anchor.
                                        triangle24_4.Top = triangle24_1.Top
                                        triangle24_4.Left = triangle24_1.Left
                                        triangle24_4.Enabled = True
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

        ' Third neighbour: a placed piece exactly 53 pixels higher at the same Left, whose bottom
        ' edge must fit.
        If trg1 = 1 Then
            f = 1
            Do Until f > 61
                g = 1
                Do Until g > 5
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' 53 pixels is the vertical step between rows; example: this piece
                                ' at Top 253 pairs with a piece at Top 200.
                                If triangle24_4.Top - 53 = ctrl3.Top And triangle24_4.Left = ctrl3.Left Then
                                    ' Bottom edges accept colour codes 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' The bottom edge number goes to chiffre4b, which the
                                        ' third calculation row pairs with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else

                                        triangle24_4.Top = triangle24_1.Top
                                        triangle24_4.Left = triangle24_1.Left
                                        triangle24_4.Enabled = True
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

        ' Overlap check on names with even second index 2, 4, 6, the slots the anchor scans above
        ' skip.
        h = 1
        Do Until h > 61
            i = 2
            Do Until i > 6
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The own-name test is needed because triangle24_4 itself matches this
                            ' pattern (h = 24, i = 4) and is disabled after snapping; any other
                            ' placed piece on exactly the same spot sends this one back.
                            If triangle24_4.Top = ctrl4.Top And triangle24_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle24_4" Then
                                ' Enabled is set back to True before and after the move, so the
                                ' piece can be dragged again.
                                triangle24_4.Enabled = True
                                triangle24_4.Top = triangle24_1.Top
                                triangle24_4.Left = triangle24_1.Left
                                triangle24_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
                i = i + 2
            Loop
            h = h + 1
        Loop


        ' Builds the exercise window; it is created only after all three neighbour searches and
        ' the overlap check have passed without an early exit.
        If trg1 = 1 Then

            ' A new calculseul window is opened on every successful placement; nothing in this
            ' handler closes earlier ones.
            Dim calcul2 As New calculseul
            calcul2.Show()

            ' Row 1 pairs the anchor's right-edge number chiffre2d with this piece's left value
            ' chiffre1g; addition keeps that order.
            If operation = 1 Then
                calcul2.chiffre1.Text = chiffre2d
                calcul2.chiffre2.Text = chiffre1g
                calcul2.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first. Example: chiffre2d = 3 and chiffre1g =
                ' 9 gives "9 - 3".
                If chiffre2d > chiffre1g Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If
                calcul2.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()                     ' Initialise le générateur de
                mul = Int((2 * Rnd()) + 1) ' nombres aléatoires.
                ' Int(2 × Rnd() + 1) can only be 1 or 2 since Rnd lies in [0, 1), so
                ' multiplication shows the two factors in a random order.
                If mul = 1 Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If
                calcul2.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' Division also puts the larger value first, as the dividend.
                If chiffre2d > chiffre1g Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If
                calcul2.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour was found, pairing its left-edge
            ' number with this piece's right value chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then
                    calcul2.chiffre3.Text = chiffre3g
                    calcul2.chiffre4.Text = chiffre1d
                    calcul2.signe2.Text = "+"

                ElseIf operation = 2 Then
                    ' Same larger-first rule as row 1. Example: chiffre3g = 7 and chiffre1d = 4
                    ' gives "7 - 4".
                    If chiffre3g > chiffre1d Then
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If
                    calcul2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each multiplication row draws its own random order, so rows 1 to 3 can be
                    ' flipped independently.
                    Randomize()                     ' Initialise le générateur de
                    mul = Int((2 * Rnd()) + 1) ' nombres aléatoires.
                    If mul = 1 Then
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If
                    calcul2.signe2.Text = "x"
                ElseIf operation = 4 Then

                    ' Larger value first again, so the division reads as the bigger number over
                    ' the smaller.
                    If chiffre3g > chiffre1d Then
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If
                    calcul2.signe2.Text = ":"
                End If

            End If
            ' Row 3 pairs the upper neighbour's bottom number chiffre4b with this piece's value
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul2.chiffre5.Text = chiffre4b
                    calcul2.chiffre6.Text = chiffre1h
                    calcul2.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre4b = 2 and chiffre1h = 6 gives "6 - 2".
                    If chiffre4b > chiffre1h Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                    Else
                        calcul2.chiffre5.Text = chiffre1h
                        calcul2.chiffre6.Text = chiffre4b
                    End If
                    calcul2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    ' Same 1-or-2 draw as the rows above, deciding which factor comes first.
                    Randomize()                     ' Initialise le générateur de
                    mul = Int((2 * Rnd()) + 1) ' nombres aléatoires.
                    If mul = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                    Else
                        calcul2.chiffre5.Text = chiffre1h
                        calcul2.chiffre6.Text = chiffre4b
                    End If
                    calcul2.signe3.Text = "x"
                ElseIf operation = 4 Then

                    ' The value order mirrors the subtraction row just above.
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
            ' Missing neighbour: its row is filled with "/" and its answer box disabled, so only
            ' rows with a real pair can be answered.
            If trd1 = 0 Then
                calcul2.chiffre3.Text = "/"
                calcul2.chiffre4.Text = "/"
                calcul2.resultat2.Text = "/"
                calcul2.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul2.chiffre5.Text = "/"
                calcul2.chiffre6.Text = "/"
                calcul2.resultat3.Text = "/"
                calcul2.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing; with one extra row
            ' it stays usable.
            If trd1 = 0 And trh1 = 0 Then
                calcul2.total.Text = "/"
                calcul2.total.Enabled = False
            End If

            ' When chiffremultiple is 1, every active operand gets the prefix nombrechiffre
            ' followed by " x", and missing rows get no prefix.
            If chiffremultiple = 1 Then
                calcul2.m1.Text = nombrechiffre & " x"
                calcul2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul2.m3.Text = nombrechiffre & " x"
                    calcul2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul2.m5.Text = nombrechiffre & " x"
                    calcul2.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If

        ' Second case, reached only if no anchor was found on the left: this piece is looked for
        ' just left of a placed piece.
        If trg1 = 0 Then
            a = 1

            Do Until a > 61
                b = 1
                Do Until b > 5
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same placed-piece and height conditions as the first scan.
                            If ctrl.Enabled = False And triangle24_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's left edge ("g") is the one that faces this piece
                                ' here.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Target spot is 30 pixels left of the placed piece, ±10 pixels.
                                ' Example: ctrl.Left 100 means this piece's Left must lie between
                                ' 60 and 80.
                                If (triangle24_4.Top - ctrl.Top <= 10 And triangle24_4.Top - ctrl.Top >= -10) And (triangle24_4.Left - (ctrl.Left - 30) <= 10 And triangle24_4.Left - (ctrl.Left - 30) >= -10) Then
                                    ' Left edges accept colour codes 2 or 4, as in the first case.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle24_4.Top = ctrl.Top
                                        ' The snap mirrors the first case, using the −30 offset
                                        ' instead.
                                        triangle24_4.Left = ctrl.Left - 30
                                        triangle24_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this case; this handler never
                                        ' reads it.
                                        gauche = 1
                                    Else
                                        triangle24_4.Top = triangle24_1.Top
                                        triangle24_4.Left = triangle24_1.Left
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

            ' Neighbour exactly 30 pixels further left, whose right edge ("d") faces this piece's
            ' left edge.
            If trg2 = 1 Then
                c = 1
                Do Until c > 61
                    d = 1
                    Do Until d > 5
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"

                                    couleur_triangle()
                                    If triangle24_4.Left - 30 = ctrl2.Left And triangle24_4.Top = ctrl2.Top Then

                                        ' Right edges accept colour codes 3 or 4.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' Kept as chiffre3d, which row 2 of this case pairs
                                            ' with chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else

                                            ' Mismatch: the piece goes back to triangle24_1's
                                            ' position, is re-enabled, and no exercise is shown.
                                            triangle24_4.Top = triangle24_1.Top
                                            triangle24_4.Left = triangle24_1.Left
                                            triangle24_4.Enabled = True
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

            ' Upper neighbour check, identical to the first case: a bottom edge 53 pixels higher
            ' at the same Left.
            If trg2 = 1 Then
                f = 1
                Do Until f > 61
                    g = 1
                    Do Until g > 5
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle24_4.Top - 53 = ctrl3.Top And triangle24_4.Left = ctrl3.Left Then
                                        ' Bottom edges accept colour codes 1 or 4.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else

                                            triangle24_4.Top = triangle24_1.Top
                                            triangle24_4.Left = triangle24_1.Left
                                            triangle24_4.Enabled = True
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

            ' Same overlap check as in the first case, run again after this case's snap.
            h = 1
            Do Until h > 61
                i = 2
                Do Until i > 6
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The own-name exclusion is needed again because the snapped piece
                                ' is disabled and matches triangle24_4.
                                If triangle24_4.Top = ctrl4.Top And triangle24_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle24_4" Then
                                    triangle24_4.Enabled = True
                                    triangle24_4.Top = triangle24_1.Top
                                    triangle24_4.Left = triangle24_1.Left
                                    triangle24_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop
            ' Pairs are mirrored from the first case: row 1 uses the anchor's left number
            ' chiffre2g against this piece's right value chiffre1d.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 5 and chiffre1d = 4 gives "5 - 4".
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Same random order choice for the factors.
                    Randomize()                     ' Initialise le générateur de
                    mul = Int((2 * Rnd()) + 1) ' nombres aléatoires.
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then

                    ' Larger value first for the division.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"

                End If

                ' Row 2 pairs the left neighbour's right-edge number chiffre3d with this piece's
                ' left value chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        ' Larger value first, as in the other subtraction rows.
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        ' Independent random order for this row's factors.
                        Randomize()                     ' Initialise le générateur de
                        mul = Int((2 * Rnd()) + 1) ' nombres aléatoires.
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        ' The larger value becomes the dividend.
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
                ' Row 3 is the same pairing with the upper neighbour as in the first case.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' Larger value first for the subtraction.
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        ' Independent random order again.
                        Randomize()                     ' Initialise le générateur de
                        mul = Int((2 * Rnd()) + 1) ' nombres aléatoires.
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        ' The larger value becomes the dividend.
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
                ' Rows without a neighbour are blanked and locked exactly as in the first case.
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
                ' The total is locked only when both extra rows are absent.
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' The multiplier prefix is applied only to active rows.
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
        ' Third case, tried only when neither side anchor was found: this piece is looked for
        ' directly below a placed piece.
        If trg1 = 0 And trg2 = 0 Then
            a = 1

            Do Until a > 61
                b = 1
                Do Until b > 5
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The height limit applies here too, so a drop near the base cannot
                            ' anchor under a piece.
                            If ctrl.Enabled = False And triangle24_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's bottom edge ("b") is the one that faces this piece.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' Target is 53 pixels below the placed piece, ±10 pixels. Example:
                                ' ctrl.Top 200 and this piece at Top 260 gives 260 − 200 − 53 = 7,
                                ' which is accepted.
                                If (triangle24_4.Top - ctrl.Top - 53 <= 10 And triangle24_4.Top - ctrl.Top - 53 >= -10) And (triangle24_4.Left - ctrl.Left <= 10 And triangle24_4.Left - ctrl.Left >= -10) Then
                                    ' Bottom edges accept colour codes 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snapped one row step (53 pixels) below the anchor at the
                                        ' same Left.
                                        triangle24_4.Top = ctrl.Top + 53
                                        triangle24_4.Left = ctrl.Left
                                        triangle24_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle24_4.Top = triangle24_1.Top
                                        triangle24_4.Left = triangle24_1.Left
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
            ' Neighbour exactly 30 pixels left whose right edge faces this piece; its number goes
            ' to chiffre3d.
            If trg3 = 1 Then
                c = 1
                Do Until c > 61
                    d = 1
                    Do Until d > 5
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle24_4.Left - 30 = ctrl2.Left And triangle24_4.Top = ctrl2.Top Then
                                        ' Right edges accept colour codes 3 or 4.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' Mismatch: the piece is reset, re-enabled, and the
                                            ' handler exits.
                                            triangle24_4.Top = triangle24_1.Top
                                            triangle24_4.Left = triangle24_1.Left
                                            triangle24_4.Enabled = True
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
            ' Neighbour exactly 30 pixels right whose left edge faces this piece; its number goes
            ' to chiffre4g.
            If trg3 = 1 Then
                f = 1
                Do Until f > 61
                    g = 1
                    Do Until g > 5
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle24_4.Left + 30 = ctrl3.Left And triangle24_4.Top = ctrl3.Top Then
                                        ' Left edges accept colour codes 2 or 4.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else

                                            triangle24_4.Top = triangle24_1.Top
                                            triangle24_4.Left = triangle24_1.Left
                                            triangle24_4.Enabled = True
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

            ' Overlap check repeated for this case's snapped position.
            h = 1
            Do Until h > 61
                i = 2
                Do Until i > 6
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' Excludes the piece's own name, which matches the pattern once it
                                ' is disabled.
                                If triangle24_4.Top = ctrl4.Top And triangle24_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle24_4" Then
                                    triangle24_4.Enabled = True
                                    triangle24_4.Top = triangle24_1.Top
                                    triangle24_4.Left = triangle24_1.Left
                                    triangle24_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop
            ' Here row 1 pairs the anchor's bottom number chiffre2b with this piece's value
            ' chiffre1h.
            If trg3 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2b
                    calcul2.chiffre2.Text = chiffre1h
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2b = 8 and chiffre1h = 6 gives "8 - 6".
                    If chiffre2b > chiffre1h Then
                        calcul2.chiffre1.Text = chiffre2b
                        calcul2.chiffre2.Text = chiffre1h
                    Else
                        calcul2.chiffre1.Text = chiffre1h
                        calcul2.chiffre2.Text = chiffre2b
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random order for row 1's factors.
                    Randomize()                     ' Initialise le générateur de
                    mul = Int((2 * Rnd()) + 1) ' nombres aléatoires.
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2b
                        calcul2.chiffre2.Text = chiffre1h
                    Else
                        calcul2.chiffre1.Text = chiffre1h
                        calcul2.chiffre2.Text = chiffre2b
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then

                    ' Larger value first for the division.
                    If chiffre2b > chiffre1h Then
                        calcul2.chiffre1.Text = chiffre2b
                        calcul2.chiffre2.Text = chiffre1h
                    Else
                        calcul2.chiffre1.Text = chiffre1h
                        calcul2.chiffre2.Text = chiffre2b
                    End If
                    calcul2.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbour's right-edge number chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' Larger value first for the subtraction.
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        ' Independent random order for this row.
                        Randomize()                     ' Initialise le générateur de
                        mul = Int((2 * Rnd()) + 1) ' nombres aléatoires.
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        ' The larger value becomes the dividend.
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
                ' Row 3 pairs the right neighbour's left-edge number chiffre4g with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4g
                        calcul2.chiffre6.Text = chiffre1d
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' Larger value first for the subtraction.
                        If chiffre4g > chiffre1d Then
                            calcul2.chiffre5.Text = chiffre4g
                            calcul2.chiffre6.Text = chiffre1d
                        Else
                            calcul2.chiffre5.Text = chiffre1d
                            calcul2.chiffre6.Text = chiffre4g
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        ' Independent random order for this row.
                        Randomize()                     ' Initialise le générateur de
                        mul = Int((2 * Rnd()) + 1) ' nombres aléatoires.
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4g
                            calcul2.chiffre6.Text = chiffre1d
                        Else
                            calcul2.chiffre5.Text = chiffre1d
                            calcul2.chiffre6.Text = chiffre4g
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        ' The larger value becomes the dividend.
                        If chiffre4g > chiffre1d Then
                            calcul2.chiffre5.Text = chiffre4g
                            calcul2.chiffre6.Text = chiffre1d
                        Else
                            calcul2.chiffre5.Text = chiffre1d
                            calcul2.chiffre6.Text = chiffre4g
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' Missing left neighbour: row 2 is blanked with "/" and its answer box disabled.
                If trd3 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If

                ' Missing right neighbour: row 3 is blanked and locked in the same way.
                If trh3 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                ' The total box is locked only when both extra rows are absent.
                If trd3 = 0 And trh3 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' The multiplier prefix is applied only to rows that exist.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No anchor in any of the three cases: the piece returns to triangle24_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle24_4.Top = triangle24_1.Top
            triangle24_4.Left = triangle24_1.Left
        End If
        ' Counts one placement per successful drop and shows the running total; early exits above
        ' never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub


End Class
