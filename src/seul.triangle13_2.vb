' Handles the mouse release on the dragged piece triangle13_2 in Panel1. It tries to snap the
' piece beside or below an odd-numbered piece that is already disabled, and checks that each
' touching edge carries an accepted colour code. Once the piece is placed, it opens a calculseul
' form with one arithmetic exercise per touching edge. Three placements are tried in a fixed
' order: to the right of an anchor, to its left, then below it. Each later attempt runs only when
' the earlier ones snapped nothing, so at most one calculseul form opens per release. Edge colours
' and numbers come back through the shared fields couleur and chiffred/chiffreg/chiffreb after
' couleur1 or chiffre is set to a key and couleur_triangle or chiffrage is called.
Imports AxTransPicture
Imports System.Media
Imports System.Security.Permissions

Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle13_2; e.button is compared with 2 and then
    ''' 1, and any other value skips both branches and goes straight on to the placement checks.
    ''' </summary>
    Private Sub triangle13_2_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle13_2.MouseUpEvent
        ' The right button swaps this piece for triangle13_3, and the placement checks below do not
        ' run on triangle13_2.
        If (e.button = 2) Then
            triangle13_2.Visible = False
            triangle13_3.Visible = True
            ' BringToFront draws the swapped-in piece above any overlapping sibling controls in
            ' its container.
            triangle13_3.BringToFront()
            Exit Sub

        End If

        ' Only the left button clears _mouseDown; a button code other than 1 or 2 leaves it as it
        ' was but still runs every placement check below.
        If (e.button = 1) Then
            _mouseDown = False
        End If

        ' All nine flags restart at 0 on every release. The trg, trd and trh flags numbered 1, 2
        ' and 3 belong to the three placement attempts, and later blocks test them to decide
        ' whether to run, so values left over from an earlier release would skip or wrongly
        ' trigger attempts.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' Numbers on this piece's own three edges. The g value 7 is paired with a left-hand
        ' neighbour's d edge, the d value 9 with a right-hand neighbour's g edge, and the h value
        ' 4 with the b edge of the piece above.
        chiffre1g = 7
        chiffre1d = 9
        chiffre1h = 4


        ' Builds the names triangle1_1 to triangle61_5 with an odd second index only (1, 3, 5),
        ' 183 names in all, and finds each one by walking Panel1.Controls; only these odd-indexed
        ' pieces can serve as the anchor for a snap.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor counts only when it is disabled, which is how a piece is
                        ' marked once it has snapped. The dragged piece's top must also be higher
                        ' than socle1.Top minus one piece height, so a drop low down near socle1
                        ' never snaps.
                        If ctrl.Enabled = False And triangle13_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle5_3 gives the key "coul5_3d"; the trailing d selects that
                            ' piece's d edge. couleur_triangle is called with this key in
                            ' couleur1, and couleur is read afterwards.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' Tolerance test: the dragged piece must be within 10 pixels, either
                            ' way, of the spot 30 pixels right of the anchor's Left at the
                            ' anchor's Top. Example: anchor at Left 100, Top 200 and a drop at
                            ' Left 137, Top 195 give differences 7 and -5, both inside, so the
                            ' piece snaps to Left 130, Top 200.
                            If triangle13_2.Top - ctrl.Top <= 10 And triangle13_2.Top - ctrl.Top >= -10 And triangle13_2.Left - (ctrl.Left + 30) <= 10 And triangle13_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d edge must have colour code 2 or 4; any other code
                                ' on an anchor within tolerance rejects the whole drop at once.
                                If couleur = 2 Or couleur = 4 Then ' triangle droit

                                    ' chiffre gets the same key before chiffrage is called, and
                                    ' chiffred is copied into chiffre2d straight after, before a
                                    ' later chiffrage call can replace it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    Call chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping makes the coordinates exact, which the neighbour
                                    ' scans below need because they compare with = instead of a
                                    ' tolerance.
                                    triangle13_2.Top = ctrl.Top
                                    triangle13_2.Left = ctrl.Left + 30

                                    ' Disabling marks the piece as placed. Anchor scans look only
                                    ' at disabled controls, and the occupancy scan below must
                                    ' exclude this piece by name because it now passes that test
                                    ' too.
                                    triangle13_2.Enabled = False

                                    ' The loop does not stop after a snap; the remaining names are
                                    ' still compared against the new, exact position.
                                    trg1 = 1

                                Else

                                    ' A wrong colour sends the piece back to the position of
                                    ' triangle13_1 and ends the handler, so neither the counter
                                    ' nor any calculseul form is touched.
                                    triangle13_2.Top = triangle13_1.Top
                                    triangle13_2.Left = triangle13_1.Left
                                    Exit Sub

                                End If

                            End If

                        End If

                    End If
                Next
            Next
        Next

        ' Second neighbour for the first attempt: a disabled odd piece exactly 30 pixels further
        ' right at the same Top. Its g edge must be colour 3 or 4, and its number later faces this
        ' piece's d value 9.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()

                                ' Exact equality works here because the snap above set Left and
                                ' Top precisely.
                                If triangle13_2.Left + 30 = ctrl2.Left And triangle13_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then ' triangle gauche

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        Call chiffrage()
                                        chiffre3g = chiffreg

                                        'endroit gauche trg1 est vrai
                                        'endroit droit trd1 est vrai


                                        trd1 = 1

                                    Else

                                        triangle13_2.Top = triangle13_1.Top
                                        triangle13_2.Left = triangle13_1.Left
                                        ' Unlike a rejection in the first scan, this one comes
                                        ' after the snap disabled the piece, so the piece is
                                        ' enabled again to keep it draggable.
                                        triangle13_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If



        ' Third neighbour for the first attempt: a disabled odd piece with the same Left whose Top
        ' is exactly 53 pixels higher. Its b edge must be colour 1 or 4, and its number goes to
        ' chiffre4b to face this piece's h value 4.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()

                                ' Example: with the piece snapped at Top 200, only an anchor whose
                                ' Top is exactly 147 and whose Left is equal qualifies.
                                If triangle13_2.Top - 53 = ctrl3.Top And triangle13_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then ' triangle bas

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb

                                        'endroit haut - gauche - droit
                                        'endroit bas => envoyer au calculseul
                                        trh1 = 1

                                    Else

                                        triangle13_2.Top = triangle13_1.Top
                                        triangle13_2.Left = triangle13_1.Left
                                        triangle13_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Occupancy check over the even-numbered pieces (index 2, 4, 6): a disabled one already at
        ' exactly this position means the slot is taken and the drop is undone. This scan runs
        ' even when trg1 is 0. A drop whose unsnapped position exactly equals an occupied even
        ' slot therefore ends the handler here, and the other two attempts never run.
        For h = 1 To 61

            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle13_2.Top = ctrl4.Top And triangle13_2.Left = ctrl4.Left And ctrl4.Name <> "triangle13_2" Then

                                triangle13_2.Enabled = True
                                triangle13_2.Top = triangle13_1.Top
                                triangle13_2.Left = triangle13_1.Left
                                triangle13_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The second and third attempts run only while trg1 is 0, so when this form opens no other
        ' calculseul form is created for this release.
        If trg1 = 1 Then

            ' A new calculseul instance is created for each successful placement. Row 1 always
            ' gets numbers here, while rows 2 and 3 depend on trd1 and trh1.
            Dim calculseul As New calculseul

            calculseul.Show()
            Timer2.Enabled = True
            ' Assigning the number 1 to Text stores the string "1".
            valide.Text = 1

            ' Row 1 pairs the left anchor's d number chiffre2d with this piece's g value 7.
            ' operation picks the sign: 1 adds in the given order, 2 subtracts with the larger
            ' number first, 3 multiplies in random order, and 4 divides with the larger number
            ' first. Any other value leaves row 1's numbers and sign unset.
            If operation = 1 Then

                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g

                calculseul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' Putting the larger value first keeps the difference non-negative: chiffre2d 3
                ' gives 7 - 3, and chiffre2d 9 gives 9 - 7. On a tie the Else branch runs, which
                ' yields the same two numbers.
                If chiffre2d > chiffre1g Then

                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2; this only decides which operand is written first.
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

                ' Division also places the larger value first, so the dividend is never smaller
                ' than the divisor.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If

                calculseul.signe1.Text = ":"

            End If

            ' Row 2 pairs the right-hand neighbour's g number chiffre3g with this piece's d value
            ' 9, using the same operation rules as row 1.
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

            ' Row 3 pairs the upper neighbour's b number chiffre4b with this piece's h value 4.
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
            'calculseul 2

            If trd1 = 0 Then

                ' Without a right-hand neighbour, row 2 shows "/" in every cell and its answer box
                ' is disabled so it cannot be typed into.
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False

            End If

            ' Likewise, row 3 is blanked with "/" when no upper neighbour matched.
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False

            End If

            ' total is disabled only when row 1 is the only exercise on the form.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False

            End If


            ' When chiffremultiple is 1, both m labels of each filled row show nombrechiffre
            ' followed by " x"; rows blanked with "/" keep their labels unchanged.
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


        ' triangle cliqué à gauche => trd-2

        If trg1 = 0 Then


            ' Second attempt, run only when the first snapped nothing. The piece must end within
            ' 10 pixels of the spot 30 pixels left of an odd anchor, and that anchor's g edge must
            ' be colour 3 or 4. Its number goes to chiffre2g and later faces this piece's d value
            ' 9.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle13_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()

                                ' Example: anchor at Left 100 and a drop at Left 75 gives 75 - 70
                                ' = 5, inside the range, so the piece snaps to Left 70.
                                If triangle13_2.Top - ctrl.Top <= 10 And triangle13_2.Top - ctrl.Top >= -10 And triangle13_2.Left - (ctrl.Left - 30) <= 10 And triangle13_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then ' triangle gauche

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        Call chiffrage()
                                        chiffre2g = chiffreg

                                        triangle13_2.Top = ctrl.Top
                                        triangle13_2.Left = ctrl.Left - 30

                                        triangle13_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt, and this handler
                                        ' never resets it.
                                        gauche = 1

                                    Else  'droit

                                        triangle13_2.Top = triangle13_1.Top
                                        triangle13_2.Left = triangle13_1.Left
                                        Exit Sub

                                    End If
                                End If

                            End If

                        End If
                    Next
                Next
            Next

            ' Other side for the second attempt: an odd piece exactly 30 pixels further left,
            ' whose d edge (colour 2 or 4) faces this piece's g value 7 through chiffre3d.
            If trg2 = 1 Then


                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If triangle13_2.Left - 30 = ctrl2.Left And triangle13_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then ' triangle droit

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            triangle13_2.Top = triangle13_1.Top
                                            triangle13_2.Left = triangle13_1.Left
                                            triangle13_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Upper neighbour, checked by the same rule as in the first attempt; it writes the
            ' same shared field chiffre4b and sets the flag trh2.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()

                                    If triangle13_2.Top - 53 = ctrl3.Top And triangle13_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then ' triangle bas

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else

                                            triangle13_2.Top = triangle13_1.Top
                                            triangle13_2.Left = triangle13_1.Left
                                            triangle13_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The same occupancy check as in the first attempt, now run against the position this
            ' attempt produced.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle13_2.Top = ctrl4.Top And triangle13_2.Left = ctrl4.Left And ctrl4.Name <> "triangle13_2" Then

                                    triangle13_2.Enabled = True

                                    triangle13_2.Top = triangle13_1.Top
                                    triangle13_2.Left = triangle13_1.Left


                                    triangle13_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form layout matches the first attempt with the pairings swapped: row 1 is
            ' chiffre2g against 9, row 2 is chiffre3d against 7, and row 3 is chiffre4b against 4.
            If trg2 = 1 Then

                Dim calculseul As New calculseul

                calculseul.Show()
                Timer2.Enabled = True
                valide.Text = 1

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

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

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

                ' Row 2 is filled only if a left-hand neighbour matched in this attempt.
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

                ' Row 3 is filled only if an upper neighbour matched in this attempt.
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
                'calculseul 2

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


        ' Third attempt, run only when neither side attempt snapped. The piece must land within 10
        ' pixels of a spot 53 pixels below an odd anchor with the same Left, and the anchor's b
        ' edge must be colour 1 or 4. Example: anchor Top 100 and a drop at Top 160 give 160 - 100
        ' - 53 = 7, inside the range, so the piece snaps to Top 153.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle13_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()

                                If triangle13_2.Top - ctrl.Top - 53 <= 10 And triangle13_2.Top - ctrl.Top - 53 >= -10 And triangle13_2.Left - ctrl.Left <= 10 And triangle13_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then ' triangle bas

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                        Call chiffrage()
                                        chiffre2b = chiffreb

                                        triangle13_2.Top = ctrl.Top + 53
                                        triangle13_2.Left = ctrl.Left

                                        triangle13_2.Enabled = False
                                        trg3 = 1

                                    Else

                                        triangle13_2.Top = triangle13_1.Top
                                        triangle13_2.Left = triangle13_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then


                ' Left neighbour for the third attempt: exactly 30 pixels to the left, d edge
                ' colour 2 or 4, with its number in chiffre3d facing this piece's g value 7.
                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If triangle13_2.Left - 30 = ctrl2.Left And triangle13_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then ' triangle droit

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            triangle13_2.Top = triangle13_1.Top
                                            triangle13_2.Left = triangle13_1.Left
                                            triangle13_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Here the third flag, trh3, marks a right-hand neighbour, not an upper one: its g
            ' edge (colour 3 or 4) fills chiffre4g, which row 3 pairs with this piece's d value 9.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()

                                    If triangle13_2.Left + 30 = ctrl3.Left And triangle13_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then ' triangle gauche

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            Call chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else

                                            triangle13_2.Top = triangle13_1.Top
                                            triangle13_2.Left = triangle13_1.Left
                                            triangle13_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The same occupancy check as before, applied to the position below the anchor.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle13_2.Top = ctrl4.Top And triangle13_2.Left = ctrl4.Left And ctrl4.Name <> "triangle13_2" Then

                                    triangle13_2.Enabled = True

                                    triangle13_2.Top = triangle13_1.Top
                                    triangle13_2.Left = triangle13_1.Left


                                    triangle13_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' For this attempt row 1 pairs the upper anchor's b number with this piece's h value
            ' 4, row 2 pairs the left neighbour with 7, and row 3 pairs the right neighbour with
            ' 9.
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

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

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

                ' Row 3 uses chiffre4g and chiffre1d, unlike the other two attempts, which use the
                ' upper neighbour's b number in this row.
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
                'calculseul 2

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


        ' Reached with no snap, for example when no anchor was in range or the drop was too close
        ' to socle1: the piece is put back at the position of triangle13_1. Paths that ended
        ' earlier with Exit Sub never get here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle13_2.Top = triangle13_1.Top
            triangle13_2.Left = triangle13_1.Left


        End If
        ' Counts one placed piece per successful release; compteur displays the running total kept
        ' in compteurtriangle.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then


            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub
End Class
