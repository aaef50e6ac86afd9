' Handles the release of the draggable puzzle piece triangle13_4 on Panel1. It tries to snap the
' piece against a piece already on the board, checks by colour code that each side it touches
' matches, and then opens a calculseul form with one arithmetic exercise per matched side. Placed
' pieces are found by being disabled and by names of the form triangleA_B. couleur_triangle and
' chiffrage are driven through the shared fields couleur1 and chiffre, and their results are read
' back from couleur and from chiffreg, chiffred or chiffreb. Three anchoring attempts run in a
' fixed order (right of a piece, left of it, then behind it), and each later attempt runs only if
' every earlier one found nothing. A colour mismatch or an overlap sends the piece back to the
' position of triangle13_1 and leaves early, so only a drop that gets through every check adds to
' the placed-piece counter.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse button release over triangle13_4. Each early exit keeps the flags set so
    ''' far and skips the counter, so only a run that reaches the end counts a placement.
    ''' </summary>
    Private Sub triangle13_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle13_4.MouseUpEvent
        ' A right click swaps this piece for triangle13_5 and brings it to the front. The placement
        ' check below does not run.
        If e.button = 2 Then
            triangle13_4.Visible = False
            triangle13_5.Visible = True
            triangle13_5.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' A left release ends the drag by clearing _mouseDown. Releases of buttons other than
            ' 1 and 2 still go on to the placement check with _mouseDown left as it was.
            _mouseDown = False
        End If

        ' The nine flags are shared fields, so they are cleared on every release. trg records that
        ' an anchor was found, and trd and trh record the two further neighbours checked from it.
        ' The suffix 1, 2 or 3 selects the right, left or behind attempt. A 1 left over from an
        ' earlier drop would skip attempts or add rows to the form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers carried on this piece's own g, d and h sides. Each one is later paired
        ' with the neighbour value read across the same contact, for example chiffre1g with
        ' chiffre2d when the piece sits to the right of its anchor.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1h = 7

        ' First attempt: anchoring to the right of a placed piece. Only suffixes 1, 3 and 5 are
        ' scanned as anchors, and every control in Panel1 is compared with each of the 183
        ' generated names. The loops never break, so when several pieces qualify, the last one in
        ' scan order decides.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                ' Mid from character 9 drops the eight letters of "triangle". For triangle12_3 the
                ' key built below is therefore "coul12_3d", the d key of the piece this one would
                ' touch from its right.
                triangle = "triangle" & a & "_" & b

                'si il y a un triangle en dessous

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A piece counts as placed when it is disabled. The socle test allows the
                        ' snap only while this piece sits more than one piece height (taken from
                        ' triangle1_1) above the top of socle1. For example, socle1.Top 500 and
                        ' height 53 require Top less than 447.
                        If ctrl.Enabled = False And triangle13_4.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is the input to couleur_triangle, and its outcome is read
                            ' from couleur in the test below. The call is made even when the
                            ' position test then fails.
                            couleur_triangle()

                            ' The tolerance window is 10 pixels each way around the spot 30 pixels
                            ' right of the anchor. Example: an anchor at Left 100, Top 200 and a
                            ' drop at Left 135, Top 205 give offsets 5 and 5, so the piece snaps
                            ' to Left 130, Top 200.
                            If triangle13_4.Top - ctrl.Top <= 10 And triangle13_4.Top - ctrl.Top >= -10 And triangle13_4.Left - (ctrl.Left + 30) <= 10 And triangle13_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 3 or 4 are accepted on a d side. The other checks accept 1
                                ' or 4 on g sides and 2 or 4 on b sides, so code 4 fits every
                                ' side.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre is the input to chiffrage, and chiffred is read as
                                    ' its result for a d key. The value is kept in chiffre2d for
                                    ' row one of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle13_4.Top = ctrl.Top
                                    triangle13_4.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, which is the same test
                                    ' the scans here apply to other pieces. The rejections further
                                    ' down set Enabled back to True.
                                    triangle13_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch at the anchor returns the piece to where
                                    ' triangle13_1 sits and ends the handler. Enabled, the counter
                                    ' and the flags are left untouched.
                                    triangle13_4.Top = triangle13_1.Top
                                    triangle13_4.Left = triangle13_1.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next

            Next
        Next

        'si triangle à gauche bien placé

        If trg1 = 1 Then
            ' Runs only after a successful right anchor. It looks for a placed piece exactly 30
            ' pixels to the right at the same Top.
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then


                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality is used because this piece's coordinates were
                                ' just copied from its anchor, so a neighbour counts only if it
                                ' lies exactly one 30-pixel step away.
                                If triangle13_4.Left + 30 = ctrl2.Left And triangle13_4.Top = ctrl2.Top Then

                                    ' Codes 1 or 4 are accepted on the neighbour's g side, the
                                    ' side facing this piece's right side. chiffre3g then pairs
                                    ' with chiffre1d in row two.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here undoes the placement. The piece, already
                                        ' disabled by the anchor step, is re-enabled and sent back
                                        ' before the handler ends.
                                        triangle13_4.Top = triangle13_1.Top
                                        triangle13_4.Left = triangle13_1.Left
                                        triangle13_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next


                Next
            Next

        End If

        'triangle2 placé au dessus

        If trg1 = 1 Then

            ' Checks for a placed piece exactly 53 pixels higher at the same Left, read through
            ' its b key with codes 2 or 4. For example, this piece at Top 253 matches a piece at
            ' Top 200. When no such piece exists, trh1 simply stays 0.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then


                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle13_4.Top - 53 = ctrl3.Top And triangle13_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is set here only when trh1 becomes 1, and it
                                        ' feeds row three paired with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle13_4.Top = triangle13_1.Top
                                        triangle13_4.Left = triangle13_1.Left
                                        triangle13_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next


                Next
            Next

        End If

        'remettre le triangle4 à sa place si il a été déplacé

        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i


                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the piece from matching itself: triangle13_4 has
                            ' an even suffix, is in this scan, and is disabled once snapped.
                            If triangle13_4.Top = ctrl4.Top And triangle13_4.Left = ctrl4.Left And ctrl4.Name <> "triangle13_4" Then
                                triangle13_4.Enabled = True
                                triangle13_4.Top = triangle13_1.Top
                                triangle13_4.Left = triangle13_1.Left
                                triangle13_4.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next


            Next
        Next

        'afficher le resultat
        'si triangle de droite bougé au dessus ou en dessous

        If trg1 = 1 Then
            ' One calculseul form is created per successful placement and shown before its fields
            ' are filled. Show does not block, so the assignments that follow still reach the
            ' visible form.
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' operation selects the exercise type: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division, with the signs "+", "-", "x" and ":". Any other value leaves the row's
            ' numbers and sign as the form created them.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' Subtraction puts whichever value compares greater first, and on a tie the Else
                ' branch puts chiffre1g first. Example: chiffre2d 3 against chiffre1g 9 gives "9 -
                ' 3".
                If chiffre2d > chiffre1g Then

                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"

            ElseIf operation = 3 Then


                ' Multiplication order is random. Rnd returns a value in [0, 1), so 2 * Rnd() + 1
                ' lies in [1, 3) and Int gives 1 or 2 with equal chance. The value 1 puts the
                ' neighbour's number first. Randomize reseeds from the system timer on each call.
                Randomize()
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

                ' Division uses the same larger-first order as subtraction, so "9 : 3" rather than
                ' "3 : 9".
                If chiffre2d > chiffre1g Then

                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"

            End If

            ' Row two pairs the right neighbour's chiffre3g with chiffre1d and is filled only when
            ' trd1 is 1.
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


                    Randomize()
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

            ' Row three pairs the upper piece's chiffre4b with chiffre1h and is filled only when
            ' trh1 is 1.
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


                    Randomize()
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
            ' A row with no matching neighbour shows "/" and has its resultat box disabled. When
            ' both rows are missing, the total box is disabled as well, leaving row one on its
            ' own.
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
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" in
            ' its m labels; for example, 3 gives "3 x". Rows shown as "/" keep their m labels
            ' unchanged.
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

        'si triangle de gauche bougé au dessus ou en dessous
        If trg1 = 0 Then


            ' Second attempt: anchoring to the left of a placed piece, reached only when the first
            ' attempt found no anchor. It mirrors the first attempt: the target spot is 30 pixels
            ' left of the anchor, the anchor's g key is read, and codes 1 or 4 are accepted.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    'si il y a un triangle en dessous

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle13_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Same 10-pixel window, centred on Left - 30. Example: an anchor
                                ' at Left 100, Top 200 and a drop at Left 62, Top 195 give offsets
                                ' -8 and -5, so the piece snaps to Left 70, Top 200.
                                If triangle13_4.Top - ctrl.Top <= 10 And triangle13_4.Top - ctrl.Top >= -10 And triangle13_4.Left - (ctrl.Left - 30) <= 10 And triangle13_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle13_4.Top = ctrl.Top
                                        triangle13_4.Left = ctrl.Left - 30
                                        triangle13_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle13_4.Top = triangle13_1.Top
                                        triangle13_4.Left = triangle13_1.Left
                                        ' As in the first attempt, a mismatch at the anchor exits
                                        ' without changing Enabled.
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next

            'si triangle à droite bien placé

            If trg2 = 1 Then
                ' Looks for the neighbour on this piece's left, exactly 30 pixels away at the same
                ' Top, through its d key with codes 3 or 4. chiffre3d later pairs with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle13_4.Left - 30 = ctrl2.Left And triangle13_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle13_4.Top = triangle13_1.Top
                                            triangle13_4.Left = triangle13_1.Left
                                            triangle13_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next


                    Next
                Next
            End If


            'triangle2 placé en dessous

            If trg2 = 1 Then

                ' Looks for the piece above, exactly 53 pixels higher at the same Left, through
                ' its b key with codes 2 or 4. It feeds chiffre4b as in the first attempt.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle13_4.Top - 53 = ctrl3.Top And triangle13_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle13_4.Top = triangle13_1.Top
                                            triangle13_4.Left = triangle13_1.Left
                                            triangle13_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next


                    Next
                Next

            End If


            'remettre le triangle4 à sa place si il a été déplacé

            For h = 1 To 61
                ' Same overlap check as after the first attempt. It runs even when this attempt
                ' found no anchor, so an exact overlap ends the handler before the third attempt.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_4.Top = ctrl4.Top And triangle13_4.Left = ctrl4.Left And ctrl4.Name <> "triangle13_4" Then
                                    triangle13_4.Enabled = True
                                    triangle13_4.Top = triangle13_1.Top
                                    triangle13_4.Left = triangle13_1.Left
                                    triangle13_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next


                Next

            Next
            'afficher le resultat
            'si triangle de gauche bougé au dessus ou en dessous

            If trg2 = 1 Then
                ' Same form layout as for the first attempt, with the pairings reversed. Row one
                ' pairs chiffre2g with chiffre1d, row two pairs chiffre3d with chiffre1g, and row
                ' three pairs chiffre4b with chiffre1h.
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g

                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Example: chiffre2g 6 against chiffre1d 4 gives "6 - 4". A tie puts chiffre1d
                    ' first.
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

                        ' Example: chiffre3d 6 against chiffre1g 9 puts 9 first, giving "9 - 6".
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
                ' Unmatched rows are blanked with "/" and their boxes disabled, exactly as for the
                ' first attempt.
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

        'si triangle de l'arrière bougé au dessus ou en dessous
        If trg1 = 0 And trg2 = 0 Then

            ' Third attempt: anchoring behind a placed piece, reached only when neither side
            ' anchor was found. The target spot is 53 pixels below the anchor at the same Left,
            ' the anchor's b key is read, and codes 2 or 4 are accepted.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    'si il y a un triangle en dessous

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle13_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Here the 53-pixel step sits inside the window. Example: an
                                ' anchor at Top 200, Left 100 and a drop at Top 260, Left 96 give
                                ' 260 - 200 - 53 = 7 and 96 - 100 = -4. The piece snaps to Top
                                ' 253, Left 100.
                                If triangle13_4.Top - ctrl.Top - 53 <= 10 And triangle13_4.Top - ctrl.Top - 53 >= -10 And triangle13_4.Left - ctrl.Left <= 10 And triangle13_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap uses the same 53-pixel vertical step that the
                                        ' other attempts use when they look for a piece above.
                                        triangle13_4.Top = ctrl.Top + 53
                                        triangle13_4.Left = ctrl.Left
                                        triangle13_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle13_4.Top = triangle13_1.Top
                                        triangle13_4.Left = triangle13_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next
            'si triangle à droite bien placé

            If trg3 = 1 Then
                ' Looks for the neighbour 30 pixels to the left at the same Top through its d key
                ' (codes 3 or 4). The value is stored in chiffre3d and paired with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle13_4.Left - 30 = ctrl2.Left And triangle13_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle13_4.Top = triangle13_1.Top
                                            triangle13_4.Left = triangle13_1.Left
                                            triangle13_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next


                    Next
                Next
            End If

            'triangle2 placé à gauche

            If trg3 = 1 Then

                ' Looks for the neighbour 30 pixels to the right through its g key (codes 1 or 4).
                ' In this attempt trh3 marks that neighbour, so row three pairs chiffre4g with
                ' chiffre1d rather than using a piece above.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle13_4.Left + 30 = ctrl3.Left And triangle13_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle13_4.Top = triangle13_1.Top
                                            triangle13_4.Left = triangle13_1.Left
                                            triangle13_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next


                    Next
                Next

            End If

            'remettre le triangle4 à sa place si il a été déplacé

            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_4.Top = ctrl4.Top And triangle13_4.Left = ctrl4.Left And ctrl4.Name <> "triangle13_4" Then
                                    triangle13_4.Enabled = True
                                    triangle13_4.Top = triangle13_1.Top
                                    triangle13_4.Left = triangle13_1.Left
                                    triangle13_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next


                Next
            Next
            'afficher le resultat
            'si triangle arrière bougé 

            If trg3 = 1 Then
                ' Row one pairs the anchor's chiffre2b with chiffre1h, row two pairs chiffre3d
                ' with chiffre1g, and row three pairs chiffre4g with chiffre1d. The operation,
                ' random order and "/" rules are the same as in the other two forms.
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

                ' Example for subtraction in this row: chiffre4g 2 against chiffre1d 4 puts 4
                ' first, giving "4 - 2".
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

        'si le triangle n'a pas encore été installé
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            ' No attempt anchored and no early exit happened, so the piece goes back to
            ' triangle13_1's position with its Enabled state unchanged.
            triangle13_4.Top = triangle13_1.Top
            triangle13_4.Left = triangle13_1.Left

        End If

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Counts one more placed piece only when an attempt anchored and no later check
            ' rejected it. Example: compteurtriangle 5 becomes 6, and compteur then shows 6.
            compteurtriangle = compteurtriangle + 1

            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
