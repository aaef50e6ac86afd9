' Handles the release of the puzzle piece triangle19_4 on Panel1. It tries three placements in a
' fixed order: to the right of a placed piece, to the left of one, then below one. After a
' placement it checks the piece's other edges against exact neighbours and rejects a drop onto an
' occupied spot. Each accepted match sets chiffre and runs chiffrage, then copies a number into a
' chiffre* field and raises one of the trg/trd/trh flags; couleur_triangle is likewise run after
' couleur1 is set and before couleur is read. The flags decide which rows of a new calculseul form
' get an operand pair and the operator chosen by operation. A rejection returns the piece to
' triangle19_1's position and leaves, while a placement that passes every check increments
' compteurtriangle.
Imports System.Math
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' e.button is compared with 2 for the right button and 1 for the left. Any other value still
    ''' runs the whole drop logic below.
    ''' </summary>
    Private Sub triangle19_4_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle19_4.MouseUpEvent
        ' The right button swaps this piece for triangle19_5 and brings that one to the front. The
        ' handler leaves here, so the drop logic below does not run for triangle19_4.
        If e.button = 2 Then
            triangle19_4.Visible = False
            triangle19_5.Visible = True
            triangle19_5.BringToFront()
            Exit Sub

        End If

        ' Only a left release clears _mouseDown. A release with any button other than 1 or 2
        ' reaches the placement code with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are cleared on every release so that no result from an earlier drop leaks
        ' into this one. trg1, trg2 and trg3 record which placement succeeded (right of, left of,
        ' or below a placed piece). The trd* and trh* flags record extra matching neighbours for
        ' that placement, and only these flags decide which calculseul rows are filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed numbers of this piece's sides. In the calculseul rows, chiffre1g is
        ' always paired with a neighbour's d number, chiffre1d with a g number and chiffre1h with
        ' a b number.
        chiffre1g = 2
        chiffre1d = 9
        chiffre1h = 2

        ' The outer loops build every odd-suffixed name from triangle1_1 to triangle61_5 (61 x 3 =
        ' 183 names), and the inner loop finds the Panel1 control with that name. triangle19_4 has
        ' an even suffix, so it never appears among its own candidates here.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only disabled controls are candidates, since a piece is disabled once
                        ' snapped, as happens to triangle19_4 below. The search is skipped while
                        ' the piece's Top is not above socle1.Top minus one piece height, so a
                        ' drop near socle1 never snaps and ends at the reset near the end of the
                        ' handler.
                        If ctrl.Enabled = False And triangle19_4.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" is eight characters, so Mid from position 9 returns the
                            ' numeric suffix; for triangle7_3 this gives coul7_3d. The trailing
                            ' letter differs per test: d for this right-hand placement, g when the
                            ' piece goes left of a candidate, and b when it goes above or below
                            ' one.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every disabled candidate, before the
                            ' distance test, so couleur always reflects the last candidate looked
                            ' at when it is compared below.
                            couleur_triangle()

                            ' The piece must lie within 10 pixels, in each axis, of the slot 30
                            ' pixels right of the candidate. With the candidate at Left 100 and
                            ' Top 200, a drop at Left 137 and Top 195 gives differences of 7 and
                            ' -5, so it snaps to (130, 200). A drop at Left 141 gives 11 and is
                            ' ignored.
                            If triangle19_4.Top - ctrl.Top <= + 10 And triangle19_4.Top - ctrl.Top >= -10 And triangle19_4.Left - (ctrl.Left + 30) <= +10 And triangle19_4.Left - (ctrl.Left + 30) >= -10 Then
                                'si la couleur correspond et que l'on avait déplacer le triangle vers la droite
                                If couleur = 3 Or couleur = 4 Then
                                    ' The right-hand entry accepts codes 3 or 4. chiffrage is run
                                    ' after chiffre is set so that chiffred holds this candidate's
                                    ' number, which is kept in chiffre2d for row one of the
                                    ' calculseul form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap writes exact coordinates, which the later neighbour
                                    ' and overlap tests compare with strict equality. Disabling
                                    ' the piece also makes it a candidate for later drops of other
                                    ' pieces.
                                    triangle19_4.Top = ctrl.Top
                                    triangle19_4.Left = ctrl.Left + 30
                                    triangle19_4.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A wrong code sends the piece back to triangle19_1's position
                                    ' and leaves at once, so the left and below placements are
                                    ' never tried and the counter is not touched. The piece was
                                    ' not disabled on this path, so Enabled is left as it is.
                                    triangle19_4.Top = triangle19_1.Top
                                    triangle19_4.Left = triangle19_1.Left

                                    Exit Sub

                                End If

                            End If

                        End If
                    End If

                Next

            Next

        Next

        ' This second edge check runs only after a right-hand snap. It looks for a placed piece
        ' exactly 30 pixels further right at the same Top, which works because the snap made Left
        ' and Top exact offsets of a placed piece.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The candidate's g entry is used here, because this neighbour
                                ' sits to the right of the piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle19_4.Left + 30 = ctrl2.Left And triangle19_4.Top = ctrl2.Top Then
                                    'si la couleur est correcte et que l'on avait déplacé le triangle vers la droite
                                    If couleur = 2 Or couleur = 4 Then
                                        ' The g entry accepts codes 2 or 4. The neighbour's number
                                        ' goes to chiffre3g, and trd1 asks for row two of the
                                        ' calculseul form.
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' The piece was disabled by the snap, so a rejection at
                                        ' this stage must re-enable it as well as moving it back;
                                        ' otherwise it would stay locked at its start position.
                                        triangle19_4.Top = triangle19_1.Top
                                        triangle19_4.Left = triangle19_1.Left
                                        triangle19_4.Enabled = True

                                        Exit Sub

                                    End If

                                End If
                            End If

                        End If
                    Next

                Next

            Next

        End If

        ' This third edge check also runs only after a right-hand snap. It wants a placed piece
        ' exactly 53 pixels higher at the same Left, and it reads that piece's b entry.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle19_4.Top - 53 = ctrl3.Top And triangle19_4.Left = ctrl3.Left Then
                                    'si la couleur est correcte et que l'on avait déplacer le triangle vers la droite
                                    If couleur = 1 Or couleur = 4 Then
                                        ' The b entry accepts codes 1 or 4. The number goes to
                                        ' chiffre4b, and trh1 asks for row three of the calculseul
                                        ' form.
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        ' The rejection is handled as for the right-hand
                                        ' neighbour: the piece returns to triangle19_1's position,
                                        ' is re-enabled, and the handler leaves before any
                                        ' calculseul form opens.
                                        triangle19_4.Top = triangle19_1.Top
                                        triangle19_4.Left = triangle19_1.Left
                                        triangle19_4.Enabled = True

                                        Exit Sub

                                    End If

                                End If
                            End If

                        End If
                    Next

                Next

            Next

        End If

        ' This overlap check covers the even-suffixed names triangle1_2 to triangle61_6. A placed
        ' one at exactly the same Top and Left means the slot is taken. triangle19_4 itself is in
        ' this set and would always match its own position, hence the name exclusion. The check
        ' runs whether or not the right-hand snap happened.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle19_4.Top = ctrl4.Top And triangle19_4.Left = ctrl4.Left And ctrl4.Name <> "triangle19_4" Then
                                ' An occupied slot undoes the drop entirely. Exiting here prevents
                                ' the calculseul form and the counter increment even though trg1
                                ' may already be 1.
                                triangle19_4.Enabled = True
                                triangle19_4.Top = triangle19_1.Top
                                triangle19_4.Left = triangle19_1.Left
                                triangle19_4.Enabled = True

                                Exit Sub

                            End If

                        End If
                    End If

                Next

            Next

        Next

        'si le triangle est sur la case arrivée
        If trg1 = 1 Then
            ' on ouvre une nouvelle calculette
            Dim calc As New calculseul
            ' Each successful right-hand placement opens a new calculseul form. Row one is always
            ' filled; rows two and three are filled only when trd1 or trh1 is set, and are
            ' otherwise blanked further down.
            calc.Show()
            ' operation chooses the operator. Value 1 adds in a fixed order, 2 and 4 put the
            ' larger number first, and 3 orders the pair at random. For example, with chiffre2d =
            ' 7 and chiffre1g = 2, operation 2 shows 7 - 2; with chiffre2d = 1 it shows 2 - 1.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"


            ElseIf operation = 2 Then
                ' Equal numbers take the Else branch; the displayed pair is the same either way.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. For Rnd() = 0.73, 2.46 truncates to 2 and the operands are swapped.
                ' Randomize reseeds from the system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If

                calc.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction. Nothing checks that the
                ' larger number divides evenly.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If

                calc.signe1.Text = ":"

            End If

            ' Row two pairs the right-hand neighbour's number chiffre3g with this piece's
            ' chiffre1d, using the same operator rules as row one.
            If trd1 = 1 Then

                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If

                    calc.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If

                    calc.signe2.Text = ":"

                End If
            End If

            ' Row three pairs the upper neighbour's number chiffre4b with chiffre1h.
            If trh1 = 1 Then

                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4b
                    calc.chiffre6.Text = chiffre1h
                    calc.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If

                    calc.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If

                    calc.signe3.Text = ":"

                End If
            End If

            ' A row with no matching neighbour shows "/" in every box, and its result box is
            ' disabled so that it cannot be filled in.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If

            ' When only row one exists, the total is blanked and disabled too.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's labels get a prefix; for nombrechiffre
            ' = 3, each label reads "3 x". Labels of the blanked rows are left unchanged.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If

            End If


        End If



        ' The left-hand placement is tried only when the right-hand one found nothing in range. It
        ' mirrors that code, with the slot 30 pixels left of the candidate and the candidate's g
        ' entry.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle19_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The tolerance is the same ±10 in each axis, but it is measured
                                ' from ctrl.Left - 30. A candidate at Left 100 accepts drops with
                                ' Left from 60 to 80.
                                If triangle19_4.Top - ctrl.Top <= + 10 And triangle19_4.Top - ctrl.Top >= -10 And triangle19_4.Left - (ctrl.Left - 30) <= + 10 And triangle19_4.Left - (ctrl.Left - 30) >= -10 Then
                                    'si la couleur correspond et que l'on avait déplacer le triangle vers la droite
                                    If couleur = 2 Or couleur = 4 Then
                                        ' Codes 2 or 4 are accepted. The number goes to chiffre2g,
                                        ' the partner of chiffre1d in row one.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle19_4.Top = ctrl.Top
                                        triangle19_4.Left = ctrl.Left - 30
                                        triangle19_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and nothing in
                                        ' this handler clears or reads it.
                                        gauche = 1
                                    Else
                                        triangle19_4.Top = triangle19_1.Top
                                        triangle19_4.Left = triangle19_1.Left

                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If

                    Next

                Next

            Next

            ' After a left-hand snap, this looks for a neighbour exactly 30 pixels further left
            ' and reads its d entry, accepting codes 3 or 4. Its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle19_4.Left - 30 = ctrl2.Left And triangle19_4.Top = ctrl2.Top Then
                                        'si la couleur est correcte et que l'on avait déplacer le triangle vers la droite
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' This rejection moves the piece back to
                                            ' triangle19_1's position and re-enables it, since the
                                            ' snap had disabled it.
                                            triangle19_4.Top = triangle19_1.Top
                                            triangle19_4.Left = triangle19_1.Left
                                            triangle19_4.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If

                            End If
                        Next

                    Next

                Next

            End If

            ' The upper-neighbour check is the same as after a right-hand snap: exactly 53 pixels
            ' higher at the same Left, b entry, codes 1 or 4, result in chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle19_4.Top - 53 = ctrl3.Top And triangle19_4.Left = ctrl3.Left Then
                                        'si la couleur est correcte et que l'on avait déplacer le triangle vers la droite
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle19_4.Top = triangle19_1.Top
                                            triangle19_4.Left = triangle19_1.Left
                                            triangle19_4.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If

                            End If
                        Next

                    Next

                Next

            End If
            ' The same overlap check against placed even-suffixed pieces is repeated for the new
            ' position, since the piece may have moved during this placement.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle19_4.Top = ctrl4.Top And triangle19_4.Left = ctrl4.Left And ctrl4.Name <> "triangle19_4" Then
                                    triangle19_4.Enabled = True
                                    triangle19_4.Top = triangle19_1.Top
                                    triangle19_4.Left = triangle19_1.Left
                                    triangle19_4.Enabled = True

                                    Exit Sub

                                End If

                            End If
                        End If

                    Next

                Next

            Next
            ' The rows are filled for the left-hand placement. Row one pairs chiffre2g with
            ' chiffre1d, row two pairs chiffre3d with chiffre1g, and row three pairs chiffre4b
            ' with chiffre1h.
            If trg2 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"


                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If

                    calc.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If

                    calc.signe1.Text = ":"

                End If

                ' Row two is filled only if the left-hand neighbour matched; the operator rules
                ' are identical to row one.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If

                        calc.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If

                        calc.signe2.Text = ":"

                    End If
                End If

                ' Row three is filled only if the upper neighbour matched.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                        calc.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If

                        calc.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If

                        calc.signe3.Text = ":"

                    End If
                End If

                ' Unmatched rows are blanked and their result boxes disabled, as for the
                ' right-hand placement.
                If trd2 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If

                ' The nombrechiffre prefix goes on row one and on each row that was filled.
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' The below placement is tried only when neither side placement snapped. The piece must
        ' sit within ±10 pixels of the slot 53 pixels under a candidate at the same Left. For a
        ' candidate at Top 100, a drop at Top 160 gives 160 - 100 - 53 = 7, which is accepted.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle19_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                If triangle19_4.Top - ctrl.Top - 53 <= + 10 And triangle19_4.Top - ctrl.Top - 53 >= -10 And triangle19_4.Left - ctrl.Left <= + 10 And triangle19_4.Left - ctrl.Left >= -10 Then
                                    'si la couleur correspond et que l'on avait déplacer le triangle vers la droite
                                    If couleur = 1 Or couleur = 4 Then
                                        ' Codes 1 or 4 are accepted. The number goes to chiffre2b,
                                        ' the partner of chiffre1h in row one.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece snaps to exactly 53 pixels below the candidate
                                        ' and is disabled, so the equality tests that follow can
                                        ' match.
                                        triangle19_4.Top = ctrl.Top + 53
                                        triangle19_4.Left = ctrl.Left
                                        triangle19_4.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle19_4.Top = triangle19_1.Top
                                        triangle19_4.Left = triangle19_1.Left

                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If

                    Next

                Next

            Next

            ' After a below snap, this checks for a neighbour exactly 30 pixels to the left at the
            ' same Top, reading its d entry with codes 3 or 4. Its number goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle19_4.Left - 30 = ctrl2.Left And triangle19_4.Top = ctrl2.Top Then
                                        'si la couleur est correcte et que l'on avait déplacer le triangle vers la droite
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            ' This rejection re-enables the piece, because the
                                            ' below snap had disabled it.
                                            triangle19_4.Top = triangle19_1.Top
                                            triangle19_4.Left = triangle19_1.Left
                                            triangle19_4.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If

                            End If
                        Next

                    Next

                Next

            End If

            ' This checks for a neighbour exactly 30 pixels to the right, reading its g entry with
            ' codes 2 or 4. Its number goes to chiffre4g but is recorded with trh3, so it fills
            ' row three.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle19_4.Left + 30 = ctrl3.Left And triangle19_4.Top = ctrl3.Top Then
                                        'si la couleur est correcte et que l'on avait déplacer le triangle vers la droite
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle19_4.Top = triangle19_1.Top
                                            triangle19_4.Left = triangle19_1.Left
                                            triangle19_4.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If

                            End If
                        Next

                    Next

                Next

            End If
            ' The overlap check against placed even-suffixed pieces is repeated for the below
            ' position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle19_4.Top = ctrl4.Top And triangle19_4.Left = ctrl4.Left And ctrl4.Name <> "triangle19_4" Then
                                    triangle19_4.Enabled = True
                                    triangle19_4.Top = triangle19_1.Top
                                    triangle19_4.Left = triangle19_1.Left
                                    triangle19_4.Enabled = True

                                    Exit Sub

                                End If

                            End If
                        End If

                    Next

                Next

            Next

            ' The rows are filled for the below placement. Row one pairs chiffre2b with chiffre1h,
            ' row two pairs chiffre3d with chiffre1g, and row three pairs chiffre4g with
            ' chiffre1d.
            If trg3 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2b
                    calc.chiffre2.Text = chiffre1h

                    calc.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If

                    calc.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If

                    calc.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If

                    calc.signe1.Text = ":"

                End If

                ' Row two uses the left-hand neighbour's number, under the same operator rules.
                If trd3 = 1 Then

                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If

                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If

                ' Row three uses the right-hand neighbour's chiffre4g.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4g
                        calc.chiffre6.Text = chiffre1d
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If

                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked and disabled as in the other two placements.
                If trd3 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If

                ' The nombrechiffre prefix goes on row one and on each row that was filled.
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' No placement matched, because nothing was in range or the piece was dropped near socle1.
        ' The piece returns to triangle19_1's position. Its Enabled state is not changed here,
        ' since no snap happened.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle19_4.Top = triangle19_1.Top
            triangle19_4.Left = triangle19_1.Left

        End If

        ' This is reached only by a placement that passed every check, because each rejection
        ' exits earlier. The counter grows by one per accepted drop, and compteur shows the new
        ' total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
