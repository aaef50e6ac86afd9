' Handles the mouse-up on piece triangle51_3 in Panel1. It tries to snap the piece against a piece
' already placed (disabled), checks each touching edge with couleur_triangle, reads that edge's
' number with chiffrage, and opens a calculseul card with one arithmetic row per matched edge.
' Three placements are tried in order: to the right of a placed piece, then to its left, then
' above it. Each later attempt runs only if the earlier ones snapped nothing. The form-level flags
' trg/trd/trh 1–3 are cleared first and carry each search's outcome into the card-building and
' counter steps. A rejected couleur or an overlap with another placed odd-numbered piece sends the
' piece back to triangle51_2's position and leaves early, so no card opens and the counter stays
' unchanged.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Placement is decided entirely by comparing this piece's Top and Left with those of other
    ''' controls in Panel1 named triangleN_M, where N runs 1 to 61 and M 1 to 6.
    ''' </summary>
    Private Sub triangle51_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle51_3.MouseUpEvent

        ' Button 2 hides this piece and brings triangle51_4 to the front. The rest of the handler
        ' does not run for this piece afterwards.
        If e.button = 2 Then
            triangle51_3.Visible = False
            triangle51_4.Visible = True
            triangle51_4.BringToFront()
            Exit Sub
        End If



        If e.button = 1 Then 'clic gauche
            ' _mouseDown is form-level state. It is cleared only on a left-button release, but the
            ' placement logic below runs for every button except 2, which has already returned.
            _mouseDown = False

        End If

        ' The flags record, for each attempt (1 = right of a placed piece, 2 = left of it, 3 =
        ' above it), whether the anchor (trg), a side neighbour (trd) and a lower neighbour (trh)
        ' were found. They live at form level, so they must be cleared on every release or an
        ' earlier drop's result would reach this drop's card and counter.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the values for this piece's own left (g), right (d) and bottom (b) edges. Each
        ' is paired on the card with the number read from the neighbour edge it touches: left with
        ' a right edge, right with a left edge, bottom with a top edge.
        chiffre1g = 4
        chiffre1d = 1
        chiffre1b = 5
        '********************************************************************************************************************************************* 
        'recherche des triangles à droites
        '*********************************************************************************************************************************************

        For a = 1 To 61 Step 1
            ' Neighbour candidates are only the even-numbered pieces (suffix 2, 4 or 6) of each of
            ' the 61 groups, which gives 183 names. Odd suffixes are used later for the overlap
            ' check. Each name triggers a full scan of Panel1.Controls, and the Name comparison
            ' selects the matching control.
            For b = 2 To 6 Step 2

                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only fixed pieces count, and a fixed piece has Enabled = False; this
                        ' handler disables triangle51_3 itself when it snaps. The Top limit also
                        ' rejects pieces lying within one piece height of socle1. For example, if
                        ' socle1.Top were 500 and triangle1_1.Height 50, a candidate's Top would
                        ' have to be below 450.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_4 yields the key coul12_4d. The last letter names the
                            ' neighbour edge being tested: d for its right edge, g for its left, h
                            ' for its top.
                            couleur1 = ("coul" + Mid(triangle, 9, 12) + "d")
                            ' couleur is read straight after this call, so couleur1 has to be set
                            ' before it and the couleur test has to come after it.
                            Call couleur_triangle()

                            ' This is a snap tolerance of 10 pixels each way around the slot just
                            ' right of the placed piece (its Left + 30, same Top). Example: a
                            ' neighbour at Left 100, Top 200 and a drop at Left 136, Top 193 give
                            ' 136 - 130 = 6 and 193 - 200 = -7. Both are in range, so the piece
                            ' matches.
                            If triangle51_3.Top - ctrl.Top <= 10 And triangle51_3.Top - ctrl.Top >= -10 And triangle51_3.Left - (ctrl.Left + 30) <= 10 And triangle51_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' On a neighbour's right edge only couleur 1 or 4 is accepted;
                                ' left-edge tests accept 1 to 4 and top-edge tests accept 3 or 4.
                                If couleur = 1 Or couleur = 4 Then


                                    ' chiffrage gets the same key used for the colour lookup in
                                    ' chiffre, and chiffred is read straight after it to take that
                                    ' edge's number.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"

                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is snapped exactly onto the slot and disabled, so
                                    ' the follow-up searches measure from grid positions. The
                                    ' overlap check and later drops then treat it as placed.
                                    triangle51_3.Top = ctrl.Top
                                    triangle51_3.Left = ctrl.Left + 30
                                    triangle51_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected couleur puts the piece back on triangle51_2's
                                    ' Top/Left and ends the handler, which skips the card and the
                                    ' counter.
                                    triangle51_3.Top = triangle51_2.Top
                                    triangle51_3.Left = triangle51_2.Left

                                    Exit Sub
                                End If

                            End If

                        End If

                    End If

                Next

            Next

        Next

        '********************************************************************************************************************************************* 
        'recherche des triangles à gauche
        '*********************************************************************************************************************************************
        If trg1 = 1 Then
            ' This search runs only once attempt 1 has snapped, and looks for a second placed
            ' piece touching this piece's right edge.
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = ("coul" + Mid(triangle2, 9, 12) + "g")
                                Call couleur_triangle()

                                ' Exact equality is enough here, with no 10-pixel window, because
                                ' triangle51_3 now sits on a grid slot. A neighbour to its right
                                ' is exactly 30 pixels further at the same Top.
                                If triangle51_3.Left + 30 = ctrl2.Left And triangle51_3.Top = ctrl2.Top Then
                                    ' Any couleur from 1 to 4 passes; any other value rejects the
                                    ' whole drop, even though the anchor edge already matched.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                        Call chiffrage()
                                        ' chiffre3g keeps the right-hand neighbour's left-edge
                                        ' number for row two of the card, where it meets
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' Besides moving back, this path sets Enabled to True
                                        ' again, because the piece was disabled when it snapped in
                                        ' the first search.
                                        triangle51_3.Top = triangle51_2.Top
                                        triangle51_3.Left = triangle51_2.Left
                                        triangle51_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next
        End If

        '********************************************************************************************************************************************* 
        'recherche des triangles du haut
        '*********************************************************************************************************************************************

        If trg1 = 1 Then

            ' This search runs after attempt 1 snaps, whether or not a right-hand neighbour was
            ' found.
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = ("coul" + Mid(triangle3, 9, 12) + "h")
                                Call couleur_triangle()

                                ' This is an exact test for a placed piece directly below, whose
                                ' Top is 53 pixels lower at the same Left. Its top edge (key
                                ' suffix h) is the edge checked.
                                If triangle51_3.Top + 53 = ctrl3.Top And triangle51_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        Call chiffrage()
                                        ' chiffre4h feeds row three of the card, against this
                                        ' piece's bottom-edge value.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle51_3.Top = triangle51_2.Top
                                        triangle51_3.Left = triangle51_2.Left
                                        triangle51_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If


        ' This overlap check covers odd-numbered pieces (suffix 1, 3 or 5): a placed one at
        ' exactly this Top/Left means the slot is taken. It runs whether or not attempt 1 snapped.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2

                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The Name test excludes triangle51_3 itself. That piece is
                            ' odd-numbered and disabled after a snap, so it would otherwise always
                            ' match its own position.
                            If triangle51_3.Top = ctrl4.Top And triangle51_3.Left = ctrl4.Left And ctrl4.Name <> "triangle51_3" Then

                                ' This undoes the snap by re-enabling the piece and returning it
                                ' to triangle51_2's position. Exit Sub then skips the card and the
                                ' counter.
                                triangle51_3.Enabled = True
                                triangle51_3.Top = triangle51_2.Top
                                triangle51_3.Left = triangle51_2.Left
                                triangle51_3.Enabled = True
                                Exit Sub
                            End If
                        End If


                    End If
                Next

            Next
        Next

        ' Reaching this point means no search rejected the drop. Each successful drop in attempt 1
        ' creates and shows a fresh calculseul form, which is held only in this local variable.
        If trg1 = 1 Then


            Dim carte As New calculseul
            carte.Show()

            ' operation selects the arithmetic: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division, with signe1 showing +, -, x or :. Any other value leaves row one's numbers
            ' and sign as the new form has them.
            If operation = 1 Then

                ' Row one pairs the placed piece's right-edge number with this piece's left-edge
                ' value (4); for addition the neighbour's number is written first.
                carte.chiffre1.Text = chiffre2d
                carte.chiffre2.Text = chiffre1g
                carte.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the value comparing greater goes first, so with 3 and 4 the row
                ' reads 4 - 3. When the values are equal the Else branch writes the same pair
                ' either way.
                If chiffre2d > chiffre1g Then
                    carte.chiffre1.Text = chiffre2d
                    carte.chiffre2.Text = chiffre1g

                Else
                    carte.chiffre1.Text = chiffre1g
                    carte.chiffre2.Text = chiffre2d
                End If
                carte.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd. Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int yields 1 or 2, choosing at random which factor is written first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    carte.chiffre1.Text = chiffre2d
                    carte.chiffre2.Text = chiffre1g
                Else
                    carte.chiffre1.Text = chiffre1g
                    carte.chiffre2.Text = chiffre2d
                End If
                carte.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' Division uses the same greater-first order as subtraction, so 2 and 5 read 5 :
                ' 2. Nothing here requires the quotient to be whole.
                If chiffre2d > chiffre1g Then
                    carte.chiffre1.Text = chiffre2d
                    carte.chiffre2.Text = chiffre1g

                Else
                    carte.chiffre1.Text = chiffre1g
                    carte.chiffre2.Text = chiffre2d
                End If
                carte.signe1.Text = ":"
            End If


            ' Row two is filled only when a right-hand neighbour was found. It pairs that
            ' neighbour's left-edge number with this piece's right-edge value (1) under the same
            ' per-operation ordering as row one.
            If trd1 = 1 Then
                If operation = 1 Then

                    carte.chiffre3.Text = chiffre3g
                    carte.chiffre4.Text = chiffre1d
                    carte.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' chiffre3g against chiffre1d: with 6 and 1 the row reads 6 - 1, and with 1
                    ' and 1 it reads 1 - 1.
                    If chiffre3g > chiffre1d Then
                        carte.chiffre3.Text = chiffre3g
                        carte.chiffre4.Text = chiffre1d
                    Else
                        carte.chiffre3.Text = chiffre1d
                        carte.chiffre4.Text = chiffre3g
                    End If
                    carte.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        carte.chiffre3.Text = chiffre3g
                        carte.chiffre4.Text = chiffre1d
                    Else
                        carte.chiffre3.Text = chiffre1d
                        carte.chiffre4.Text = chiffre3g
                    End If
                    carte.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        carte.chiffre3.Text = chiffre3g
                        carte.chiffre4.Text = chiffre1d
                    Else
                        carte.chiffre3.Text = chiffre1d
                        carte.chiffre4.Text = chiffre3g
                    End If
                    carte.signe2.Text = ":"
                End If
            End If

            ' Row three is filled only when a lower neighbour was found, pairing its top-edge
            ' number with this piece's bottom-edge value (5).
            If trh1 = 1 Then

                If operation = 1 Then


                    carte.chiffre5.Text = chiffre4h
                    carte.chiffre6.Text = chiffre1b
                    carte.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        carte.chiffre5.Text = chiffre4h
                        carte.chiffre6.Text = chiffre1b
                    Else
                        carte.chiffre5.Text = chiffre1b
                        carte.chiffre6.Text = chiffre4h
                    End If
                    carte.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        carte.chiffre5.Text = chiffre4h
                        carte.chiffre6.Text = chiffre1b
                    Else
                        carte.chiffre5.Text = chiffre1b
                        carte.chiffre6.Text = chiffre4h
                    End If
                    carte.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        carte.chiffre5.Text = chiffre4h
                        carte.chiffre6.Text = chiffre1b
                    Else
                        carte.chiffre5.Text = chiffre1b
                        carte.chiffre6.Text = chiffre4h
                    End If
                    carte.signe3.Text = ":"
                End If
            End If

            ' A row without a neighbour shows "/" in both number boxes and in its result box, and
            ' the result box is disabled so only rows backed by a real edge can be answered.
            If trd1 = 0 Then

                carte.chiffre3.Text = "/"
                carte.chiffre4.Text = "/"
                carte.resultat2.Text = "/"
                carte.resultat2.Enabled = False

            End If

            ' The lower row is handled the same way when no piece was found below.
            If trh1 = 0 Then
                carte.chiffre5.Text = "/"
                carte.chiffre6.Text = "/"
                carte.resultat3.Text = "/"
                carte.resultat3.Enabled = False
            End If

            ' With neither extra row, the card holds only row one, so the total box is blanked and
            ' disabled too. With at least one extra row it stays editable.
            If trd1 = 0 And trh1 = 0 Then
                carte.total.Text = "/"
                carte.total.Enabled = False
            End If


            ' When chiffremultiple is 1, the two multiplier labels of each filled row get
            ' nombrechiffre followed by " x". Rows shown as "/" keep their m labels as calculseul
            ' set them.
            If chiffremultiple = 1 Then
                carte.m1.Text = nombrechiffre & " x"
                carte.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    carte.m3.Text = nombrechiffre & " x"
                    carte.m4.Text = nombrechiffre & " x"

                End If


                If trh1 = 1 Then
                    carte.m5.Text = nombrechiffre & " x"
                    carte.m6.Text = nombrechiffre & " x"

                End If


            End If

        End If
        '********************************************************************************************************************************
        'boucle pour chercher les triangles à gauche quand il n'y en a pas à droite 
        '********************************************************************************************************************************

        If trg1 = 0 Then
            ' Attempt 2 runs only when attempt 1 snapped nothing; any rejection has already left
            ' the handler. It looks for a placed even-numbered piece whose left edge this piece
            ' would touch from the left.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same fixed-piece and socle1 height filter as attempt 1 applies,
                            ' but only to this anchor search.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                ' Here the key ends in g, so couleur_triangle and chiffrage look
                                ' at the candidate's left edge.
                                couleur1 = ("coul" + Mid(triangle, 9, 12) + "g")
                                Call couleur_triangle()

                                ' The target slot is 30 pixels left of the candidate. Example: a
                                ' neighbour at Left 100, Top 200 and a drop at Left 65, Top 205
                                ' give 65 - 70 = -5 and 205 - 200 = 5, both within 10, so the
                                ' piece snaps to Left 70, Top 200.
                                If triangle51_3.Top - ctrl.Top <= 10 And triangle51_3.Top - ctrl.Top >= -10 And triangle51_3.Left - (ctrl.Left - 30) <= 10 And triangle51_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A left edge accepts every couleur from 1 to 4, as in attempt
                                    ' 1's right-hand search.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"

                                        Call chiffrage()
                                        ' chiffre2g is the anchor's left-edge number; on the card
                                        ' it meets this piece's right-edge value (1).
                                        chiffre2g = chiffreg

                                        triangle51_3.Top = ctrl.Top
                                        triangle51_3.Left = ctrl.Left - 30
                                        triangle51_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is form-level state; within this handler it is
                                        ' set only when attempt 2 snaps.
                                        gauche = 1
                                    Else
                                        ' A rejected couleur returns the piece to triangle51_2's
                                        ' position and stops before any card or counter update.
                                        triangle51_3.Top = triangle51_2.Top
                                        triangle51_3.Left = triangle51_2.Left
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next
            '********************************************************************************************************************************************* 
            'recherche des triangles à droites s'il n'y en pas à gauche
            '*********************************************************************************************************************************************
            If trg2 = 1 Then
                ' This follow-up runs only after attempt 2 snapped, looking beyond this piece's
                ' left side.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = ("coul" + Mid(triangle2, 9, 12) + "d")
                                    Call couleur_triangle()

                                    ' This is an exact grid test for a placed piece 30 pixels to
                                    ' the left at the same Top; its right edge (d) meets this
                                    ' piece's left edge.
                                    If triangle51_3.Left - 30 = ctrl2.Left And triangle51_3.Top = ctrl2.Top Then
                                        ' A right edge again accepts only couleur 1 or 4.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            Call chiffrage()
                                            ' chiffre3d carries that neighbour's right-edge number
                                            ' into row two, against chiffre1g.
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            ' This rejection also re-enables the piece, since
                                            ' attempt 2 disabled it when snapping.
                                            triangle51_3.Top = triangle51_2.Top
                                            triangle51_3.Left = triangle51_2.Left
                                            triangle51_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            '********************************************************************************************************************************************* 
            'recherche des triangles du haut
            '*********************************************************************************************************************************************

            If trg2 = 1 Then

                ' The lower-neighbour search is the same as in attempt 1: exactly 53 pixels below
                ' at the same Left, with couleur 3 or 4 on its top edge. Its result goes to
                ' chiffre4h and trh2.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = ("coul" + Mid(triangle3, 9, 12) + "h")
                                    Call couleur_triangle()

                                    If triangle51_3.Top + 53 = ctrl3.Top And triangle51_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"

                                            Call chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else
                                            triangle51_3.Top = triangle51_2.Top
                                            triangle51_3.Left = triangle51_2.Left
                                            triangle51_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' The odd-numbered overlap check is repeated for attempt 2, and it also runs when
            ' attempt 2 found no anchor.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                ' A match here undoes attempt 2's snap and leaves the handler
                                ' before the card is built.
                                If triangle51_3.Top = ctrl4.Top And triangle51_3.Left = ctrl4.Left And ctrl4.Name <> "triangle51_3" Then

                                    triangle51_3.Enabled = True
                                    triangle51_3.Top = triangle51_2.Top
                                    triangle51_3.Left = triangle51_2.Left
                                    triangle51_3.Enabled = True
                                    Exit Sub
                                End If
                            End If


                        End If
                    Next

                Next
            Next


            ' Attempt 2's card: row one pairs chiffre2g with chiffre1d, row two pairs chiffre3d
            ' with chiffre1g, and row three pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then


                Dim carte As New calculseul
                carte.Show()

                If operation = 1 Then

                    ' For addition the anchor's number is written first, as in attempt 1.
                    carte.chiffre1.Text = chiffre2g
                    carte.chiffre2.Text = chiffre1d
                    carte.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Greater-first order again: with chiffre2g = 2 and chiffre1d = 1 the row
                    ' reads 2 - 1.
                    If chiffre2g > chiffre1d Then
                        carte.chiffre1.Text = chiffre2g
                        carte.chiffre2.Text = chiffre1d
                    Else
                        carte.chiffre1.Text = chiffre1d
                        carte.chiffre2.Text = chiffre2g
                    End If
                    carte.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' A fresh coin flip is made for each multiplication row, so rows on one card
                    ' can have different orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        carte.chiffre1.Text = chiffre2g
                        carte.chiffre2.Text = chiffre1d
                    Else
                        carte.chiffre1.Text = chiffre1d
                        carte.chiffre2.Text = chiffre2g
                    End If
                    carte.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        carte.chiffre1.Text = chiffre2g
                        carte.chiffre2.Text = chiffre1d
                    Else
                        carte.chiffre1.Text = chiffre1d
                        carte.chiffre2.Text = chiffre2g
                    End If
                    carte.signe1.Text = ":"
                End If

                ' Row two appears only if a piece was found 30 pixels to the left after the snap.
                If trd2 = 1 Then

                    If operation = 1 Then

                        carte.chiffre3.Text = chiffre3d
                        carte.chiffre4.Text = chiffre1g
                        carte.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            carte.chiffre3.Text = chiffre3d
                            carte.chiffre4.Text = chiffre1g
                        Else
                            carte.chiffre3.Text = chiffre1g
                            carte.chiffre4.Text = chiffre3d
                        End If
                        carte.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            carte.chiffre3.Text = chiffre3d
                            carte.chiffre4.Text = chiffre1g
                        Else
                            carte.chiffre3.Text = chiffre1g
                            carte.chiffre4.Text = chiffre3d
                        End If
                        carte.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            carte.chiffre3.Text = chiffre3d
                            carte.chiffre4.Text = chiffre1g
                        Else
                            carte.chiffre3.Text = chiffre1g
                            carte.chiffre4.Text = chiffre3d
                        End If
                        carte.signe2.Text = ":"
                    End If
                End If


                ' Row three appears only if a piece was found 53 pixels below.
                If trh2 = 1 Then


                    If operation = 1 Then


                        carte.chiffre5.Text = chiffre4h
                        carte.chiffre6.Text = chiffre1b
                        carte.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            carte.chiffre5.Text = chiffre4h
                            carte.chiffre6.Text = chiffre1b
                        Else
                            carte.chiffre5.Text = chiffre1b
                            carte.chiffre6.Text = chiffre4h
                        End If
                        carte.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            carte.chiffre5.Text = chiffre4h
                            carte.chiffre6.Text = chiffre1b
                        Else
                            carte.chiffre5.Text = chiffre1b
                            carte.chiffre6.Text = chiffre4h
                        End If
                        carte.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            carte.chiffre5.Text = chiffre4h
                            carte.chiffre6.Text = chiffre1b
                        Else
                            carte.chiffre5.Text = chiffre1b
                            carte.chiffre6.Text = chiffre4h
                        End If
                        carte.signe3.Text = ":"
                    End If
                End If

                ' Rows without neighbours are blanked and their result boxes disabled, as on
                ' attempt 1's card.
                If trd2 = 0 Then

                    carte.chiffre3.Text = "/"
                    carte.chiffre4.Text = "/"
                    carte.resultat2.Text = "/"
                    carte.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    carte.chiffre5.Text = "/"
                    carte.chiffre6.Text = "/"
                    carte.resultat3.Text = "/"
                    carte.resultat3.Enabled = False
                End If

                ' With only row one filled, the total box is also closed.
                If trd2 = 0 And trh2 = 0 Then
                    carte.total.Text = "/"
                    carte.total.Enabled = False
                End If


                ' Multiplier labels are set only for rows that were filled.
                If chiffremultiple = 1 Then
                    carte.m1.Text = nombrechiffre & " x"
                    carte.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        carte.m3.Text = nombrechiffre & " x"
                        carte.m4.Text = nombrechiffre & " x"
                    End If


                    If trh2 = 1 Then
                        carte.m5.Text = nombrechiffre & " x"
                        carte.m6.Text = nombrechiffre & " x"
                    End If


                End If


            End If
        End If

        If trg1 = 0 And trg2 = 0 Then
            ' Attempt 3 runs only when neither side placement snapped. It looks for a placed piece
            ' below this one, with this piece ending up 53 pixels above it.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The socle1 height filter applies to this anchor as well.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = ("coul" + Mid(triangle, 9, 12) + "h")
                                Call couleur_triangle()

                                ' The + 53 moves the target to ctrl.Top - 53. Example: a neighbour
                                ' at Top 300, Left 120 and a drop at Top 250, Left 126 give 250 -
                                ' 300 + 53 = 3 and 6, both within 10, so the piece snaps to Top
                                ' 247, Left 120.
                                If triangle51_3.Top - ctrl.Top + 53 <= 10 And triangle51_3.Top - ctrl.Top + 53 >= -10 And triangle51_3.Left - ctrl.Left <= 10 And triangle51_3.Left - ctrl.Left >= -10 Then


                                    ' The anchor's top edge (h) accepts only couleur 3 or 4, like
                                    ' the lower-neighbour checks of the other attempts.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"

                                        Call chiffrage()
                                        ' chiffre2h is the anchor's top-edge number; row one pairs
                                        ' it with this piece's bottom-edge value (5).
                                        chiffre2h = chiffreh
                                        triangle51_3.Top = ctrl.Top - 53
                                        triangle51_3.Left = ctrl.Left
                                        triangle51_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A rejected couleur returns the piece to triangle51_2's
                                        ' position and stops the handler.
                                        triangle51_3.Top = triangle51_2.Top
                                        triangle51_3.Left = triangle51_2.Left
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next
            If trg3 = 1 Then
                ' After attempt 3 snaps, this first looks for a placed piece exactly 30 pixels to
                ' the left, checking its right edge (d) with couleur 1 or 4. The result goes to
                ' chiffre3d and trd3.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = ("coul" + Mid(triangle2, 9, 12) + "d")
                                    Call couleur_triangle()

                                    If triangle51_3.Left - 30 = ctrl2.Left And triangle51_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle51_3.Top = triangle51_2.Top
                                            triangle51_3.Left = triangle51_2.Left
                                            triangle51_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next
            End If

            If trg3 = 1 Then
                ' It then looks for a placed piece exactly 30 pixels to the right, checking its
                ' left edge (g) with any couleur from 1 to 4. This search also sets trd3 and
                ' stores chiffre3g.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = ("coul" + Mid(triangle3, 9, 12) + "g")
                                    Call couleur_triangle()

                                    If triangle51_3.Left + 30 = ctrl3.Left And triangle51_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then


                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            ' This rejection re-enables the piece, since attempt 3
                                            ' disabled it when snapping.
                                            triangle51_3.Top = triangle51_2.Top
                                            triangle51_3.Left = triangle51_2.Left
                                            triangle51_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next


                    Next

                Next

            End If

            ' The odd-numbered overlap check is repeated for attempt 3's final position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' Matching on an exact Top/Left works because a snapped piece
                                ' always sits on a grid slot.
                                If triangle51_3.Top = ctrl4.Top And triangle51_3.Left = ctrl4.Left And ctrl4.Name <> "triangle51_3" Then

                                    triangle51_3.Enabled = True
                                    triangle51_3.Top = triangle51_2.Top
                                    triangle51_3.Left = triangle51_2.Left
                                    triangle51_3.Enabled = True
                                    Exit Sub
                                End If
                            End If


                        End If
                    Next

                Next
            Next

            ' Attempt 3's card: row one pairs chiffre2h with chiffre1b, and row two pairs
            ' chiffre3d with chiffre1g.
            If trg3 = 1 Then

                Dim carte As New calculseul
                carte.Show()

                If operation = 1 Then

                    carte.chiffre1.Text = chiffre2h
                    carte.chiffre2.Text = chiffre1b
                    carte.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2h = 7 and chiffre1b = 5 the subtraction row reads 7 - 5; with 3
                    ' and 5 it reads 5 - 3.
                    If chiffre2h > chiffre1b Then
                        carte.chiffre1.Text = chiffre2h
                        carte.chiffre2.Text = chiffre1b
                    Else
                        carte.chiffre1.Text = chiffre1b
                        carte.chiffre2.Text = chiffre2h
                    End If
                    carte.signe1.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        carte.chiffre1.Text = chiffre2h
                        carte.chiffre2.Text = chiffre1b
                    Else
                        carte.chiffre1.Text = chiffre1b
                        carte.chiffre2.Text = chiffre2h
                    End If
                    carte.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        carte.chiffre1.Text = chiffre2h
                        carte.chiffre2.Text = chiffre1b
                    Else
                        carte.chiffre1.Text = chiffre1b
                        carte.chiffre2.Text = chiffre2h
                    End If
                    carte.signe1.Text = ":"
                End If

                ' Row two is filled when trd3 is 1, which either side search above can set.
                If trd3 = 1 Then

                    If operation = 1 Then

                        carte.chiffre3.Text = chiffre3d
                        carte.chiffre4.Text = chiffre1g
                        carte.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            carte.chiffre3.Text = chiffre3d
                            carte.chiffre4.Text = chiffre1g
                        Else
                            carte.chiffre3.Text = chiffre1g
                            carte.chiffre4.Text = chiffre3d
                        End If
                        carte.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            carte.chiffre3.Text = chiffre3d
                            carte.chiffre4.Text = chiffre1g
                        Else
                            carte.chiffre3.Text = chiffre1g
                            carte.chiffre4.Text = chiffre3d
                        End If
                        carte.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            carte.chiffre3.Text = chiffre3d
                            carte.chiffre4.Text = chiffre1g
                        Else
                            carte.chiffre3.Text = chiffre1g
                            carte.chiffre4.Text = chiffre3d
                        End If
                        carte.signe2.Text = ":"
                    End If
                End If

                ' Row three is filled when trh3 is 1.
                If trh3 = 1 Then

                    If operation = 1 Then


                        carte.chiffre5.Text = chiffre4h
                        carte.chiffre6.Text = chiffre1b
                        carte.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            carte.chiffre5.Text = chiffre4h
                            carte.chiffre6.Text = chiffre1b
                        Else
                            carte.chiffre5.Text = chiffre1b
                            carte.chiffre6.Text = chiffre4h
                        End If
                        carte.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            carte.chiffre5.Text = chiffre4h
                            carte.chiffre6.Text = chiffre1b
                        Else
                            carte.chiffre5.Text = chiffre1b
                            carte.chiffre6.Text = chiffre4h
                        End If
                        carte.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            carte.chiffre5.Text = chiffre4h
                            carte.chiffre6.Text = chiffre1b
                        Else
                            carte.chiffre5.Text = chiffre1b
                            carte.chiffre6.Text = chiffre4h
                        End If
                        carte.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked and disabled in the same way as on the other two cards.
                If trd3 = 0 Then

                    carte.chiffre3.Text = "/"
                    carte.chiffre4.Text = "/"
                    carte.resultat2.Text = "/"
                    carte.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    carte.chiffre5.Text = "/"
                    carte.chiffre6.Text = "/"
                    carte.resultat3.Text = "/"
                    carte.resultat3.Enabled = False
                End If

                ' A card holding only row one also closes its total box.
                If trd3 = 0 And trh3 = 0 Then
                    carte.total.Text = "/"
                    carte.total.Enabled = False
                End If


                ' Multiplier labels follow the same per-row rule as attempts 1 and 2.
                If chiffremultiple = 1 Then
                    carte.m1.Text = nombrechiffre & " x"
                    carte.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        carte.m3.Text = nombrechiffre & " x"
                        carte.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        carte.m5.Text = nombrechiffre & " x"
                        carte.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If


        End If
        ' Any snap in one of the three attempts counts one more placed piece. Rejected drops have
        ' already returned, so they never reach this step.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then


            compteurtriangle = compteurtriangle + 1
            ' compteurtriangle is form-level, and compteur shows its running value.
            compteur.Text = compteurtriangle

        End If

        ' If nothing snapped, the piece returns to triangle51_2's position. It was never disabled
        ' on this path, so Enabled needs no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle51_3.Top = triangle51_2.Top
            triangle51_3.Left = triangle51_2.Left
        End If

    End Sub
End Class
