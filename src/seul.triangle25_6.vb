' Handles the release of the draggable piece triangle25_6 on Panel1. It tries to snap the piece
' beside a placed (disabled) piece and then opens an arithmetic exercise built from the numbers on
' the touching sides. Three placements are tried in order: to the right of a neighbour, else to
' its left, else below it. The first one that matches sets trg1, trg2 or trg3 and snaps the piece
' onto the grid. Exact-offset lookups then find up to two more neighbours, each checked for colour
' through couleur_triangle and read for its number through chiffrage, and an occupancy check can
' still send the piece back. Shared fields (couleur1, couleur, chiffre and the chiffre* values)
' carry data into and out of those helper calls, so each helper must run right after its input
' field is set.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' On any failed rule the piece returns to triangle25_1's position. On success the piece stays
    ''' disabled at its snapped spot, a calculseul window opens and compteurtriangle goes up. Every
    ''' rejection leaves through Exit Sub, so a rejected drop never opens the window or touches the
    ''' counter.
    ''' </summary>
    Private Sub triangle25_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle25_6.MouseUpEvent

        ' Button 2 (the right button) places nothing: it hides this piece, shows triangle25_1 in
        ' front and leaves, so none of the snapping below runs.
        If e.button = 2 Then
            triangle25_6.Visible = False
            triangle25_1.Visible = True
            triangle25_1.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown; any button other than 2 still goes on to the placement
        ' logic below.
        If e.button = 1 Then
            _mouseDown = False  ' indique que nous avons relâché le bouton de la souris
        End If

        ' trgN marks that placement mode N snapped the piece, and trdN and trhN that its second
        ' and third sides found a matching neighbour; all start at zero on each release, so the
        ' tests below only see this drop's matches.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        '*****************************************************************
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Numbers this piece carries: chiffre1g is paired with a neighbour on its left, chiffre1d
        ' with one on its right and chiffre1h with one above it, as the equation rows filled
        ' further down show.
        chiffre1g = 9

        chiffre1d = 9

        chiffre1h = 4

        '*****************************************************************
        For a = 1 To 61
            For b = 1 To 5 Step 2

                ' Mode 1 scans the names triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5;
                ' for each name the whole Panel1.Controls collection is walked, so each name costs
                ' a full pass and a name with no control is simply skipped.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only disabled (placed) pieces count as neighbours, and only if this
                        ' piece was released above socle1.Top minus one piece height
                        ' (triangle1_1.Height); modes 2 and 3 use the same guard, so a lower drop
                        ' ends at the fallback near the end.
                        If ctrl.Enabled = False And triangle25_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives couleur1 = "coul12_3d"; the trailing letter picks
                            ' which side of the neighbour is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is tested right after this call, which is made with couleur1
                            ' just set for this neighbour; it runs for every placed piece, before
                            ' the position test.
                            couleur_triangle()

                            ' Accepts a release within 10 units of the slot 30 to the right of the
                            ' neighbour at the same height. Example: neighbour at Left 100, Top
                            ' 200 and release at Left 125, Top 206 gives 125 - 130 = -5 and 206 -
                            ' 200 = 6, both in -10..10, so it matches.
                            If triangle25_6.Top - ctrl.Top <= 10 And triangle25_6.Top - ctrl.Top >= -10 And triangle25_6.Left - (ctrl.Left + 30) <= 10 And triangle25_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only codes 2 and 4 are accepted for the neighbour's d side. Any
                                ' other code in range rejects the drop outright, and because of
                                ' the Exit Sub, modes 2 and 3 are then never tried.
                                If couleur = 2 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is prepared through the shared field chiffre, and
                                    ' the value read back from chiffred goes at once into
                                    ' chiffre2d, the first operand of row one.
                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' Snapping to the exact grid slot lets the second and third
                                    ' neighbour lookups below use plain equality with offsets of
                                    ' 30 and 53.
                                    triangle25_6.Top = ctrl.Top
                                    triangle25_6.Left = ctrl.Left + 30

                                    ' Disabling marks the piece as placed; the same Enabled =
                                    ' False test is how the loops here recognise placed pieces.
                                    triangle25_6.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A neighbour in range with the wrong colour sends the piece
                                    ' back to triangle25_1's position and ends the handler.
                                    triangle25_6.Top = triangle25_1.Top
                                    triangle25_6.Left = triangle25_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second side in mode 1: only a placed piece exactly 30 to the right at the same Top
        ' qualifies. For that neighbour its g colour is checked, and codes 1 and 4 are accepted.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' Exact equality works only because the piece was snapped above;
                                ' e.g. this piece at Left 130 needs a neighbour at exactly Left
                                ' 160.
                                If triangle25_6.Left + 30 = ctrl2.Left And triangle25_6.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffre3g becomes the first operand of row two, opposite
                                        ' chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        ' A mismatching right-hand neighbour undoes the snap. The
                                        ' piece returns to triangle25_1 and is re-enabled so it
                                        ' can be dragged again. trg1 is still 1, but the Exit Sub
                                        ' means no window opens.
                                        triangle25_6.Top = triangle25_1.Top
                                        triangle25_6.Left = triangle25_1.Left
                                        triangle25_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third side in mode 1 is a placed piece exactly 53 above at the same Left, whose b colour
        ' must be 3 or 4; e.g. this piece at Top 253 looks for a neighbour at Top 200.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()

                                If triangle25_6.Top - 53 = ctrl3.Top And triangle25_6.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()

                                        ' chiffre4b feeds row three, opposite chiffre1h.
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        ' Same undo as for the right-hand side: back to
                                        ' triangle25_1, re-enabled, and no window.
                                        triangle25_6.Top = triangle25_1.Top
                                        triangle25_6.Left = triangle25_1.Left
                                        triangle25_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Occupancy check over the even-suffixed names (2, 4, 6): if another placed piece already
        ' sits at exactly this Top and Left, the drop is undone.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' triangle25_6 itself has suffix 6 and is disabled after a snap, hence
                            ' the name test that keeps the piece from matching itself.
                            If triangle25_6.Top = ctrl4.Top And triangle25_6.Left = ctrl4.Left And ctrl4.Name <> "triangle25_6" Then
                                triangle25_6.Enabled = True
                                triangle25_6.Top = triangle25_1.Top
                                triangle25_6.Left = triangle25_1.Left
                                triangle25_6.Enabled = True

                                ' Leaving here skips the window and the counter even though trg1
                                ' may already be 1.
                                Exit Sub

                            End If
                        End If

                    End If

                Next
            Next
        Next

        ' Mode 1 snapped and passed every check, so the exercise window is built with row one
        ' always filled and rows two and three only if their neighbours matched.
        If trg1 = 1 Then

            ' Each accepted drop creates its own calculseul instance; the local variable has the
            ' same name as the form type, and the window is shown before its labels are filled.
            Dim calculseul As New calculseul
            calculseul.Show()
            ' Timer2 starts and valide reads 1 at the same moment the window opens.
            Timer2.Enabled = True

            valide.Text = 1

            ' operation chooses the sign: 1 gives "+", 2 "-", 3 "x", 4 ":". For "+" the order is
            ' fixed. Any other value leaves the row's operand and sign labels as they are.
            If operation = 1 Then

                calculseul.chiffre1.Text = chiffre2d

                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the larger number goes first, so chiffre2d = 3 against chiffre1g = 9
                ' shows 9 - 3.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else

                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d

                End If

                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2, choosing which
                ' operand is shown first for "x"; Randomize without an argument reseeds from the
                ' system timer before each draw.
                Randomize() : mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then

                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d

                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For ":" the larger number is also placed first, by the same comparison as for
                ' "-".
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else

                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d

                End If
                calculseul.signe1.Text = ":"

            End If

            ' Row two is filled only if the right-hand neighbour matched; it pairs chiffre3g with
            ' chiffre1d under the same sign and ordering rules.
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

            ' Row three uses the neighbour above, chiffre4b against chiffre1h, again under the
            ' same rules.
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

            ' A row without a neighbour shows "/" in its operand and result boxes, and its result
            ' box is disabled so only matched rows can be answered.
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

            ' With only row one present there is nothing to add up, so total is set to "/" and
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then

                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
            ' followed by " x"; m1 and m2 always, m3 to m6 only for matched rows.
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
        ' Mode 2 runs only when mode 1 found no neighbour in range. It mirrors mode 1 with this
        ' piece placed to the left of a neighbour.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            ' Same placed-piece and height guard as mode 1, but the neighbour's g
                            ' side is looked up.
                            If ctrl.Enabled = False And triangle25_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' Target slot is 30 to the left of the neighbour, within ±10.
                                ' Example: neighbour at Left 100, Top 200 and release at Left 63,
                                ' Top 195 gives 63 - 70 = -7 and -5, so the piece snaps to Left
                                ' 70, Top 200.
                                If triangle25_6.Top - ctrl.Top <= 10 And triangle25_6.Top - ctrl.Top >= -10 And triangle25_6.Left - (ctrl.Left - 30) <= 10 And triangle25_6.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The neighbour's g colour must be 1 or 4. Its number goes to
                                    ' chiffre2g and is paired with chiffre1d in row one.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle25_6.Top = ctrl.Top
                                        triangle25_6.Left = ctrl.Left - 30

                                        triangle25_6.Enabled = False
                                        trg2 = 1

                                        ' gauche is set only in this mode and is not cleared
                                        ' anywhere in this handler, so it stays 1 after later
                                        ' drops that use another mode.
                                        gauche = 1

                                    Else
                                        ' A wrong colour in range returns the piece and ends the
                                        ' handler, so mode 3 is not tried.
                                        triangle25_6.Top = triangle25_1.Top
                                        triangle25_6.Left = triangle25_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second side in mode 2 is a placed piece exactly 30 to the left, whose d colour must
            ' be 2 or 4. Its number becomes chiffre3d for row two, opposite chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle25_6.Left - 30 = ctrl2.Left And triangle25_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            ' Mismatch undoes the snap and re-enables the piece
                                            ' before leaving.
                                            triangle25_6.Top = triangle25_1.Top
                                            triangle25_6.Left = triangle25_1.Left
                                            triangle25_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Third side in mode 2 is the same check as in mode 1: a piece 53 above, b colour 3 or
            ' 4, stored in chiffre4b and flagged by trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()

                                    If triangle25_6.Top - 53 = ctrl3.Top And triangle25_6.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle25_6.Top = triangle25_1.Top
                                            triangle25_6.Left = triangle25_1.Left
                                            triangle25_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same occupancy check as in mode 1. It also runs when mode 2 found no neighbour, and
            ' then it compares the raw release position.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle25_6.Top = ctrl4.Top And triangle25_6.Left = ctrl4.Left And ctrl4.Name <> "triangle25_6" Then
                                    triangle25_6.Enabled = True
                                    triangle25_6.Top = triangle25_1.Top
                                    triangle25_6.Left = triangle25_1.Left
                                    triangle25_6.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The window is built as in mode 1, with these row pairs: chiffre2g and chiffre1d,
            ' chiffre3d and chiffre1g, chiffre4b and chiffre1h.
            If trg2 = 1 Then

                Dim calculseul As New calculseul
                calculseul.Show()
                Timer2.Enabled = True

                valide.Text = 1

                ' The larger-first rule for "-" and ":" here compares chiffre2g with chiffre1d.
                If operation = 1 Then

                    calculseul.chiffre1.Text = chiffre2g

                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else

                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g

                    End If

                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g

                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else

                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g

                    End If
                    calculseul.signe1.Text = ":"

                End If

                ' Row two exists only if the left-hand neighbour matched (trd2).
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else

                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d

                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g

                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g

                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If

                ' Row three needs the neighbour above (trh2).
                If trh2 = 1 Then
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

                If trd2 = 0 Then

                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If

                ' As in mode 1, total is disabled when neither extra row exists.
                If trd2 = 0 And trh2 = 0 Then

                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"

                    End If
                End If

            End If
        End If
        ' Mode 3 is tried only when neither side placement matched: this piece is placed under a
        ' neighbour, 53 lower at the same Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle25_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()

                                ' Tolerance is ±10 on both axes around that slot. Example:
                                ' neighbour at Left 100, Top 200 and release at Left 104, Top 258
                                ' gives 258 - 200 - 53 = 5 and 4, so the piece snaps to Top 253,
                                ' Left 100.
                                If triangle25_6.Top - ctrl.Top - 53 <= 10 And triangle25_6.Top - ctrl.Top - 53 >= -10 And triangle25_6.Left - ctrl.Left <= 10 And triangle25_6.Left - ctrl.Left >= -10 Then

                                    ' The neighbour's b colour must be 3 or 4. Its number becomes
                                    ' chiffre2b and is paired with chiffre1h in row one.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()

                                        chiffre2b = chiffreb

                                        ' Snapped 53 below the neighbour, so the side lookups
                                        ' below again use exact equality.
                                        triangle25_6.Top = ctrl.Top + 53
                                        triangle25_6.Left = ctrl.Left

                                        triangle25_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle25_6.Top = triangle25_1.Top
                                        triangle25_6.Left = triangle25_1.Left
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Second side in mode 3 is a placed piece exactly 30 to the left, d colour 2 or 4. It
            ' gives chiffre3d for row two, against chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle25_6.Left - 30 = ctrl2.Left And triangle25_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle25_6.Top = triangle25_1.Top
                                            triangle25_6.Left = triangle25_1.Left
                                            triangle25_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third side in mode 3 is the piece exactly 30 to the right, not one above. Its g
            ' colour (1 or 4) gives chiffre4g, paired with chiffre1d in row three.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle25_6.Left + 30 = ctrl3.Left And triangle25_6.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else
                                            ' Mismatch on the right-hand side undoes the snap,
                                            ' re-enables the piece and leaves without a window.
                                            triangle25_6.Top = triangle25_1.Top
                                            triangle25_6.Left = triangle25_1.Left
                                            triangle25_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Occupancy check once more. Reaching it with trg3 = 0 compares the unsnapped release
            ' position.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle25_6.Top = ctrl4.Top And triangle25_6.Left = ctrl4.Left And ctrl4.Name <> "triangle25_6" Then
                                    triangle25_6.Enabled = True
                                    triangle25_6.Top = triangle25_1.Top
                                    triangle25_6.Left = triangle25_1.Left
                                    triangle25_6.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Filling for mode 3 follows the same sign and ordering rules, with the pairs
            ' chiffre2b and chiffre1h, chiffre3d and chiffre1g, chiffre4g and chiffre1d.
            If trg3 = 1 Then

                Dim calculseul As New calculseul
                calculseul.Show()
                Timer2.Enabled = True

                valide.Text = 1

                If operation = 1 Then

                    calculseul.chiffre1.Text = chiffre2b

                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else

                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b

                    End If

                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b

                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else

                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b

                    End If
                    calculseul.signe1.Text = ":"

                End If

                ' Row two needs the left-hand neighbour (trd3).
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else

                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d

                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g

                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g

                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If

                ' Row three needs the right-hand neighbour (trh3).
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d

                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d

                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g

                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows are shown as "/" and their result boxes disabled, as in the other
                ' modes.
                If trd3 = 0 Then

                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then

                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"

                    End If
                End If

            End If
        End If

        ' No mode snapped the piece (nothing placed in range, or the drop was too low), so it goes
        ' back to triangle25_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle25_6.Top = triangle25_1.Top
            triangle25_6.Left = triangle25_1.Left

        End If

        ' Only drops that reach this point with a snap are counted. Rejected drops left earlier
        ' through Exit Sub, so compteurtriangle counts accepted placements, and compteur displays
        ' it.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
