' Handles a mouse release on the triangle17_2 puzzle piece: it tries to snap the piece against
' pieces already fixed on Panel1, then opens a calculseul form filled with the arithmetic pairs
' formed where its sides meet its neighbours. Three placements are tried in order, each only when
' the one before did not snap: to the right of a fixed piece, to its left, then below it. Each
' snap then looks for a second and a third fixed neighbour at exact offsets. Colour and number
' lookups pass through shared fields: couleur1 is set before couleur_triangle and couleur is read
' after it, and chiffre is set before chiffrage and chiffred, chiffreg or chiffreb is read after
' it. A colour mismatch or an overlap sends the piece back to triangle17_1's position and exits,
' while a successful snap increments the on-screen counter.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle17_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle17_2.MouseUpEvent

        ' Button 2 is the right button: it swaps this piece for triangle17_3 on screen. The checks
        ' below do not run on triangle17_2.
        If e.button = 2 Then
            triangle17_2.Visible = False
            triangle17_3.Visible = True
            triangle17_3.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown, but any button other than 2 still runs all of the
        ' placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags must start at 0 on every release. Later blocks branch on trg1, trg2 and
        ' trg3 to pick which placement to try, and on the trd and trh flags to decide which rows
        ' of the calculseul form are filled and which are blanked with "/".
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the three numbers this piece carries itself. Each one is the fixed partner of
        ' the neighbour value that touches the matching side; for example, chiffre1g = 2 is paired
        ' with chiffre2d in the first placement.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1h = 4

        ' 20 * 3 + 1 is 61 and the inner loop yields suffixes 1, 3 and 5, so this visits 183
        ' names, triangle1_1 through triangle61_5, with odd suffixes only. Each name is matched by
        ' walking every control of Panel1, so a name with no control behind it is simply skipped.
        For a = 1 To 20 * 3 + 1

            For b = 1 To 2 * 2 + 1 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In (Panel1.Controls)

                    If ctrl.Name = triangle Then

                        ' A disabled control counts as already fixed, since every snap below sets
                        ' Enabled to False. Snapping is allowed only while this piece's Top is
                        ' above socle1.Top minus triangle1_1.Height; for example, with socle1.Top
                        ' = 500 and a height of 53, a Top of 447 or more never snaps here.
                        If ctrl.Enabled = False And triangle17_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle5_3 gives "coul5_3d". couleur_triangle is called for every
                            ' fixed candidate before the distance test, but couleur is only acted
                            ' on when that test passes.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            Call couleur_triangle()

                            ' The drop counts as touching ctrl's side when it lies within 10
                            ' pixels, both ways, of the point 30 to the right of ctrl. With ctrl
                            ' at Left 100, Top 200, a drop at Left 135, Top 195 gives differences
                            ' of 5 and -5 and is accepted, while Left 141 is rejected.
                            If (triangle17_2.Top - ctrl.Top <= 10) And (triangle17_2.Top - ctrl.Top >= -10) And (triangle17_2.Left - (ctrl.Left + 30) <= 10) And (triangle17_2.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only couleur 1 or 4 accepts a snap on this side. Any other value
                                ' ends the whole release with the piece sent back to
                                ' triangle17_1's spot.
                                If couleur = 1 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffre gets the same name as couleur1, chiffrage is called,
                                    ' and chiffred is read straight after. The assignment, the
                                    ' call and the read must stay in this order because they
                                    ' communicate only through shared fields.
                                    Call chiffrage()

                                    chiffre2d = chiffred

                                    ' The piece is moved to the exact offset rather than left
                                    ' where it was dropped, which is what lets the neighbour
                                    ' searches below use strict equality. Setting Enabled to False
                                    ' makes later scans treat it like any other fixed piece.
                                    triangle17_2.Top = ctrl.Top
                                    triangle17_2.Left = ctrl.Left + 30
                                    triangle17_2.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Reverting to triangle17_1's coordinates puts the piece back
                                    ' at its start. Exit Sub skips every remaining check, so no
                                    ' form opens and the counter is not incremented.
                                    triangle17_2.Top = triangle17_1.Top
                                    triangle17_2.Left = triangle17_1.Left
                                    Exit Sub
                                End If


                            End If

                        End If

                    End If

                Next

            Next

        Next

        If trg1 = 1 Then

            ' Second neighbour search for the right-side snap. It looks for a fixed odd-suffix
            ' piece whose Left is exactly 30 more than this piece's snapped Left and whose Top is
            ' equal, so any drift from the snapped coordinates would miss it.
            For c = 1 To 20 * 3 + 1

                For d = 1 To 2 * 2 + 1 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In (Panel1.Controls)

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' The suffix switches to "g" because the neighbour touches with
                                ' its other side. That side must report couleur 3 or 4, and its
                                ' number is kept in chiffre3g for the second row of the form.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                Call couleur_triangle()

                                If triangle17_2.Left + 30 = ctrl2.Left And triangle17_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        Call chiffrage()

                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' Unlike the failure path of the first snap, this one also
                                        ' re-enables the piece, because the snap above had already
                                        ' disabled it and it must become movable again.
                                        triangle17_2.Top = triangle17_1.Top
                                        triangle17_2.Left = triangle17_1.Left
                                        triangle17_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        If trg1 = 1 Then

            ' Third neighbour search: a fixed piece exactly 53 pixels above, at the same Left,
            ' tested on its "b" side. couleur 2 or 4 fills chiffre4b and sets trh1, which enables
            ' the third row of the form.
            For f = 1 To 20 * 3 + 1

                For g = 1 To 2 * 2 + 1 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In (Panel1.Controls)

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                Call couleur_triangle()

                                If triangle17_2.Top - 53 = ctrl3.Top And triangle17_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        Call chiffrage()

                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        triangle17_2.Top = triangle17_1.Top
                                        triangle17_2.Left = triangle17_1.Left
                                        triangle17_2.Enabled = True

                                        Exit Sub

                                    End If
                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' Overlap check over the even-suffix names triangle1_2 through triangle61_6. It runs
        ' whether or not the first placement snapped. A fixed piece at exactly this piece's Top
        ' and Left sends it back to triangle17_1's spot and ends the handler before any form is
        ' shown.
        For h = 1 To 20 * 3 + 1

            For i = 2 To 2 * 2 + 2 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In (Panel1.Controls)

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then


                            ' The name test is needed because triangle17_2 belongs to this
                            ' even-suffix set itself, and once snapped and disabled it would
                            ' always match its own position.
                            If triangle17_2.Top = ctrl4.Top And triangle17_2.Left = ctrl4.Left And ctrl4.Name <> "triangle17_2" Then

                                triangle17_2.Enabled = True

                                triangle17_2.Top = triangle17_1.Top
                                triangle17_2.Left = triangle17_1.Left
                                triangle17_2.Enabled = True

                                Exit Sub


                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' Each successful snap creates and shows a new calculseul instance; nothing in this
        ' handler closes or reuses an earlier one.
        If trg1 = 1 Then

            Dim calculseul1 As New calculseul
            calculseul1.Show()

            ' operation selects the exercise. Operation 1 writes the neighbour's number and then
            ' the piece's. Operations 2 and 4 write the larger value first: chiffre2d = 3 with
            ' chiffre1g = 2 gives "3 - 2", and equal values take the Else branch, which yields the
            ' same pair. Operation 3 uses a random order. Any other value leaves chiffre1,
            ' chiffre2 and signe1 untouched.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"


            ElseIf operation = 2 Then

                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = "-"

            ElseIf operation = 3 Then

                Call Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int gives 1 or 2 with about equal chance. The Randomize call before
                ' it reseeds the generator from the system timer.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = "x"

            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = ":"

            End If

            ' The second row pairs the side neighbour's chiffre3g with this piece's chiffre1d = 5.
            ' It is filled only when that neighbour was found; otherwise the block further down
            ' blanks it.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If

                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If

                    calculseul1.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If

                    calculseul1.signe2.Text = ":"

                End If
            End If

            ' The third row pairs chiffre4b, taken from the piece above, with this piece's
            ' chiffre1h = 4, using the same ordering rules per operation as the first row.
            If trh1 = 1 Then

                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If

                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If

                    calculseul1.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If

                    calculseul1.signe3.Text = ":"

                End If
            End If

            ' A missing neighbour turns its row into "/" placeholders and disables that row's
            ' result field.
            If trd1 = 0 Then

                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False


            End If
            If trh1 = 0 Then

                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False

            End If
            ' With neither extra neighbour present, only the first row remains, so the total field
            ' is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then

                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False

            End If
            ' When chiffremultiple is 1, m1 and m2 always get nombrechiffre followed by " x", and
            ' m3 to m6 get it only for rows that were filled. For example, nombrechiffre = 10
            ' gives "10 x".
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second placement, tried only when the first did not snap. The piece is matched 30 pixels
        ' to the left of a fixed piece, so every offset, suffix and colour pair mirrors the first
        ' block.
        If trg1 = 0 Then

            For a = 1 To 20 * 3 + 1

                For b = 1 To 2 * 2 + 1 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In (Panel1.Controls)

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle17_2.Top < socle1.Top - triangle1_1.Height Then

                                ' The candidate side here is "g" and must report couleur 3 or 4,
                                ' the reverse of the first block. Its number goes to chiffre2g for
                                ' the first row.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                Call couleur_triangle()

                                ' Example: ctrl at Left 100, Top 200 accepts drops with Left from
                                ' 60 to 80 and Top from 190 to 210, then snaps the piece to Left
                                ' 70, Top 200.
                                If (triangle17_2.Top - ctrl.Top <= 10) And (triangle17_2.Top - ctrl.Top >= -10) And (triangle17_2.Left - (ctrl.Left - 30) <= 10) And (triangle17_2.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        Call chiffrage()

                                        chiffre2g = chiffreg

                                        triangle17_2.Top = ctrl.Top
                                        triangle17_2.Left = ctrl.Left - 30
                                        triangle17_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        triangle17_2.Top = triangle17_1.Top
                                        triangle17_2.Left = triangle17_1.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next


            If trg2 = 1 Then

                ' The second neighbour of a left-side snap sits exactly 30 pixels further left, at
                ' the same Top, and must report couleur 1 or 4 on its "d" side. Its number becomes
                ' chiffre3d.
                For c = 1 To 20 * 3 + 1

                    For d = 1 To 2 * 2 + 1 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In (Panel1.Controls)

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    If triangle17_2.Left - 30 = ctrl2.Left And triangle17_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle17_2.Top = triangle17_1.Top
                                            triangle17_2.Left = triangle17_1.Left
                                            triangle17_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            If trg2 = 1 Then

                ' The piece above is searched exactly as in the first placement, 53 pixels up at
                ' the same Left, and again writes chiffre4b. The third row therefore uses the same
                ' pair whichever side snapped.
                For f = 1 To 20 * 3 + 1

                    For g = 1 To 2 * 2 + 1 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In (Panel1.Controls)

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    Call couleur_triangle()

                                    If triangle17_2.Top - 53 = ctrl3.Top And triangle17_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                            Call chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle17_2.Top = triangle17_1.Top
                                            triangle17_2.Left = triangle17_1.Left
                                            triangle17_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' The overlap check is repeated because the piece may have moved in the left-side snap
            ' after the first check had already run.
            For h = 1 To 20 * 3 + 1

                For i = 2 To 2 * 2 + 2 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In (Panel1.Controls)

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle17_2.Top = ctrl4.Top And triangle17_2.Left = ctrl4.Left And ctrl4.Name <> "triangle17_2" Then

                                    triangle17_2.Enabled = True

                                    triangle17_2.Top = triangle17_1.Top
                                    triangle17_2.Left = triangle17_1.Left
                                    triangle17_2.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' The form for a left-side snap pairs chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4b with chiffre1h. The sides are swapped compared with the
            ' first form, while the ordering and "/" rules stay the same.
            If trg2 = 1 Then

                Dim calculseul2 As New calculseul
                calculseul2.Show()

                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"


                ElseIf operation = 2 Then

                    ' Subtraction and division again put the larger value first; with chiffre2g =
                    ' 7 and chiffre1d = 5, operation 4 writes "7 : 5".
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If

                    calculseul2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Call Randomize()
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

                ' trd2 is set only by the search 30 pixels to the left, so this row appears only
                ' when the piece is wedged between two fixed pieces.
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

                        Call Randomize()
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

                        Call Randomize()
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

                ' Each calculseul instance is blanked independently, so a left-side snap with no
                ' extra neighbours shows only its first row and a disabled total.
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

        ' Third placement, tried only when neither side snap succeeded. The piece is matched
        ' directly below a fixed piece, 53 pixels lower at the same Left, using that piece's "b"
        ' side with couleur 2 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 20 * 3 + 1

                For b = 1 To 2 * 2 + 1 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In (Panel1.Controls)

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle17_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"


                                Call couleur_triangle()

                                ' Subtracting 53 before the ±10 test measures the drop against the
                                ' spot below ctrl. With ctrl at Top 200, Left 100, a drop at Top
                                ' 260, Left 95 gives 7 and -5 and snaps to Top 253, Left 100.
                                If (triangle17_2.Top - ctrl.Top - 53 <= 10) And (triangle17_2.Top - ctrl.Top - 53 >= -10) And (triangle17_2.Left - ctrl.Left <= 10) And (triangle17_2.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                        Call chiffrage()

                                        chiffre2b = chiffreb


                                        ' Snapping to exactly ctrl.Top + 53 keeps the vertical
                                        ' step used by the searches for the piece above, so the
                                        ' two placements agree on the grid.
                                        triangle17_2.Top = ctrl.Top + 53
                                        triangle17_2.Left = ctrl.Left
                                        triangle17_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle17_2.Top = triangle17_1.Top
                                        triangle17_2.Left = triangle17_1.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next


            If trg3 = 1 Then

                ' Now that the piece sits below, its side neighbours are searched at exactly 30
                ' pixels left ("d" side, couleur 1 or 4, stored in chiffre3d) and 30 pixels right
                ' ("g" side, couleur 3 or 4, stored in chiffre4g), at the same Top.
                For c = 1 To 20 * 3 + 1

                    For d = 1 To 2 * 2 + 1 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In (Panel1.Controls)

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"


                                    Call couleur_triangle()

                                    If triangle17_2.Left - 30 = ctrl2.Left And triangle17_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle17_2.Top = triangle17_1.Top
                                            triangle17_2.Left = triangle17_1.Left
                                            triangle17_2.Enabled = True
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

                For f = 1 To 20 * 3 + 1

                    For g = 1 To 2 * 2 + 1 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In (Panel1.Controls)

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    Call couleur_triangle()

                                    ' This right-hand search fills chiffre4g and trh3, so in this
                                    ' placement the third row of the form comes from a side
                                    ' neighbour rather than from a piece above.
                                    If triangle17_2.Left + 30 = ctrl3.Left And triangle17_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            Call chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            triangle17_2.Top = triangle17_1.Top
                                            triangle17_2.Left = triangle17_1.Left
                                            triangle17_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' Final overlap check for the below-snap. It runs only when both side placements
            ' failed.
            For h = 1 To 20 * 3 + 1

                For i = 2 To 2 * 2 + 2 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In (Panel1.Controls)

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle17_2.Top = ctrl4.Top And triangle17_2.Left = ctrl4.Left And ctrl4.Name <> "triangle17_2" Then

                                    triangle17_2.Enabled = True

                                    triangle17_2.Top = triangle17_1.Top
                                    triangle17_2.Left = triangle17_1.Left
                                    triangle17_2.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' The below-snap form pairs chiffre2b with chiffre1h in the first row, chiffre3d with
            ' chiffre1g in the second, and chiffre4g with chiffre1d in the third.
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

                    Call Randomize()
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

                        Call Randomize()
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

                        Call Randomize()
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

                ' trd3 and trh3 are independent, so either side row can be blanked alone; the
                ' total is blanked only when both are missing.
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

        ' No placement snapped, so the piece goes back to triangle17_1's position. Failures inside
        ' a placement exit earlier, so this line covers drops that landed near no fixed piece at
        ' all. Enabled is left unchanged here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle17_2.Top = triangle17_1.Top
            triangle17_2.Left = triangle17_1.Left
        End If

        ' Any path that reaches this point with one of the trg flags set has passed its colour
        ' checks and its overlap check, so compteurtriangle is incremented exactly once per
        ' successful release and copied into compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle += 1
            compteur.Text = compteurtriangle

        End If

    End Sub

End Class
