' Handles the mouse release on the draggable piece triangle20_5 inside Panel1 and tries to lock it
' beside a piece already placed (a disabled control), then opens a calculseul window with one
' exercise row per touching edge. Three placement attempts run in order: beside a placed piece on
' its left, beside one on its right, then above one. Each is tried only if the earlier ones found
' nothing, and each snaps the piece, within a 10-pixel tolerance, onto coordinates 30 pixels
' sideways or 53 pixels up. After a snap, more scans of Panel1 read the edge digits of touching
' neighbours through couleur_triangle and chiffrage, using the shared couleur1, couleur, chiffre
' and chiffre* fields. A rejected edge or an overlap sends the piece back to triangle20_2's
' position and leaves the handler; a success raises compteurtriangle and shows it in compteur.
Imports System.Timers

Partial Public Class jeua3
    Inherits Form


    ''' <summary>
    ''' Runs on every button release over triangle20_5. Only the values 1 and 2 of e.button are
    ''' treated specially, so any other button falls through to the placement checks just as a left
    ''' release does.
    ''' </summary>
    Private Sub triangle20_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle20_5.MouseUpEvent

        ' Each placement path has its own window variable, and a window is created only on the
        ' path that snapped the piece. The references are locals, so the shown windows are not
        ' tracked after the handler returns.
        Dim affichageseul, affichageseul2, affichageseul3 As calculseul



        ' 2 is the right button: it hides this piece and brings triangle20_6 to the front. The
        ' placement checks below do not run on triangle20_5.
        If e.button = 2 Then
            triangle20_5.Visible = False
            triangle20_6.Visible = True
            ' BringToFront raises triangle20_6 above any overlapping controls in Panel1's z-order,
            ' so the swapped piece is not hidden behind others.
            triangle20_6.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' The _mouseDown flag is cleared only on a left release; a right release has already
            ' left the handler above.
            _mouseDown = False
        End If

        ' These nine flags are not locals, so they still hold the previous release's values until
        ' reset here. trg1, trg2 and trg3 record which path snapped the piece, and trd* and trh*
        ' record whether a side or lower neighbour was also found. Every test below relies on them
        ' starting at 0.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed digits for triangle20_5's own g, d and b sides. Every displayed row pairs one of
        ' these with the digit read from the touching edge of a neighbour, for example chiffre1g
        ' against a left neighbour's d digit.
        chiffre1g = 7
        chiffre1d = 7
        chiffre1b = 1

        ' Path 1 looks for a placed piece to the left whose right side meets triangle20_5.
        ' Candidate names run from triangle1_2 to triangle61_6 with even suffixes only, and every
        ' control on Panel1 is scanned for each name, so the work is 61 × 3 × the control count.
        For a = 1 To 61

            For b = 2 To 6 Step 2
                ' Builds the candidate name from the two counters; for example, a = 12 and b = 4
                ' give "triangle12_4".
                triangle = "triangle" & a & "_" & b


                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Enabled = False marks a piece that is already locked in place. The
                        ' height test keeps only pieces whose Top is above socle1.Top minus one
                        ' piece height; for example, with socle1.Top = 500 and a height of 50,
                        ' only pieces with Top below 450 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from position 9 drops the 8-character prefix "triangle", and the
                            ' length of 12 simply takes the rest. For example, "triangle12_4"
                            ' yields "12_4", so couleur1 becomes "coul12_4d", the d key of that
                            ' piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle works from couleur1 and the test below reads
                            ' couleur, so couleur1 must be assigned before this call and couleur
                            ' read only after it.
                            couleur_triangle()

                            ' Both offsets must lie within ±10 pixels of the spot 30 pixels right
                            ' of ctrl. For example, with ctrl at Left 100 and Top 200 and the
                            ' piece at Left 133 and Top 205, the offsets are 3 and 5, so the piece
                            ' snaps.
                            If triangle20_5.Top - ctrl.Top <= 10 And triangle20_5.Top - ctrl.Top >= -10 And triangle20_5.Left - (ctrl.Left + 30) <= 10 And triangle20_5.Left - (ctrl.Left + 30) >= -10 Then


                                ' A d edge may be matched only when couleur is 3 or 4. Any other
                                ' value sends the piece back before anything is counted or
                                ' displayed.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from chiffre, and its digit is then taken
                                    ' from chiffred; chiffre2d keeps it for the first row's sum.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates lets the neighbour tests below
                                    ' use plain equality. Disabling the piece locks it like the
                                    ' other placed pieces. The loops do not stop after a match, so
                                    ' later candidates are still compared against the snapped
                                    ' position.
                                    triangle20_5.Top = ctrl.Top
                                    triangle20_5.Left = ctrl.Left + 30
                                    triangle20_5.Enabled = False
                                    trg1 = 1


                                Else
                                    ' Rejection returns the piece to triangle20_2's coordinates
                                    ' and ends the handler, so none of the later checks or the
                                    ' window run.
                                    triangle20_5.Top = triangle20_2.Top
                                    triangle20_5.Left = triangle20_2.Left

                                    Exit Sub
                                End If

                            End If

                        End If

                    End If

                Next

            Next
        Next

        ' Right-hand neighbour for path 1: a placed even-suffix piece at exactly the same Top and
        ' 30 pixels further right touches triangle20_5's right side. Its g key must have couleur 1
        ' or 4.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' No tolerance is used here because triangle20_5 was just snapped.
                                ' For example, a piece snapped to Left 130 and Top 200 matches a
                                ' neighbour at Left 160 and Top 200 but not one at Left 161.
                                If triangle20_5.Left + 30 = ctrl2.Left And triangle20_5.Top = ctrl2.Top Then


                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' chiffre3g holds the neighbour's digit for the second
                                        ' row, and trd1 enables that row in the window.
                                        trd1 = 1

                                    Else
                                        triangle20_5.Top = triangle20_2.Top
                                        triangle20_5.Left = triangle20_2.Left
                                        ' Unlike the first rejection, this path re-enables the
                                        ' piece, because the snap above had locked it.
                                        triangle20_5.Enabled = True

                                        Exit Sub

                                    End If


                                End If

                            End If

                        End If

                    Next
                Next
            Next


        End If

        ' Lower neighbour for path 1: a placed even-suffix piece with the same Left and a Top
        ' exactly 53 pixels greater. Its h key must have couleur 2 or 4, and its digit goes to
        ' chiffre4h for the third row.
        If trg1 = 1 Then


            For f = 1 To 61

                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' For example, a piece snapped to Top 200 matches a placed piece
                                ' at Top 253 only when both have the same Left.
                                If triangle20_5.Top + 53 = ctrl3.Top And triangle20_5.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1


                                    Else
                                        triangle20_5.Top = triangle20_2.Top
                                        triangle20_5.Left = triangle20_2.Left
                                        triangle20_5.Enabled = True

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next

        End If


        ' Overlap check over odd-suffix names, which runs whether or not path 1 snapped. If any
        ' placed piece sits at exactly triangle20_5's Top and Left, the drop is undone. The name
        ' test skips triangle20_5 itself, which would otherwise always match once it has been
        ' locked.
        For h = 1 To 61

            ' Step 2 from 1 to 5 visits suffixes 1, 3 and 5, the ones the neighbour scans above
            ' never look at.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i


                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle20_5.Top = ctrl4.Top And triangle20_5.Left = ctrl4.Left And ctrl4.Name <> "triangle20_5" Then
                                triangle20_5.Enabled = True
                                triangle20_5.Top = triangle20_2.Top
                                triangle20_5.Left = triangle20_2.Left
                                triangle20_5.Enabled = True

                                ' Leaving here comes before the window is created and before
                                ' compteurtriangle changes, so an overlapping drop is neither
                                ' displayed nor counted.
                                Exit Sub
                            End If

                        End If

                    End If

                Next
            Next
        Next

        ' Reached with trg1 = 1 only if no overlap was found. The first row pairs the left
        ' neighbour's d digit chiffre2d with the piece's own chiffre1g.
        If trg1 = 1 Then


            ''''affichage du calcul seul à gauche

            affichageseul = New calculseul
            affichageseul.Show()


            ' operation selects the exercise: 1 is addition, 2 is subtraction, 3 is multiplication
            ' and 4 is division with ":" as its sign. Any other value leaves the row's operand and
            ' sign labels as they were.
            If operation = 1 Then
                affichageseul.chiffre1.Text = chiffre2d
                affichageseul.chiffre2.Text = chiffre1g
                affichageseul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For "-" the operand that compares greater is placed first, so chiffre2d = 3 and
                ' chiffre1g = 7 show 7 - 3. Equal values take the Else branch, which displays the
                ' same two numbers.
                If chiffre2d > chiffre1g Then
                    affichageseul.chiffre1.Text = chiffre2d
                    affichageseul.chiffre2.Text = chiffre1g

                Else
                    affichageseul.chiffre1.Text = chiffre1g
                    affichageseul.chiffre2.Text = chiffre2d
                End If

                affichageseul.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer. Rnd() lies in [0, 1), so Int(2 * Rnd()
                ' + 1) is 1 or 2; for example, Rnd = 0.73 gives Int(2.46) = 2, which puts the
                ' piece's own digit first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    affichageseul.chiffre1.Text = chiffre2d
                    affichageseul.chiffre2.Text = chiffre1g
                Else
                    affichageseul.chiffre1.Text = chiffre1g
                    affichageseul.chiffre2.Text = chiffre2d
                End If

                affichageseul.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division uses the same greater-first ordering as subtraction; for example, 3 and
                ' 7 are shown as 7 : 3.
                If chiffre2d > chiffre1g Then
                    affichageseul.chiffre1.Text = chiffre2d
                    affichageseul.chiffre2.Text = chiffre1g

                Else
                    affichageseul.chiffre1.Text = chiffre1g
                    affichageseul.chiffre2.Text = chiffre2d
                End If


                affichageseul.signe1.Text = ":"

            End If


            ' Second row: the right neighbour's g digit chiffre3g against the piece's own
            ' chiffre1d, ordered per operation exactly as in the first row.
            If trd1 = 1 Then


                ''''affichage du calcul seul à droite

                If operation = 1 Then
                    affichageseul.chiffre3.Text = chiffre3g
                    affichageseul.chiffre4.Text = chiffre1d
                    affichageseul.signe2.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        affichageseul.chiffre3.Text = chiffre3g
                        affichageseul.chiffre4.Text = chiffre1d

                    Else
                        affichageseul.chiffre3.Text = chiffre1d
                        affichageseul.chiffre4.Text = chiffre3g
                    End If

                    affichageseul.signe2.Text = "-"

                ElseIf operation = 3 Then

                    ' Each row draws its own random order, so the factors can be swapped in one
                    ' row and not in another.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        affichageseul.chiffre3.Text = chiffre3g
                        affichageseul.chiffre4.Text = chiffre1d
                    Else
                        affichageseul.chiffre3.Text = chiffre1d
                        affichageseul.chiffre4.Text = chiffre3g
                    End If

                    affichageseul.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        affichageseul.chiffre3.Text = chiffre3g
                        affichageseul.chiffre4.Text = chiffre1d

                    Else
                        affichageseul.chiffre3.Text = chiffre1d
                        affichageseul.chiffre4.Text = chiffre3g
                    End If


                    affichageseul.signe2.Text = ":"

                End If

            End If

            ' Third row: the lower neighbour's h digit chiffre4h against the piece's own
            ' chiffre1b.
            If trh1 = 1 Then


                ''' affichage du calcul seul en haut

                If operation = 1 Then
                    affichageseul.chiffre5.Text = chiffre4h
                    affichageseul.chiffre6.Text = chiffre1b
                    affichageseul.signe3.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        affichageseul.chiffre5.Text = chiffre4h
                        affichageseul.chiffre6.Text = chiffre1b

                    Else
                        affichageseul.chiffre5.Text = chiffre1b
                        affichageseul.chiffre6.Text = chiffre4h
                    End If

                    affichageseul.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        affichageseul.chiffre5.Text = chiffre4h
                        affichageseul.chiffre6.Text = chiffre1b
                    Else
                        affichageseul.chiffre5.Text = chiffre1b
                        affichageseul.chiffre6.Text = chiffre4h
                    End If

                    affichageseul.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        affichageseul.chiffre5.Text = chiffre4h
                        affichageseul.chiffre6.Text = chiffre1b

                    Else
                        affichageseul.chiffre5.Text = chiffre1b
                        affichageseul.chiffre6.Text = chiffre4h
                    End If

                    affichageseul.signe3.Text = ":"

                End If

            End If

            ' A row without a touching neighbour shows "/" in its operands and result, and its
            ' result box is disabled.
            If trd1 = 0 Then
                affichageseul.chiffre3.Text = "/"
                affichageseul.chiffre4.Text = "/"
                affichageseul.resultat2.Text = "/"
                affichageseul.resultat2.Enabled = False

            End If

            If trh1 = 0 Then
                affichageseul.chiffre5.Text = "/"
                affichageseul.chiffre6.Text = "/"
                affichageseul.resultat3.Text = "/"
                affichageseul.resultat3.Enabled = False

            End If

            ' When neither the second nor the third row is filled, only one sum exists, so total
            ' is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                affichageseul.total.Text = "/"
                affichageseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, every operand label of a filled row gets nombrechiffre
            ' followed by " x"; for example, nombrechiffre = 10 shows "10 x". Labels of unfilled
            ' rows are left untouched.
            If chiffremultiple = 1 Then
                affichageseul.m1.Text = nombrechiffre & " x"
                affichageseul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    affichageseul.m3.Text = nombrechiffre & " x"
                    affichageseul.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then
                    affichageseul.m5.Text = nombrechiffre & " x"
                    affichageseul.m6.Text = nombrechiffre & " x"
                End If

            End If


        End If

        ''''''''''''''''''''''''''''''''
        '' S'il n'y a pas de triangle à gauche


        If trg1 = 0 Then


            ' Path 2, entered only when path 1 snapped nothing, looks for a placed piece to the
            ' right that triangle20_5 joins on its right side. That piece's g key must have
            ' couleur 1 or 4, and the snap target is 30 pixels left of it.
            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' For example, with ctrl at Left 160 and Top 200 and the piece at
                                ' Left 125 and Top 196, the offsets are -5 and -4, so the piece
                                ' snaps to Left 130 and Top 200.
                                If triangle20_5.Top - ctrl.Top <= 10 And triangle20_5.Top - ctrl.Top >= -10 And triangle20_5.Left - (ctrl.Left - 30) <= 10 And triangle20_5.Left - (ctrl.Left - 30) >= -10 Then


                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle20_5.Top = ctrl.Top
                                        triangle20_5.Left = ctrl.Left - 30
                                        triangle20_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path; paths 1 and 3 never
                                        ' touch it.
                                        gauche = 1

                                    Else
                                        triangle20_5.Top = triangle20_2.Top
                                        triangle20_5.Left = triangle20_2.Left

                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next
            Next

            ' Second neighbour for path 2: a placed piece exactly 30 pixels to the left at the
            ' same Top. Its d key must have couleur 3 or 4, and its digit becomes chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle20_5.Left - 30 = ctrl2.Left And triangle20_5.Top = ctrl2.Top Then


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1


                                        Else
                                            triangle20_5.Top = triangle20_2.Top
                                            triangle20_5.Left = triangle20_2.Left
                                            triangle20_5.Enabled = True

                                            Exit Sub
                                        End If

                                    End If


                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Lower neighbour for path 2 uses the same 53-pixel test and couleur rule as in path
            ' 1, and it writes the same chiffre4h field.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle20_5.Top + 53 = ctrl3.Top And triangle20_5.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1


                                        Else
                                            triangle20_5.Top = triangle20_2.Top
                                            triangle20_5.Left = triangle20_2.Left
                                            triangle20_5.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

            End If


            ' The overlap check is repeated because this path may have just locked the piece at
            ' new coordinates.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle20_5.Top = ctrl4.Top And triangle20_5.Left = ctrl4.Left And ctrl4.Name <> "triangle20_5" Then
                                    triangle20_5.Enabled = True
                                    triangle20_5.Top = triangle20_2.Top
                                    triangle20_5.Left = triangle20_2.Left
                                    triangle20_5.Enabled = True

                                    Exit Sub
                                End If

                            End If

                        End If

                    Next
                Next
            Next

            ' Window for path 2: the first row pairs the right piece's g digit chiffre2g with own
            ' chiffre1d, and the second row pairs the left neighbour's chiffre3d with own
            ' chiffre1g.
            If trg2 = 1 Then

                ''''affichage du calcul seul à gauche

                affichageseul2 = New calculseul
                affichageseul2.Show()


                If operation = 1 Then
                    affichageseul2.chiffre1.Text = chiffre2g
                    affichageseul2.chiffre2.Text = chiffre1d
                    affichageseul2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' The greater-first order means, for example, chiffre2g = 9 and chiffre1d = 7
                    ' display 9 - 7.
                    If chiffre2g > chiffre1d Then
                        affichageseul2.chiffre1.Text = chiffre2g
                        affichageseul2.chiffre2.Text = chiffre1d

                    Else
                        affichageseul2.chiffre1.Text = chiffre1d
                        affichageseul2.chiffre2.Text = chiffre2g
                    End If

                    affichageseul2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        affichageseul2.chiffre1.Text = chiffre2g
                        affichageseul2.chiffre2.Text = chiffre1d
                    Else
                        affichageseul2.chiffre1.Text = chiffre1d
                        affichageseul2.chiffre2.Text = chiffre2g
                    End If

                    affichageseul2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        affichageseul2.chiffre1.Text = chiffre2g
                        affichageseul2.chiffre2.Text = chiffre1d

                    Else
                        affichageseul2.chiffre1.Text = chiffre1d
                        affichageseul2.chiffre2.Text = chiffre2g
                    End If


                    affichageseul2.signe1.Text = ":"

                End If

                If trd2 = 1 Then


                    ''''affichage du calcul seul à droite

                    If operation = 1 Then
                        affichageseul2.chiffre3.Text = chiffre3d
                        affichageseul2.chiffre4.Text = chiffre1g
                        affichageseul2.signe2.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            affichageseul2.chiffre3.Text = chiffre3d
                            affichageseul2.chiffre4.Text = chiffre1g

                        Else
                            affichageseul2.chiffre3.Text = chiffre1g
                            affichageseul2.chiffre4.Text = chiffre3d
                        End If

                        affichageseul2.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            affichageseul2.chiffre3.Text = chiffre3d
                            affichageseul2.chiffre4.Text = chiffre1g
                        Else
                            affichageseul2.chiffre3.Text = chiffre1g
                            affichageseul2.chiffre4.Text = chiffre3d
                        End If

                        affichageseul2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            affichageseul2.chiffre3.Text = chiffre3d
                            affichageseul2.chiffre4.Text = chiffre1g

                        Else
                            affichageseul2.chiffre3.Text = chiffre1g
                            affichageseul2.chiffre4.Text = chiffre3d
                        End If


                        affichageseul2.signe2.Text = ":"

                    End If

                End If

                ' The third row is filled only if a lower neighbour was found, using the same
                ' chiffre4h and chiffre1b pair as path 1.
                If trh2 = 1 Then


                    ''' affichage du calcul seul en haut

                    If operation = 1 Then
                        affichageseul2.chiffre5.Text = chiffre4h
                        affichageseul2.chiffre6.Text = chiffre1b
                        affichageseul2.signe3.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            affichageseul2.chiffre5.Text = chiffre4h
                            affichageseul2.chiffre6.Text = chiffre1b

                        Else
                            affichageseul2.chiffre5.Text = chiffre1b
                            affichageseul2.chiffre6.Text = chiffre4h
                        End If

                        affichageseul2.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            affichageseul2.chiffre5.Text = chiffre4h
                            affichageseul2.chiffre6.Text = chiffre1b
                        Else
                            affichageseul2.chiffre5.Text = chiffre1b
                            affichageseul2.chiffre6.Text = chiffre4h
                        End If

                        affichageseul2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            affichageseul2.chiffre5.Text = chiffre4h
                            affichageseul2.chiffre6.Text = chiffre1b

                        Else
                            affichageseul2.chiffre5.Text = chiffre1b
                            affichageseul2.chiffre6.Text = chiffre4h
                        End If

                        affichageseul2.signe3.Text = ":"

                    End If

                End If

                ' Unfilled rows and the total are marked "/" and disabled by the same rules as in
                ' the path 1 window.
                If trd2 = 0 Then
                    affichageseul2.chiffre3.Text = "/"
                    affichageseul2.chiffre4.Text = "/"
                    affichageseul2.resultat2.Text = "/"
                    affichageseul2.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    affichageseul2.chiffre5.Text = "/"
                    affichageseul2.chiffre6.Text = "/"
                    affichageseul2.resultat3.Text = "/"
                    affichageseul2.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then
                    affichageseul2.total.Text = "/"
                    affichageseul2.total.Enabled = False
                End If

                ' The nombrechiffre prefix goes on the first row always and on the other rows only
                ' when they are filled.
                If chiffremultiple = 1 Then
                    affichageseul2.m1.Text = nombrechiffre & " x"
                    affichageseul2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        affichageseul2.m3.Text = nombrechiffre & " x"
                        affichageseul2.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then
                        affichageseul2.m5.Text = nombrechiffre & " x"
                        affichageseul2.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If


        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '''' S'il n'y a pas de triangles à droite ni à gauche


        If trg1 = 0 And trg2 = 0 Then

            ' Path 3, entered only when paths 1 and 2 both found nothing, looks for a placed piece
            ' below triangle20_5. For example, with ctrl.Top = 300 and the piece at Top 250, Top -
            ' ctrl.Top + 53 = 3, which is within ±10, so the piece snaps to Top 247 at ctrl's
            ' Left.
            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                If triangle20_5.Top - ctrl.Top + 53 <= 10 And triangle20_5.Top - ctrl.Top + 53 >= -10 And triangle20_5.Left - ctrl.Left <= 10 And triangle20_5.Left - ctrl.Left >= -10 Then


                                    ' The lower piece's h key must have couleur 2 or 4, and its
                                    ' digit is stored in chiffre2h for the first row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle20_5.Top = ctrl.Top - 53
                                        triangle20_5.Left = ctrl.Left
                                        triangle20_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle20_5.Top = triangle20_2.Top
                                        triangle20_5.Left = triangle20_2.Left

                                        Exit Sub
                                    End If

                                End If


                            End If

                        End If

                    Next
                Next
            Next


            ' Side neighbours for path 3: a placed piece exactly 30 pixels to the left whose d key
            ' has couleur 3 or 4 sets chiffre3d and trd3.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle20_5.Left - 30 = ctrl2.Left And triangle20_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1


                                        Else
                                            triangle20_5.Top = triangle20_2.Top
                                            triangle20_5.Left = triangle20_2.Left
                                            triangle20_5.Enabled = True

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

                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' A placed piece exactly 30 pixels to the right also counts as
                                    ' a side neighbour. Any couleur other than 1 or 4 on its g key
                                    ' sends triangle20_5 back and re-enables it.
                                    If triangle20_5.Left + 30 = ctrl3.Left And triangle20_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1


                                        Else
                                            triangle20_5.Top = triangle20_2.Top
                                            triangle20_5.Left = triangle20_2.Left
                                            triangle20_5.Enabled = True

                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next
                Next

            End If


            ' The overlap check runs again at the coordinates path 3 may have just set.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle20_5.Top = ctrl4.Top And triangle20_5.Left = ctrl4.Left And ctrl4.Name <> "triangle20_5" Then
                                    triangle20_5.Enabled = True
                                    triangle20_5.Top = triangle20_2.Top
                                    triangle20_5.Left = triangle20_2.Left
                                    triangle20_5.Enabled = True

                                    Exit Sub
                                End If

                            End If

                        End If

                    Next
                Next
            Next


            ' Window for path 3: the first row pairs the lower piece's chiffre2h with own
            ' chiffre1b.
            If trg3 = 1 Then

                ''''affichage du calcul seul à gauche

                affichageseul3 = New calculseul
                affichageseul3.Show()


                If operation = 1 Then
                    affichageseul3.chiffre1.Text = chiffre2h
                    affichageseul3.chiffre2.Text = chiffre1b
                    affichageseul3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' For example, chiffre2h = 5 and chiffre1b = 1 display 5 - 1; equal values
                    ' keep chiffre1b first.
                    If chiffre2h > chiffre1b Then
                        affichageseul3.chiffre1.Text = chiffre2h
                        affichageseul3.chiffre2.Text = chiffre1b

                    Else
                        affichageseul3.chiffre1.Text = chiffre1b
                        affichageseul3.chiffre2.Text = chiffre2h
                    End If

                    affichageseul3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        affichageseul3.chiffre1.Text = chiffre2h
                        affichageseul3.chiffre2.Text = chiffre1b
                    Else
                        affichageseul3.chiffre1.Text = chiffre1b
                        affichageseul3.chiffre2.Text = chiffre2h
                    End If

                    affichageseul3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        affichageseul3.chiffre1.Text = chiffre2h
                        affichageseul3.chiffre2.Text = chiffre1b

                    Else
                        affichageseul3.chiffre1.Text = chiffre1b
                        affichageseul3.chiffre2.Text = chiffre2h
                    End If


                    affichageseul3.signe1.Text = ":"

                End If

                If trd3 = 1 Then


                    ''''affichage du calcul seul à droite

                    If operation = 1 Then
                        affichageseul3.chiffre3.Text = chiffre3d
                        affichageseul3.chiffre4.Text = chiffre1g
                        affichageseul3.signe2.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            affichageseul3.chiffre3.Text = chiffre3d
                            affichageseul3.chiffre4.Text = chiffre1g

                        Else
                            affichageseul3.chiffre3.Text = chiffre1g
                            affichageseul3.chiffre4.Text = chiffre3d
                        End If

                        affichageseul3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            affichageseul3.chiffre3.Text = chiffre3d
                            affichageseul3.chiffre4.Text = chiffre1g
                        Else
                            affichageseul3.chiffre3.Text = chiffre1g
                            affichageseul3.chiffre4.Text = chiffre3d
                        End If

                        affichageseul3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            affichageseul3.chiffre3.Text = chiffre3d
                            affichageseul3.chiffre4.Text = chiffre1g

                        Else
                            affichageseul3.chiffre3.Text = chiffre1g
                            affichageseul3.chiffre4.Text = chiffre3d
                        End If


                        affichageseul3.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then


                    ''' affichage du calcul seul en haut

                    If operation = 1 Then
                        affichageseul3.chiffre5.Text = chiffre4h
                        affichageseul3.chiffre6.Text = chiffre1b
                        affichageseul3.signe3.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            affichageseul3.chiffre5.Text = chiffre4h
                            affichageseul3.chiffre6.Text = chiffre1b

                        Else
                            affichageseul3.chiffre5.Text = chiffre1b
                            affichageseul3.chiffre6.Text = chiffre4h
                        End If

                        affichageseul3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            affichageseul3.chiffre5.Text = chiffre4h
                            affichageseul3.chiffre6.Text = chiffre1b
                        Else
                            affichageseul3.chiffre5.Text = chiffre1b
                            affichageseul3.chiffre6.Text = chiffre4h
                        End If

                        affichageseul3.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            affichageseul3.chiffre5.Text = chiffre4h
                            affichageseul3.chiffre6.Text = chiffre1b

                        Else
                            affichageseul3.chiffre5.Text = chiffre1b
                            affichageseul3.chiffre6.Text = chiffre4h
                        End If

                        affichageseul3.signe3.Text = ":"

                    End If

                End If

                ' Rows left empty on this path are marked "/" and their result boxes disabled, as
                ' in the other windows.
                If trd3 = 0 Then
                    affichageseul3.chiffre3.Text = "/"
                    affichageseul3.chiffre4.Text = "/"
                    affichageseul3.resultat2.Text = "/"
                    affichageseul3.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    affichageseul3.chiffre5.Text = "/"
                    affichageseul3.chiffre6.Text = "/"
                    affichageseul3.resultat3.Text = "/"
                    affichageseul3.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then
                    affichageseul3.total.Text = "/"
                    affichageseul3.total.Enabled = False
                End If

                ' The nombrechiffre prefix follows the same rules as in the other two windows.
                If chiffremultiple = 1 Then
                    affichageseul3.m1.Text = nombrechiffre & " x"
                    affichageseul3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        affichageseul3.m3.Text = nombrechiffre & " x"
                        affichageseul3.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then
                        affichageseul3.m5.Text = nombrechiffre & " x"
                        affichageseul3.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If


        ' Reached only if no rejection left the handler. At most one of the three flags can be 1,
        ' because each later path runs only when the earlier ones failed, so one drop adds at most
        ' 1 to the counter.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' S'il n'y a pas de triangle trouvé, on retourne le triangle à sa place 

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' Only the position is restored here; Enabled is left unchanged.
            triangle20_5.Top = triangle20_2.Top
            triangle20_5.Left = triangle20_2.Left

        End If


    End Sub

End Class
