' Handles the mouse release on the triangle piece triangle48_2 inside Panel1. It tries to snap the
' piece next to a disabled triangle control, which this handler treats as already placed, just as
' it disables triangle48_2 once snapped. It then checks the colour code on each touching edge and,
' on success, opens a calculseul form with one arithmetic row per touching edge. Three placement
' passes run in a fixed order: neighbour on the left, then on the right, then above, and each
' later pass runs only if no earlier one snapped. Data moves through shared fields: couleur1 is
' set before couleur_triangle() and couleur is read after it; chiffre is set before chiffrage()
' and chiffred, chiffreg or chiffreb is read after it; the tr flags decide which rows of the form
' are filled. A rejected edge or an overlap sends the piece back to triangle48_1's position and
' ends the handler.
Partial Public Class seul
    Inherits System.Windows.Forms.Form


    Private Sub triangle48_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle48_2.MouseUpEvent

        ' Assigned only when one of the three passes snaps the piece, so each successful release
        ' opens a fresh calculseul form.
        Dim calcul As calculseul

        ' The right button swaps this piece for triangle48_3 and brings that one to the front. The
        ' rest of the handler does not run for triangle48_2.
        If e.button = 2 Then
            triangle48_2.Visible = False
            triangle48_3.Visible = True
            triangle48_3.BringToFront()
            Exit Sub
        End If


        ' The left button clears _mouseDown. A release with any button other than 1 or 2 leaves it
        ' unchanged but still runs all the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags are not declared in this handler, so they are cleared here to keep an
        ' earlier release's matches out of this one. trg1 to trg3 record which pass snapped the
        ' piece; the trd and trh flags record a second and third touching edge for that pass.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The piece's own three numbers. The checks below pair 4 with a neighbour on its left, 7
        ' with one on its right and 2 with one directly above, whichever pass finds them.
        chiffre1g = 4
        chiffre1d = 7
        chiffre1h = 2

        ' First pass: looks for a disabled odd-suffixed triangle (suffix 1, 3 or 5) that the piece
        ' was dropped just to the right of. Each of the 183 candidate names triggers a full scan
        ' of Panel1.Controls, so the cost grows with the number of controls.
        For a = 1 To 61

            For b = 1 To 5 Step 2

                ' Builds names such as "triangle12_3"; only a control with exactly that name is
                ' examined.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only disabled controls count as neighbours, and the piece's Top must be
                        ' less than socle1.Top minus triangle1_1.Height. A drop below that line
                        ' skips every candidate, leaves trg1 at 0 and falls through to the other
                        ' passes.
                        If Not ctrl.Enabled And triangle48_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight characters of "triangle", so
                            ' "triangle12_3" gives couleur1 = "coul12_3d". The length 12 only has
                            ' to cover the rest of the name.
                            couleur1 = "coul" + Mid(triangle, 9, 12) & "d"

                            ' couleur1 has to be set before this call, because couleur is tested
                            ' right after it to decide the match.
                            couleur_triangle()

                            ' Allows a ±10 pixel tolerance around the spot 30 pixels right of the
                            ' candidate. Example: a candidate at Left 100, Top 200 and a piece
                            ' dropped at Left 135, Top 205 give differences of 5 and 5, so it
                            ' matches and snaps to Left 130, Top 200.
                            If triangle48_2.Top - ctrl.Top <= 10 And triangle48_2.Top - ctrl.Top >= -10 And triangle48_2.Left - (ctrl.Left + 30) <= 10 And triangle48_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only colour codes 1 and 4 are accepted on this edge; any other
                                ' code rejects the drop at once.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffrage() is called right after this and its result is
                                    ' taken from chiffred, so chiffre has to be assigned first.
                                    chiffre = "coul" + Mid(triangle, 9, 12) & "d"

                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' Snapping puts the piece exactly on the 30-pixel offset,
                                    ' which the exact equality tests in the next two loops depend
                                    ' on.
                                    triangle48_2.Top = ctrl.Top
                                    triangle48_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same state the
                                    ' scans test on other triangles. This is why the later failure
                                    ' branches set Enabled back to True.
                                    triangle48_2.Enabled = False
                                    ' The loop keeps running after a match. Later candidates are
                                    ' compared against the new snapped position, and a second hit
                                    ' would move the piece again.
                                    trg1 = 1
                                Else
                                    ' Rejected colour: the piece goes back to triangle48_1's
                                    ' position. It has not been disabled yet, so Enabled is left
                                    ' alone, and neither the form nor the counter is touched.
                                    triangle48_2.Top = triangle48_1.Top
                                    triangle48_2.Left = triangle48_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Second edge of the first pass: a disabled odd-suffixed triangle exactly 30 pixels to the
        ' right at the same Top. No tolerance is used here because the piece already sits on its
        ' snapped position.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If Not ctrl2.Enabled Then

                                ' This edge reads the neighbour's "g" entry, where the first loop
                                ' read the "d" entry.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                If triangle48_2.Left + 30 = ctrl2.Left And triangle48_2.Top = ctrl2.Top Then

                                    ' Codes 3 and 4 are accepted on this side.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' Kept for row two of the calculseul form, where it is
                                        ' paired with the piece's 7.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here undoes the snap completely. The position
                                        ' goes back to triangle48_1 and Enabled is restored
                                        ' because the first loop disabled the piece. trg1 stays 1,
                                        ' but the exit skips the form and the counter.
                                        triangle48_2.Top = triangle48_1.Top
                                        triangle48_2.Left = triangle48_1.Left
                                        triangle48_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third edge of the first pass: a neighbour exactly 53 pixels higher at the same Left,
        ' read through its "b" entry.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()

                                If triangle48_2.Top - 53 = ctrl3.Top And triangle48_2.Left = ctrl3.Left Then

                                    ' Every code from 1 to 4 is accepted above the piece; any
                                    ' other value still rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds row three, where it is paired with the
                                        ' piece's 2.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' A mismatch above undoes the snap and re-enables the
                                        ' piece, as on the right side.
                                        triangle48_2.Top = triangle48_1.Top
                                        triangle48_2.Left = triangle48_1.Left
                                        triangle48_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check over the even suffixes 2, 4 and 6. If a disabled control already sits at
        ' exactly the same Top and Left, the piece returns to triangle48_1. This check runs
        ' whether or not the first pass snapped. triangle48_2 is itself in this set and is
        ' disabled after a snap, so its own name is excluded; otherwise it would always match
        ' itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If Not ctrl4.Enabled Then

                            If triangle48_2.Top = ctrl4.Top And triangle48_2.Left = ctrl4.Left And ctrl4.Name <> "triangle48_2" Then
                                triangle48_2.Enabled = True
                                triangle48_2.Top = triangle48_1.Top
                                triangle48_2.Left = triangle48_1.Left
                                triangle48_2.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next


        ' The first pass snapped, so the exercise form opens. Timer2 is started and valide is set
        ' to "1" before the rows are filled.
        If trg1 = 1 Then
            calcul = New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' Row one pairs the left neighbour's value with the piece's 4. Operation codes 1 to 4
            ' select "+", "-", "x" and ":"; any other value leaves the row's operands and sign
            ' untouched.
            If operation = 1 Then

                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g

                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction, whichever value compares greater goes first, and a tie puts the
                ' piece's value first. Example: chiffre2d 3 and chiffre1g 4 give 4 - 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) then gives only 1 or
                ' 2 because Rnd stays below 1. Rnd 0.3 gives Int(1.6) = 1, so the neighbour's
                ' value goes first; Rnd 0.7 gives Int(2.4) = 2, so the piece's value goes first.
                Randomize()
                mul = Int((2 - 1 + 1) * Rnd() + 1)

                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division uses the same ordering as subtraction, so the first operand never
                ' compares lower than the second.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = ":"

            End If


            ' Row two is filled only when the right neighbour was found. It pairs chiffre3g with
            ' the piece's 7 under the same operation rules as row one.
            If trd1 = 1 Then


                If operation = 1 Then

                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d

                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then

                    ' Same greater-first ordering as row one, applied to chiffre3g and 7.
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g

                    End If

                    calcul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g

                    End If

                    calcul.signe2.Text = ":"

                End If

            End If

            ' Row three pairs the neighbour above with the piece's 2 under the same rules.
            If trh1 = 1 Then


                If operation = 1 Then

                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h

                    calcul.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b

                    End If

                    calcul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If

                    calcul.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b

                    End If

                    calcul.signe3.Text = ":"

                End If

            End If

            ' Each missing edge shows "/" in its operands and result, and its result box is
            ' disabled, so the form only offers the rows that exist.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"

                calcul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"

                calcul.resultat3.Enabled = False
            End If

            ' The total box is disabled only when row one is the only exercise.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"

                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the two operands of each filled row get nombrechiffre & "
            ' x" as a prefix. Rows two and three get it only if their edge was found; row one
            ' always gets it.
            If chiffremultiple = 1 Then

                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"


                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        'deuxieme triangle 


        If trg1 = 0 Then

            ' Second pass, run only when the first found nothing. The piece must be dropped within
            ' ±10 of the spot 30 pixels left of a neighbour, read through that neighbour's "g"
            ' entry. Example: a candidate at Left 100 and a piece at Left 65 give 65 - 70 = -5,
            ' which is inside the range, so the piece snaps to Left 70.
            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If Not ctrl.Enabled And triangle48_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                If triangle48_2.Top - ctrl.Top <= 10 And triangle48_2.Top - ctrl.Top >= -10 And triangle48_2.Left - (ctrl.Left - 30) <= 10 And triangle48_2.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Codes 3 and 4 are accepted, the same as the right-hand check
                                    ' of the first pass.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        chiffre2g = chiffreg
                                        triangle48_2.Top = ctrl.Top
                                        triangle48_2.Left = ctrl.Left - 30
                                        triangle48_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this pass and is not cleared at
                                        ' the start of the handler, so once set it stays 1 on
                                        ' later releases.
                                        gauche = 1
                                    Else
                                        triangle48_2.Top = triangle48_1.Top
                                        triangle48_2.Left = triangle48_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Second edge of the second pass: a neighbour exactly 30 pixels to the left, read through
        ' its "d" entry and accepting codes 1 and 4.
        If trg1 = 0 Then
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If Not ctrl2.Enabled Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle48_2.Left - 30 = ctrl2.Left And triangle48_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            ' Fills chiffre3d, the same field the third pass uses,
                                            ' for row two, where it is paired with the piece's 4.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' A mismatch undoes the snap made earlier in this pass
                                            ' and re-enables the piece.
                                            triangle48_2.Top = triangle48_1.Top
                                            triangle48_2.Left = triangle48_1.Left
                                            triangle48_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Above-neighbour check, the same as in the first pass but setting trh2.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If Not ctrl3.Enabled Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()

                                    If triangle48_2.Top - 53 = ctrl3.Top And triangle48_2.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) & "b"

                                            chiffrage()

                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle48_2.Top = triangle48_1.Top
                                            triangle48_2.Left = triangle48_1.Left
                                            triangle48_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same exact-overlap check as after the first pass; here it runs whenever the first
            ' pass found nothing.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If Not ctrl4.Enabled Then
                                If triangle48_2.Top = ctrl4.Top And triangle48_2.Left = ctrl4.Left And ctrl4.Name <> "triangle48_2" Then
                                    triangle48_2.Enabled = True
                                    triangle48_2.Top = triangle48_1.Top
                                    triangle48_2.Left = triangle48_1.Left
                                    triangle48_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the second pass: row one pairs chiffre2g with the piece's 7, row two pairs
            ' chiffre3d with 4 and row three pairs chiffre4b with 2.
            If trg2 = 1 Then
                calcul = New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then


                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d

                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' Random order as in the first pass: a result of 1 puts the neighbour's value
                    ' first.
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g

                    End If

                    calcul.signe1.Text = ":"

                End If


                If trd2 = 1 Then


                    If operation = 1 Then

                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g

                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = ":"

                    End If

                End If

                If trh2 = 1 Then


                    If operation = 1 Then

                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h

                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If

                        calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If

                        calcul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If

                        calcul.signe3.Text = ":"

                    End If

                End If


                ' Same "/" filling and disabling rules as in the first pass, driven here by trd2
                ' and trh2.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"

                    calcul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"

                    calcul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"

                    calcul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Third pass, run only when neither side pass snapped. The piece must be dropped within
        ' ±10 of the spot 53 pixels below a neighbour at the same Left. Example: a candidate at
        ' Top 200 and a piece at Top 258 give 258 - 200 - 53 = 5, so it matches and snaps to Top
        ' 253.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If Not ctrl.Enabled And triangle48_2.Top < socle1.Top - triangle1_1.Height Then

                                ' Reads the neighbour's "b" entry and accepts codes 1 to 4, like
                                ' the above-neighbour checks of the other passes.
                                couleur1 = "coul" + Mid(triangle, 9, 12) & "b"

                                couleur_triangle()

                                If triangle48_2.Top - ctrl.Top - 53 <= 10 And triangle48_2.Top - ctrl.Top - 53 >= -10 And triangle48_2.Left - ctrl.Left <= 10 And triangle48_2.Left - ctrl.Left >= -10 Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) & "b"

                                        chiffrage()

                                        ' chiffre2b becomes row one's first operand, paired with
                                        ' the piece's 2.
                                        chiffre2b = chiffreb
                                        triangle48_2.Top = ctrl.Top + 53
                                        triangle48_2.Left = ctrl.Left
                                        triangle48_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A colour rejected during the snap search sends the piece
                                        ' back before it is disabled, so Enabled is not changed
                                        ' here.
                                        triangle48_2.Top = triangle48_1.Top
                                        triangle48_2.Left = triangle48_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Left neighbour at exactly Left - 30, read through its "d" entry and accepting codes
            ' 1 and 4. Its value goes to row two with the piece's 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then


                                If Not ctrl2.Enabled Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle48_2.Left - 30 = ctrl2.Left And triangle48_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle48_2.Top = triangle48_1.Top
                                            triangle48_2.Left = triangle48_1.Left
                                            triangle48_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Right neighbour at exactly Left + 30, read through its "g" entry and accepting codes
            ' 3 and 4. Its value goes to row three with the piece's 7.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If Not ctrl3.Enabled Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle48_2.Left + 30 = ctrl3.Left And triangle48_2.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) & "g"

                                            chiffrage()

                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle48_2.Top = triangle48_1.Top
                                            triangle48_2.Left = triangle48_1.Left
                                            triangle48_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Overlap check again, reached only when neither side pass snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If Not ctrl4.Enabled Then

                                If triangle48_2.Top = ctrl4.Top And triangle48_2.Left = ctrl4.Left And ctrl4.Name <> "triangle48_2" Then
                                    triangle48_2.Enabled = True
                                    triangle48_2.Top = triangle48_1.Top
                                    triangle48_2.Left = triangle48_1.Left
                                    triangle48_2.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Form for the third pass: row one pairs chiffre2b with 2, row two pairs chiffre3d
            ' with 4 and row three pairs chiffre4g with 7. The operation rules match the other
            ' passes.
            If trg3 = 1 Then
                calcul = New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then


                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h

                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Example: chiffre2b 5 with the piece's 2 gives 5 - 2; chiffre2b 1 gives 2 -
                    ' 1.
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If

                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If

                    calcul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If

                    calcul.signe1.Text = ":"

                End If


                If trd3 = 1 Then


                    If operation = 1 Then

                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g

                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then


                    If operation = 1 Then

                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d

                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If

                        calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If

                        calcul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If

                        calcul.signe3.Text = ":"

                    End If

                End If


                ' Missing side neighbours blank their rows and disable their result boxes, as in
                ' the other passes.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"

                    calcul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"

                    calcul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"

                    calcul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' No pass snapped the piece, which includes a drop too low for the socle1 test, so it
        ' returns to triangle48_1's position. Enabled is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle48_2.Top = triangle48_1.Top
            triangle48_2.Left = triangle48_1.Left

        End If


        ' Reached only when no branch exited early, so the counter counts accepted placements.
        ' Example: compteurtriangle 5 becomes 6, and compteur shows 6.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If


    End Sub

End Class
