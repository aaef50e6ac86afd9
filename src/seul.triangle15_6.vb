' Handles the release of the triangle piece triangle15_6 by fitting it against pieces already
' fixed on Panel1, then turning each matching pair of edges into one arithmetic row of a new
' calculseul window. The handler works only through shared form state: the edge flags trg/trd/trh,
' the edge values chiffre*, the lookups couleur_triangle and chiffrage, and the settings
' operation, chiffremultiple and nombrechiffre. Each of the three ways follows the same order. It
' places the piece with a tolerant match, checks its two other edges by exact position, rejects an
' overlap, and only then builds the window. A successful placement disables the piece, starts
' Timer2, sets valide to "1" and raises the count shown in compteur.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Drop handler for piece triangle15_6. The snap search below does not run after a right
    ''' release. Three ways are tried in turn: beside a placed piece on its left, beside one on its
    ''' right, then under one. The first way that fits is used. A colour mismatch or a taken spot
    ''' sends the piece back to the position of triangle15_1. That ends the handler before any
    ''' exercise window opens or the counter moves.
    ''' </summary>
    Private Sub triangle15_6_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle15_6.MouseUpEvent

        ' A right release swaps this piece for triangle15_1: this one is hidden, and triangle15_1
        ' is shown and raised above the other controls. No flag, window or counter is touched on
        ' this path.
        If e.button = 2 Then
            triangle15_6.Visible = False
            triangle15_1.Visible = True
            triangle15_1.BringToFront()
            Exit Sub
        End If


        ' Only a left release clears the shared _mouseDown flag. A release with any button other
        ' than the left or right one keeps the flag and still runs the snap search below.
        If e.button = 1 Then
            _mouseDown = False
        End If



        ' All nine edge flags are cleared on every release so that the results of an earlier drop
        ' cannot carry into this one. Each way owns one triple, trg/trd/trh with suffix 1, 2 or 3.
        ' Later tests compare these flags with both Nothing and 0, which relies on a cleared flag
        ' reading as zero.
        trg1 = Nothing
        trd1 = Nothing
        trh1 = Nothing
        trg2 = Nothing
        trd2 = Nothing
        trh2 = Nothing
        trg3 = Nothing
        trd3 = Nothing
        trh3 = Nothing

        ' These are the fixed edge values of this piece. chiffre1g is paired with a neighbour on
        ' the left, chiffre1d with a neighbour on the right, and chiffre1h with the piece directly
        ' above. Each exercise row combines one of them with the value read from the touching edge
        ' of a placed piece.
        chiffre1g = 4
        chiffre1d = 4
        chiffre1h = 5


        ' Way one builds every name triangleN_M, with N from 1 to 61 and M in 1, 3, 5, and finds
        ' it by a linear pass over Panel1.Controls. That is 183 names, each checked against every
        ' control. Only odd-suffixed pieces serve as anchors here; even-suffixed ones are used
        ' only in the overlap check further down.
        For a = 1 To 61
            For b = 1 To 5 Step 2


                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A control counts as placed only while it is disabled. The height test
                        ' allows snapping only for drops that end above socle1 by more than one
                        ' triangle height. For example, with socle1.Top 500 and a height of 50, a
                        ' Top of 449 qualifies and 450 does not.
                        If ctrl.Enabled = False And triangle15_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest of the name, so triangle7_5 gives coul7_5d and triangle15_3
                            ' gives coul15_3d. The trailing letter selects which edge of the
                            ' anchor is read.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The colour test below reads couleur, so it depends on
                            ' couleur_triangle having filled that field from the name just stored
                            ' in couleur1. The call comes before the position test, so it runs for
                            ' every placed anchor, whether in range or not.
                            couleur_triangle()

                            ' Accepts a drop within 10 pixels either way of the spot 30 pixels
                            ' right of the anchor, at the anchor's height. Example: an anchor at
                            ' Left 100, Top 200 and a drop at Left 136, Top 195 give 136 - 130 = 6
                            ' and 195 - 200 = -5. Both are inside the range, so the piece snaps to
                            ' Left 130, Top 200.
                            If (triangle15_6.Top - ctrl.Top <= 10) And (triangle15_6.Top - ctrl.Top >= -10) And (triangle15_6.Left - (ctrl.Left + 30) <= 10) And (triangle15_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' The anchor's right edge must carry colour code 1 or 4. Code 4 is
                                ' accepted by every edge test in this handler, while codes 1, 2
                                ' and 3 each suit only the d, g and b edges respectively.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage is called with the same coul name in chiffre, and
                                    ' its result is read from chiffred. The value is kept in
                                    ' chiffre2d for the first row of the exercise.
                                    chiffre2d = chiffred
                                    ' The position is set exactly rather than left within the
                                    ' tolerance, because the edge and overlap checks that follow
                                    ' compare coordinates with strict equality.
                                    triangle15_6.Top = ctrl.Top

                                    triangle15_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, using the same state
                                    ' test applied to every anchor; this is why the overlap check
                                    ' below must skip this piece by name. The scan continues after
                                    ' a snap, so any further anchor met in the same pass is
                                    ' measured against the new position.
                                    triangle15_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Only the position is reset on this exit. Unlike the exits in
                                    ' the edge checks below, Enabled is left as it is.
                                    triangle15_6.Top = triangle15_1.Top
                                    triangle15_6.Left = triangle15_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next



            Next
        Next

        ' This checks the second edge for way one. With the piece now fixed, it looks for a placed
        ' odd-suffixed piece exactly 30 pixels to its right on the same row. No tolerance is
        ' needed because the piece now sits exactly on the anchor's grid.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' The g suffix reads the left edge of the right-hand neighbour,
                                ' which touches this piece's right edge; that value is later
                                ' paired with chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()
                                If triangle15_6.Left + 30 = ctrl2.Left And triangle15_6.Top = ctrl2.Top Then
                                    ' That left edge needs colour code 2 or 4. Finding such a
                                    ' neighbour is optional: if none exists, trd1 stays cleared
                                    ' and the exercise shows only the rows that were found.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A mismatch here undoes the snap. The piece returns to
                                        ' triangle15_1's position and is enabled again, so it no
                                        ' longer counts as placed. trg1 keeps its value, but the
                                        ' exit comes before the window and the counter.
                                        triangle15_6.Top = triangle15_1.Top
                                        triangle15_6.Left = triangle15_1.Left
                                        triangle15_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next

                Next
            Next
        End If


        ' This checks the third edge for way one: a placed odd-suffixed piece at the same Left
        ' whose Top is exactly 53 pixels smaller, i.e. the piece directly above. A piece at Top
        ' 253 matches one at Top 200. That piece's b edge must carry code 3 or 4, and its value
        ' goes to chiffre4b, paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle15_6.Top - 53 = ctrl3.Top And triangle15_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1


                                    Else
                                        triangle15_6.Top = triangle15_1.Top
                                        triangle15_6.Left = triangle15_1.Left
                                        triangle15_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next

                Next
            Next
        End If

        ' This overlap check runs after way one whether it snapped or not. Any disabled
        ' even-suffixed piece at exactly the same Left and Top means the spot is taken. The name
        ' test is required because this piece is even-suffixed and, once snapped, is itself
        ' disabled at that very spot.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            If triangle15_6.Top = ctrl4.Top And triangle15_6.Left = ctrl4.Left And ctrl4.Name <> "triangle15_6" Then

                                ' Enabled is set both before and after the move, and either
                                ' assignment alone gives the same end state. The piece ends up
                                ' unplaced at triangle15_1's position.
                                triangle15_6.Enabled = True
                                triangle15_6.Top = triangle15_1.Top
                                triangle15_6.Left = triangle15_1.Left
                                triangle15_6.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next

            Next
        Next

        ' The exercise window is built only when way one snapped. Starting Timer2 and setting
        ' valide to "1" happen on each successful placement; ways two and three do the same with
        ' their own windows.
        If trg1 = 1 Then

            ' A new calculseul form is created for every placement and shown modeless. The handler
            ' therefore carries straight on and fills the form's fields after Show returns.
            Dim PROGRAMME As New calculseul()
            PROGRAMME.Show()
            Timer2.Enabled = True
            valide.Text = "1"


            ' operation picks the sign of every row: 1 is addition, 2 subtraction, 3
            ' multiplication and 4 division. Any other value leaves the row's operands and sign
            ' unset.
            If operation = 1 Then
                PROGRAMME.chiffre1.Text = chiffre2d
                PROGRAMME.chiffre2.Text = chiffre1g
                PROGRAMME.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the larger value goes first, so the written difference is never
                ' negative: chiffre2d 3 and chiffre1g 4 give 4 - 3. On a tie the Else branch puts
                ' chiffre1g first, which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    PROGRAMME.chiffre1.Text = chiffre2d
                    PROGRAMME.chiffre2.Text = chiffre1g

                Else
                    PROGRAMME.chiffre1.Text = chiffre1g
                    PROGRAMME.chiffre2.Text = chiffre2d

                End If
                PROGRAMME.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) yields 1 or 2 with equal odds, since Rnd lies in [0, 1) and
                ' the sum in [1, 3). For example, Rnd 0.7 gives Int(2.4) = 2, so the operands
                ' appear in swapped order. Randomize reseeds from the system timer on each call.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    PROGRAMME.chiffre1.Text = chiffre2d
                    PROGRAMME.chiffre2.Text = chiffre1g
                Else
                    PROGRAMME.chiffre1.Text = chiffre1g
                    PROGRAMME.chiffre2.Text = chiffre2d

                End If

                PROGRAMME.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division orders its operands like subtraction, larger first, so 3 and 4 are
                ' written as 4 : 3.
                If chiffre2d > chiffre1g Then
                    PROGRAMME.chiffre1.Text = chiffre2d
                    PROGRAMME.chiffre2.Text = chiffre1g

                Else
                    PROGRAMME.chiffre1.Text = chiffre1g
                    PROGRAMME.chiffre2.Text = chiffre2d

                End If
                PROGRAMME.signe1.Text = ":"
            End If

            ' The second row exists only when a right-hand neighbour was found. It pairs that
            ' neighbour's left-edge value chiffre3g with this piece's right edge chiffre1d, using
            ' the same ordering rules as the first row.
            If trd1 = 1 Then

                If operation = 1 Then
                    PROGRAMME.chiffre3.Text = chiffre3g
                    PROGRAMME.chiffre4.Text = chiffre1d
                    PROGRAMME.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        PROGRAMME.chiffre3.Text = chiffre3g
                        PROGRAMME.chiffre4.Text = chiffre1d

                    Else
                        PROGRAMME.chiffre3.Text = chiffre1d
                        PROGRAMME.chiffre4.Text = chiffre3g

                    End If
                    PROGRAMME.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        PROGRAMME.chiffre3.Text = chiffre3g
                        PROGRAMME.chiffre4.Text = chiffre1d

                    Else
                        PROGRAMME.chiffre3.Text = chiffre1d
                        PROGRAMME.chiffre4.Text = chiffre3g

                    End If
                    PROGRAMME.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        PROGRAMME.chiffre3.Text = chiffre3g
                        PROGRAMME.chiffre4.Text = chiffre1d

                    Else
                        PROGRAMME.chiffre3.Text = chiffre1d
                        PROGRAMME.chiffre4.Text = chiffre3g
                    End If
                    PROGRAMME.signe2.Text = ":"
                End If
            End If

            ' The third row uses the piece above, pairing its base value chiffre4b with chiffre1h
            ' under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    PROGRAMME.chiffre5.Text = chiffre4b
                    PROGRAMME.chiffre6.Text = chiffre1h
                    PROGRAMME.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        PROGRAMME.chiffre5.Text = chiffre4b
                        PROGRAMME.chiffre6.Text = chiffre1h

                    Else
                        PROGRAMME.chiffre5.Text = chiffre1h
                        PROGRAMME.chiffre6.Text = chiffre4b

                    End If
                    PROGRAMME.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        PROGRAMME.chiffre5.Text = chiffre4b
                        PROGRAMME.chiffre6.Text = chiffre1h

                    Else
                        PROGRAMME.chiffre5.Text = chiffre1h
                        PROGRAMME.chiffre6.Text = chiffre4b

                    End If
                    PROGRAMME.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        PROGRAMME.chiffre5.Text = chiffre4b
                        PROGRAMME.chiffre6.Text = chiffre1h

                    Else
                        PROGRAMME.chiffre5.Text = chiffre1h
                        PROGRAMME.chiffre6.Text = chiffre4b
                    End If
                    PROGRAMME.signe3.Text = ":"
                End If
            End If

            ' Rows with no neighbour are filled with "/" and their answer box is disabled, so only
            ' rows that have a partner can be answered. These tests compare with 0 even though the
            ' flags were cleared with Nothing.
            If trd1 = 0 Then
                PROGRAMME.chiffre3.Text = "/"
                PROGRAMME.chiffre4.Text = "/"
                PROGRAMME.resultat2.Text = "/"
                PROGRAMME.resultat2.Enabled = False
            End If

            If trh1 = 0 Then

                PROGRAMME.chiffre5.Text = "/"
                PROGRAMME.chiffre6.Text = "/"
                PROGRAMME.resultat3.Text = "/"
                PROGRAMME.resultat3.Enabled = False


            End If

            ' When only the first row is in use, the total box is also blanked and disabled. It
            ' stays open only when at least one extra row was found.
            If trd1 = 0 And trh1 = 0 Then

                PROGRAMME.total.Text = "/"
                PROGRAMME.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each operand label of a row in use gets the prefix
            ' nombrechiffre followed by " x"; for example, nombrechiffre 10 makes a label read "10
            ' x". m1 and m2 are always set because the first row exists whenever a window is
            ' built.
            If chiffremultiple = 1 Then
                PROGRAMME.m1.Text = nombrechiffre & " x"
                PROGRAMME.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    PROGRAMME.m3.Text = nombrechiffre & " x"
                    PROGRAMME.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    PROGRAMME.m5.Text = nombrechiffre & " x"
                    PROGRAMME.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Way two runs only if way one did not snap. It scans the same odd-suffixed anchors, this
        ' time for a drop about 30 pixels to the left of one, and pairs the anchor's left edge g
        ' with this piece's right edge.
        If trg1 = Nothing Then
            For a = 1 To 61
                For b = 1 To 5 Step 2


                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And triangle15_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The tolerance mirrors way one with the offset reversed. An
                                ' anchor at Left 100, Top 200 and a drop at Left 65, Top 208 give
                                ' 65 - 70 = -5 and 8, so the piece snaps to Left 70, Top 200.
                                If (triangle15_6.Top - ctrl.Top <= 10) And (triangle15_6.Top - ctrl.Top >= -10) And (triangle15_6.Left - (ctrl.Left - 30) <= 10) And (triangle15_6.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's left-edge value goes to chiffre2g and is
                                        ' paired with chiffre1d in the first row of this way's
                                        ' window.
                                        chiffre2g = chiffreg
                                        triangle15_6.Top = ctrl.Top
                                        triangle15_6.Left = ctrl.Left - 30
                                        triangle15_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this way and is not cleared
                                        ' at the start of the handler, so the value persists into
                                        ' later releases.
                                        gauche = 1
                                    Else
                                        triangle15_6.Top = triangle15_1.Top
                                        triangle15_6.Left = triangle15_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next



                Next
            Next

            ' With the piece fixed to the left of its anchor, the other side is checked next: a
            ' placed piece exactly 30 pixels further left on the same row. That piece's right edge
            ' d must carry code 1 or 4, and its value chiffre3d is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    If (triangle15_6.Left - 30) = ctrl2.Left And triangle15_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle15_6.Top = triangle15_1.Top
                                            triangle15_6.Left = triangle15_1.Left
                                            triangle15_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next

                    Next
                Next
            End If

            ' This repeats way one's check of the piece above, recorded in trh2. Sharing chiffre4b
            ' between ways one and two is harmless, because only one way can reach its window on a
            ' given release.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle15_6.Top - 53 = ctrl3.Top And triangle15_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1


                                        Else
                                            triangle15_6.Top = triangle15_1.Top
                                            triangle15_6.Left = triangle15_1.Left
                                            triangle15_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next

                    Next
                Next
            End If

            ' This repeats the overlap check for way two, excluding this piece by name for the
            ' same reason. A taken spot returns the piece unplaced.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then
                                If triangle15_6.Top = ctrl4.Top And triangle15_6.Left = ctrl4.Left And ctrl4.Name <> "triangle15_6" Then

                                    triangle15_6.Enabled = True
                                    triangle15_6.Top = triangle15_1.Top
                                    triangle15_6.Left = triangle15_1.Left
                                    triangle15_6.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next

                Next
            Next


            ' Way two's window mirrors way one's with the sides swapped: row one is chiffre2g
            ' against chiffre1d, row two chiffre3d against chiffre1g, and row three chiffre4b
            ' against chiffre1h.
            If trg2 = 1 Then

                Dim PROGRAMME As New calculseul()
                PROGRAMME.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then
                    PROGRAMME.chiffre1.Text = chiffre2g
                    PROGRAMME.chiffre2.Text = chiffre1d
                    PROGRAMME.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        PROGRAMME.chiffre1.Text = chiffre2g
                        PROGRAMME.chiffre2.Text = chiffre1d

                    Else
                        PROGRAMME.chiffre1.Text = chiffre1d
                        PROGRAMME.chiffre2.Text = chiffre2g

                    End If
                    PROGRAMME.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        PROGRAMME.chiffre1.Text = chiffre2g
                        PROGRAMME.chiffre2.Text = chiffre1d

                    Else
                        PROGRAMME.chiffre1.Text = chiffre1d
                        PROGRAMME.chiffre2.Text = chiffre2g

                    End If


                    PROGRAMME.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        PROGRAMME.chiffre1.Text = chiffre2g
                        PROGRAMME.chiffre2.Text = chiffre1d

                    Else
                        PROGRAMME.chiffre1.Text = chiffre1d
                        PROGRAMME.chiffre2.Text = chiffre2g

                    End If

                    PROGRAMME.signe1.Text = ":"
                End If


                ' Row two here depends on trd2, the left-hand neighbour found after snapping.
                If trd2 = 1 Then

                    If operation = 1 Then
                        PROGRAMME.chiffre3.Text = chiffre3d
                        PROGRAMME.chiffre4.Text = chiffre1g
                        PROGRAMME.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            PROGRAMME.chiffre3.Text = chiffre3d
                            PROGRAMME.chiffre4.Text = chiffre1g

                        Else
                            PROGRAMME.chiffre3.Text = chiffre1g
                            PROGRAMME.chiffre4.Text = chiffre3d

                        End If

                        PROGRAMME.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            PROGRAMME.chiffre3.Text = chiffre3d
                            PROGRAMME.chiffre4.Text = chiffre1g

                        Else
                            PROGRAMME.chiffre3.Text = chiffre1g
                            PROGRAMME.chiffre4.Text = chiffre3d

                        End If


                        PROGRAMME.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            PROGRAMME.chiffre3.Text = chiffre3d
                            PROGRAMME.chiffre4.Text = chiffre1g

                        Else
                            PROGRAMME.chiffre3.Text = chiffre1g
                            PROGRAMME.chiffre4.Text = chiffre3d

                        End If


                        PROGRAMME.signe2.Text = ":"
                    End If

                End If

                If trh2 = 1 Then

                    If operation = 1 Then
                        PROGRAMME.chiffre5.Text = chiffre4b
                        PROGRAMME.chiffre6.Text = chiffre1h
                        PROGRAMME.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            PROGRAMME.chiffre5.Text = chiffre4b
                            PROGRAMME.chiffre6.Text = chiffre1h

                        Else
                            PROGRAMME.chiffre5.Text = chiffre1h
                            PROGRAMME.chiffre6.Text = chiffre4b

                        End If

                        PROGRAMME.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            PROGRAMME.chiffre5.Text = chiffre4b
                            PROGRAMME.chiffre6.Text = chiffre1h

                        Else
                            PROGRAMME.chiffre5.Text = chiffre1h
                            PROGRAMME.chiffre6.Text = chiffre4b

                        End If


                        PROGRAMME.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            PROGRAMME.chiffre5.Text = chiffre4b
                            PROGRAMME.chiffre6.Text = chiffre1h

                        Else
                            PROGRAMME.chiffre5.Text = chiffre1h
                            PROGRAMME.chiffre6.Text = chiffre4b

                        End If

                        PROGRAMME.signe3.Text = ":"

                    End If

                End If

                ' Unused rows are blanked and disabled exactly as in way one.
                If trd2 = 0 Then

                    PROGRAMME.chiffre3.Text = "/"
                    PROGRAMME.chiffre4.Text = "/"
                    PROGRAMME.resultat2.Text = "/"
                    PROGRAMME.resultat2.Enabled = False

                End If

                If trh2 = 0 Then

                    PROGRAMME.chiffre5.Text = "/"
                    PROGRAMME.chiffre6.Text = "/"
                    PROGRAMME.resultat3.Text = "/"
                    PROGRAMME.resultat3.Enabled = False

                End If


                If trd2 = 0 And trh2 = 0 Then


                    PROGRAMME.total.Text = "/"
                    PROGRAMME.total.Enabled = False

                End If

                ' Multiplier prefixes follow the same rule as in way one, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then

                    PROGRAMME.m1.Text = nombrechiffre & " x"
                    PROGRAMME.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        PROGRAMME.m3.Text = nombrechiffre & " x"
                        PROGRAMME.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        PROGRAMME.m5.Text = nombrechiffre & " x"
                        PROGRAMME.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Way three runs only when neither side snap happened. It hangs the piece below an anchor,
        ' pairing the anchor's base edge b with this piece's chiffre1h.
        If trg1 = Nothing And trg2 = Nothing Then
            For a = 1 To 61
                For b = 1 To 5 Step 2


                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle15_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()


                                ' Accepts a drop within 10 pixels of the spot 53 pixels below the
                                ' anchor. An anchor at Top 100, Left 40 and a drop at Top 160,
                                ' Left 35 give 160 - 100 - 53 = 7 and -5, so the piece snaps to
                                ' Top 153, Left 40.
                                If (triangle15_6.Top - ctrl.Top - 53 <= 10) And (triangle15_6.Top - ctrl.Top - 53 >= -10) And (triangle15_6.Left - ctrl.Left <= 10) And (triangle15_6.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle15_6.Top = ctrl.Top + 53

                                        triangle15_6.Left = ctrl.Left
                                        triangle15_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle15_6.Top = triangle15_1.Top
                                        triangle15_6.Left = triangle15_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next



                Next
            Next

            ' With the piece under its anchor, both sides are still checked by exact position. The
            ' first is a placed piece 30 pixels to the left, whose right edge d (code 1 or 4)
            ' gives chiffre3d for row two.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle15_6.Left - 30) = ctrl2.Left And triangle15_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle15_6.Top = triangle15_1.Top
                                            triangle15_6.Left = triangle15_1.Left
                                            triangle15_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If


                            End If
                        Next

                    Next
                Next
            End If

            ' The second is a placed piece 30 pixels to the right, whose left edge g (code 2 or 4)
            ' gives chiffre4g. In this way row three is therefore a side pairing with chiffre1d,
            ' not a vertical one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()
                                    If triangle15_6.Left + 30 = ctrl3.Left And triangle15_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle15_6.Top = triangle15_1.Top
                                            triangle15_6.Left = triangle15_1.Left
                                            triangle15_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If


                            End If
                        Next

                    Next
                Next
            End If

            ' This overlap check for way three is identical to the two above.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then
                                If triangle15_6.Top = ctrl4.Top And triangle15_6.Left = ctrl4.Left And ctrl4.Name <> "triangle15_6" Then

                                    triangle15_6.Enabled = True
                                    triangle15_6.Top = triangle15_1.Top
                                    triangle15_6.Left = triangle15_1.Left
                                    triangle15_6.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next

                Next
            Next
            ' Way three's window has row one as chiffre2b against chiffre1h, row two as chiffre3d
            ' against chiffre1g, and row three as chiffre4g against chiffre1d.
            If trg3 = 1 Then

                Dim PROGRAMME2 As New calculseul()
                PROGRAMME2.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then
                    PROGRAMME2.chiffre1.Text = chiffre2b
                    PROGRAMME2.chiffre2.Text = chiffre1h
                    PROGRAMME2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        PROGRAMME2.chiffre1.Text = chiffre2b
                        PROGRAMME2.chiffre2.Text = chiffre1h

                    Else
                        PROGRAMME2.chiffre1.Text = chiffre1h
                        PROGRAMME2.chiffre2.Text = chiffre2b

                    End If
                    PROGRAMME2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        PROGRAMME2.chiffre1.Text = chiffre2b
                        PROGRAMME2.chiffre2.Text = chiffre1h

                    Else
                        PROGRAMME2.chiffre1.Text = chiffre1h
                        PROGRAMME2.chiffre2.Text = chiffre2b

                    End If

                    PROGRAMME2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        PROGRAMME2.chiffre1.Text = chiffre2b
                        PROGRAMME2.chiffre2.Text = chiffre1h

                    Else
                        PROGRAMME2.chiffre1.Text = chiffre1h
                        PROGRAMME2.chiffre2.Text = chiffre2b

                    End If
                    PROGRAMME2.signe1.Text = ":"

                End If


                If trd3 = 1 Then


                    If operation = 1 Then
                        PROGRAMME2.chiffre3.Text = chiffre3d
                        PROGRAMME2.chiffre4.Text = chiffre1g
                        PROGRAMME2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            PROGRAMME2.chiffre3.Text = chiffre3d
                            PROGRAMME2.chiffre4.Text = chiffre1g

                        Else
                            PROGRAMME2.chiffre3.Text = chiffre1g
                            PROGRAMME2.chiffre4.Text = chiffre3d

                        End If
                        PROGRAMME2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            PROGRAMME2.chiffre3.Text = chiffre3d
                            PROGRAMME2.chiffre4.Text = chiffre1g

                        Else
                            PROGRAMME2.chiffre3.Text = chiffre1g
                            PROGRAMME2.chiffre4.Text = chiffre3d

                        End If
                        PROGRAMME2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            PROGRAMME2.chiffre3.Text = chiffre3d
                            PROGRAMME2.chiffre4.Text = chiffre1g

                        Else
                            PROGRAMME2.chiffre3.Text = chiffre1g
                            PROGRAMME2.chiffre4.Text = chiffre3d

                        End If
                        PROGRAMME2.signe2.Text = ":"
                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then
                        PROGRAMME2.chiffre5.Text = chiffre4g
                        PROGRAMME2.chiffre6.Text = chiffre1d
                        PROGRAMME2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            PROGRAMME2.chiffre5.Text = chiffre4g
                            PROGRAMME2.chiffre6.Text = chiffre1d

                        Else
                            PROGRAMME2.chiffre5.Text = chiffre1d
                            PROGRAMME2.chiffre6.Text = chiffre4g

                        End If

                        PROGRAMME2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            PROGRAMME2.chiffre5.Text = chiffre4g
                            PROGRAMME2.chiffre6.Text = chiffre1d

                        Else
                            PROGRAMME2.chiffre5.Text = chiffre1d
                            PROGRAMME2.chiffre6.Text = chiffre4g

                        End If

                        PROGRAMME2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            PROGRAMME2.chiffre5.Text = chiffre4g
                            PROGRAMME2.chiffre6.Text = chiffre1d

                        Else
                            PROGRAMME2.chiffre5.Text = chiffre1d
                            PROGRAMME2.chiffre6.Text = chiffre4g

                        End If
                        PROGRAMME2.signe3.Text = ":"
                    End If
                End If

                ' Unused rows are blanked and disabled as in the other ways, keyed on trd3 and
                ' trh3.
                If trd3 = 0 Then

                    PROGRAMME2.chiffre3.Text = "/"
                    PROGRAMME2.chiffre4.Text = "/"
                    PROGRAMME2.resultat2.Text = "/"
                    PROGRAMME2.resultat2.Enabled = False
                End If

                If trh3 = 0 Then

                    PROGRAMME2.chiffre5.Text = "/"
                    PROGRAMME2.chiffre6.Text = "/"
                    PROGRAMME2.resultat3.Text = "/"
                    PROGRAMME2.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then

                    PROGRAMME2.total.Text = "/"
                    PROGRAMME2.total.Enabled = False

                End If

                If chiffremultiple = 1 Then
                    PROGRAMME2.m1.Text = nombrechiffre & " x"
                    PROGRAMME2.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        PROGRAMME2.m3.Text = nombrechiffre & " x"
                        PROGRAMME2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        PROGRAMME2.m5.Text = nombrechiffre & " x"
                        PROGRAMME2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If


        End If
        ' All three way flags are clear here only when no anchor lay within range for any way, for
        ' example a drop too close to socle1. Colour mismatches never reach this point because
        ' they exit earlier. The piece goes back to triangle15_1's position.
        If trg1 = Nothing And trg2 = Nothing And trg3 = Nothing Then
            triangle15_6.Top = triangle15_1.Top
            triangle15_6.Left = triangle15_1.Left
        End If

        ' Each successful placement adds exactly one to compteurtriangle, whichever way snapped,
        ' and the label compteur shows the new count. Every rejection above exits before this
        ' point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub

End Class
