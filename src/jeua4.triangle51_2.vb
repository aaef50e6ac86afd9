' Handles the release of the draggable piece triangle51_2 on a board of triangle pieces in Panel1.
' It tries to snap the piece against a piece already placed, that is, a disabled control with an
' odd suffix. It tries the spot right of that piece first, then the spot left of it, then the spot
' below it, and a contact counts only when the colour code of the touching side allows it. After a
' snap it checks the piece's other two sides against exact neighbours and reads each neighbour's
' number through chiffrage, to pair with this piece's own side numbers 4, 5 and 1. A colour
' mismatch or a slot already taken by an even-suffix piece sends the piece back to triangle51_1's
' position and ends the handler. On success it opens a calculseul form with up to three operations
' built from those pairs and raises the placement counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over the piece, and the whole placement outcome is decided here.
    ''' Most failure paths leave through Exit Sub after moving the piece back to triangle51_1's Top
    ''' and Left, which serve as its home spot.
    ''' </summary>
    Private Sub triangle51_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle51_2.MouseUpEvent
        ' Right button hides this piece and shows triangle51_3 in front of it. The placement checks
        ' below do not run.
        If e.button = 2 Then
            triangle51_2.Visible = False
            triangle51_3.Visible = True
            triangle51_3.BringToFront()
            Exit Sub

        End If

        ' Only button 1 clears the drag flag. A release with any other button than 2 still goes
        ' through all the placement checks below without clearing it.
        If e.button = 1 Then
            _mouseDown = False 'stoppe déplacement
        End If

        ' The nine flags are reset on each release. trg1, trg2 and trg3 record the first contact
        ' for each of the three snap cases, trd* the second side and trh* the third side. The
        ' blocks after each scan test them to decide which rows the form gets.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers of this piece's own sides: 4 for the left side (g), 5 for the right side
        ' (d) and 1 for the top side (h). Each one is paired in the form with the number read from
        ' the neighbour side that touches it.
        chiffre1g = 4
        chiffre1d = 5
        chiffre1h = 1

        ' Case 1 tries to snap the piece to the right of a placed piece. Only names
        ' triangle{a}_{b} with odd b are scanned, so this piece (suffix _2) is never its own
        ' target. For each of the 183 names the whole of Panel1.Controls is walked to find the
        ' matching control.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is taken as a piece already placed. The Top test lets
                        ' a snap happen only while the dropped piece sits higher than one
                        ' triangle's height above socle1.
                        If ctrl.Enabled = False And (triangle51_2.Top < (socle1.Top - triangle1_1.Height)) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_3" gives "12_3" and the key "coul12_3d", which names the
                            ' right side of that placed piece. couleur_triangle is called with
                            ' this key in couleur1, and couleur is tested afterwards.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The snap window is ±10 px around the spot 30 px right of the placed
                            ' piece at the same Top. Example: a placed piece at Left 200, Top 100
                            ' and a drop at Left 236, Top 95 give 236−230=6 and 95−100=−5. Both
                            ' are in range, so the piece snaps to Left 230, Top 100.
                            If (triangle51_2.Top - ctrl.Top <= 10) And (triangle51_2.Top - ctrl.Top >= -10) And (triangle51_2.Left - (ctrl.Left + 30) <= 10) And (triangle51_2.Left - (ctrl.Left + 30) >= -10) Then

                                ' Right sides accept only colour codes 1 and 4. Any other code
                                ' sends the piece home and ends the handler at once, so cases 2
                                ' and 3 are never tried after a close but mismatched drop here.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre is the key chiffrage works from. After the call the
                                    ' number is read from chiffred and kept in chiffre2d for the
                                    ' first row of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred 'et on récupère le chiffre de triangle51 pour le multiplier par 4 (nombre de alvatra) ou par un autre nombre à rentrer dans la partie "quel nombre?"

                                    ' The snap sets exact coordinates, which the side checks below
                                    ' need because they compare positions with strict equality.
                                    triangle51_2.Top = ctrl.Top
                                    triangle51_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the same test
                                    ' the scans use to recognise placed pieces. The scan is not
                                    ' left here, so the remaining names are still compared against
                                    ' the new position.
                                    triangle51_2.Enabled = False
                                    trg1 = 1

                                Else 'retour à la position initiale
                                    ' The piece is sent home to triangle51_1's position, and Exit
                                    ' Sub skips every later check, including the form and the
                                    ' counter.
                                    triangle51_2.Top = triangle51_1.Top
                                    triangle51_2.Left = triangle51_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If

                Next
            Next
        Next

        'si on arrive à poser 51 alors, on vérifie tous les autres cas
        If trg1 = 1 Then

            ' Second side for case 1: look for a placed piece exactly 30 px to the right at the
            ' same Top. This works with exact equality because the snap has just aligned the piece
            ' to the 30 px grid.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The key ends in "g", the left side of that right-hand neighbour,
                                ' which touches this piece's right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If (triangle51_2.Left + 30 = ctrl2.Left) And (triangle51_2.Top = ctrl2.Top) Then

                                    ' Left sides accept codes 3 and 4. On a mismatch the piece
                                    ' goes home and is re-enabled, which undoes the Enabled =
                                    ' False set by the snap so the piece counts as loose again.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Kept in chiffre3g and paired later with chiffre1d (5) in
                                        ' the second row.
                                        chiffre3g = chiffreg  'et on récupère le chiffre de triangle51 pour le multiplier par 4 (nombre de alvatra) ou par un autre nombre à rentrer dans la partie "quel nombre?"
                                        trd1 = 1

                                    Else 'retour à la position initiale
                                        triangle51_2.Top = triangle51_1.Top
                                        triangle51_2.Left = triangle51_1.Left
                                        triangle51_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' Third side for case 1: a placed piece exactly 53 px higher at the same Left, that is,
        ' directly above. 53 is the vertical step between rows used throughout this handler.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' "b" names that piece's bottom side. Codes 1 to 4 all pass, so
                                ' the else branch runs only for other values of couleur.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If (triangle51_2.Top - 53 = ctrl3.Top) And (triangle51_2.Left = ctrl3.Left) Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' Paired later with chiffre1h (1) in the third row.
                                        chiffre4b = chiffreb  'et on récupère le chiffre de triangle51 pour le multiplier par 4 (nombre de alvatra) ou par un autre nombre à rentrer dans la partie "quel nombre?"
                                        trh1 = 1

                                    Else 'retour à la position initiale
                                        triangle51_2.Top = triangle51_1.Top
                                        triangle51_2.Left = triangle51_1.Left
                                        triangle51_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        'pour vérifier si il manque un triangle...
        For h = 1 To 61
            ' This is an occupancy check over even-suffix pieces (_2, _4, _6). If another placed
            ' one sits at exactly this piece's Top and Left, the spot is taken. The piece is then
            ' re-enabled and sent home, and the handler exits before any form opens or the counter
            ' moves. The check runs whether or not case 1 snapped.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the piece from matching itself, since it is also
                            ' an even-suffix control and is disabled after a snap.
                            If (triangle51_2.Top = ctrl4.Top) And (triangle51_2.Left = ctrl4.Left) And (ctrl4.Name <> "triangle51_2") Then
                                triangle51_2.Enabled = True
                                triangle51_2.Top = triangle51_1.Top
                                triangle51_2.Left = triangle51_1.Left
                                triangle51_2.Enabled = True 'éventuellement aller chercher position initiale.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'et on pose les calculs sur la feuille
        If trg1 = 1 Then
            ' A new calculseul form is created and shown modelessly for each successful placement.
            ' Its rows are filled after Show.
            Dim calculs = New calculseul
            calculs.Show()

            'cas +
            If operation = 1 Then
                ' operation picks the operator: 1 is addition, 2 subtraction, 3 multiplication and
                ' 4 division. The first row pairs the left neighbour's right-side number with this
                ' piece's left number (4).
                calculs.chiffre1.Text = chiffre2d
                calculs.chiffre2.Text = chiffre1g
                calculs.signe1.Text = "+"
                'cas -
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the difference is not negative.
                ' chiffre2d 7 gives "7 - 4" and chiffre2d 2 gives "4 - 2"; on a tie the else
                ' branch writes the two equal values.
                If chiffre2d > chiffre1g Then
                    calculs.chiffre1.Text = chiffre2d
                    calculs.chiffre2.Text = chiffre1g

                Else
                    calculs.chiffre1.Text = chiffre1g
                    calculs.chiffre2.Text = chiffre2d

                End If
                calculs.signe1.Text = "-"
                'cas x
            ElseIf operation = 3 Then
                ' Randomize seeds from the timer. 2*Rnd() lies in [0,2), so Int(... + 1) is 1 or 2
                ' with about even odds, and that value decides which factor is written first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calculs.chiffre1.Text = chiffre2d
                    calculs.chiffre2.Text = chiffre1g
                Else
                    calculs.chiffre1.Text = chiffre1g
                    calculs.chiffre2.Text = chiffre2d
                End If

                calculs.signe1.Text = "x"
                'cas : 1
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, so 8 and 4 give "8 :
                ' 4" whichever side the 8 came from.
                If chiffre2d > chiffre1g Then
                    calculs.chiffre1.Text = chiffre2d
                    calculs.chiffre2.Text = chiffre1g

                Else
                    calculs.chiffre1.Text = chiffre1g
                    calculs.chiffre2.Text = chiffre2d
                End If
                calculs.signe1.Text = ":"
            End If

            'cadre 2
            If trd1 = 1 Then

                'cas +
                If operation = 1 Then
                    ' Second row: the left side of the right-hand neighbour against this piece's
                    ' right number (5), with the same operator rules as the first row.
                    calculs.chiffre3.Text = chiffre3g
                    calculs.chiffre4.Text = chiffre1d
                    calculs.signe2.Text = "+"
                    'cas -
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculs.chiffre3.Text = chiffre3g
                        calculs.chiffre4.Text = chiffre1d

                    Else
                        calculs.chiffre3.Text = chiffre1d
                        calculs.chiffre4.Text = chiffre3g

                    End If
                    calculs.signe2.Text = "-"

                    'cas x
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculs.chiffre3.Text = chiffre3g
                        calculs.chiffre4.Text = chiffre1d
                    Else
                        calculs.chiffre3.Text = chiffre1d
                        calculs.chiffre4.Text = chiffre3g
                    End If

                    calculs.signe2.Text = "x"
                    'cas : 1
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculs.chiffre3.Text = chiffre3g
                        calculs.chiffre4.Text = chiffre1d

                    Else
                        calculs.chiffre3.Text = chiffre1d
                        calculs.chiffre4.Text = chiffre3g
                    End If
                    calculs.signe2.Text = ":"
                End If
            End If

            'cadre3

            If trh1 = 1 Then

                'cas +
                If operation = 1 Then
                    ' Third row: the bottom side of the piece above against this piece's top
                    ' number (1).
                    calculs.chiffre5.Text = chiffre4b
                    calculs.chiffre6.Text = chiffre1h
                    calculs.signe3.Text = "+"
                    'cas -
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculs.chiffre5.Text = chiffre4b
                        calculs.chiffre6.Text = chiffre1h

                    Else
                        calculs.chiffre5.Text = chiffre1h
                        calculs.chiffre6.Text = chiffre4b

                    End If
                    calculs.signe3.Text = "-"
                    'cas x
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculs.chiffre5.Text = chiffre4b
                        calculs.chiffre6.Text = chiffre1h
                    Else
                        calculs.chiffre5.Text = chiffre1h
                        calculs.chiffre6.Text = chiffre4b
                    End If

                    calculs.signe3.Text = "x"
                    'cas : 1
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculs.chiffre5.Text = chiffre4b
                        calculs.chiffre6.Text = chiffre1h

                    Else
                        calculs.chiffre5.Text = chiffre1h
                        calculs.chiffre6.Text = chiffre4b
                    End If
                    calculs.signe3.Text = ":"
                End If
            End If


            ' A side with no contact gets "/" in its operands and in its result box. The box is
            ' disabled so nothing can be typed there.
            If trd1 = 0 Then
                calculs.chiffre3.Text = "/"
                calculs.chiffre4.Text = "/"
                calculs.resultat2.Text = "/"
                calculs.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculs.chiffre5.Text = "/"
                calculs.chiffre6.Text = "/"
                calculs.resultat3.Text = "/"
                calculs.resultat3.Enabled = False
            End If

            ' With neither extra side found only the first row exists, so the total box is filled
            ' with "/" and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculs.total.Text = "/"
                calculs.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each existing row's two operand labels get the prefix
            ' nombrechiffre followed by " x". Rows 2 and 3 get it only if their side was found.
            If chiffremultiple = 1 Then
                calculs.m1.Text = nombrechiffre & " x"
                calculs.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calculs.m3.Text = nombrechiffre & " x"
                    calculs.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calculs.m5.Text = nombrechiffre & " x"
                    calculs.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ''5EME CAS, on pose à gauche
        If trg1 = 0 Then 'autorise à gauche 
            ' Case 2 runs only when case 1 found no snap. It uses the same scan, but the target is
            ' 30 px left of a placed piece, whose left side ("g") touches this piece's right side.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And (triangle51_2.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: a placed piece at Left 200, Top 100 and a drop at Left
                                ' 178, Top 104 give 178−170=8 and 4. Both are within ±10, so the
                                ' piece snaps to Left 170, Top 100.
                                If (triangle51_2.Top - ctrl.Top <= 10) And (triangle51_2.Top - ctrl.Top >= -10) And (triangle51_2.Left - (ctrl.Left - 30) <= 10) And (triangle51_2.Left - (ctrl.Left - 30) >= -10) Then

                                    ' Left sides accept codes 3 and 4, as in the second-side check
                                    ' of case 1; a mismatch ends the handler at once, so case 3 is
                                    ' not tried.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' Kept in chiffre2g for the first row of case 2, paired
                                        ' with chiffre1d (5).
                                        chiffre2g = chiffreg 'et on récupère le chiffre de triangle51 pour le multiplier par 4 (nombre de alvatra) ou par un autre nombre à rentrer dans la partie "quel nombre?"
                                        triangle51_2.Top = ctrl.Top
                                        triangle51_2.Left = ctrl.Left - 30
                                        triangle51_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this case, and nothing else in
                                        ' this handler reads it.
                                        gauche = 1

                                    Else 'retour à la position initiale
                                        triangle51_2.Top = triangle51_1.Top
                                        triangle51_2.Left = triangle51_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next
                Next
            Next

            'si on arrive à poser 51 alors, on vérifie tous les autres cas
            If trg2 = 1 Then

                ' Second side for case 2 is a placed piece exactly 30 px to the left. Its right
                ' side ("d") touches this piece's left side, so codes 1 and 4 apply.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle51_2.Left - 30 = ctrl2.Left) And (triangle51_2.Top = ctrl2.Top) Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' Kept in chiffre3d and paired later with chiffre1g
                                            ' (4).
                                            chiffre3d = chiffred   'et on récupère le chiffre de triangle51 pour le multiplier par 4 (nombre de alvatra) ou par un autre nombre à rentrer dans la partie "quel nombre?"
                                            trd2 = 1

                                        Else 'retour à la position initiale
                                            triangle51_2.Top = triangle51_1.Top
                                            triangle51_2.Left = triangle51_1.Left
                                            triangle51_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Third side for case 2 is the same check as in case 1 for a piece directly above,
            ' writing chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If (triangle51_2.Top - 53 = ctrl3.Top) And (triangle51_2.Left = ctrl3.Left) Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb  'et on récupère le chiffre de triangle51 pour le multiplier par 4 (nombre de alvatra) ou par un autre nombre à rentrer dans la partie "quel nombre?"
                                            trh2 = 1

                                        Else 'retour à la position initiale
                                            triangle51_2.Top = triangle51_1.Top
                                            triangle51_2.Left = triangle51_1.Left
                                            triangle51_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If


            'pour vérifier si il manque un triangle...
            For h = 1 To 61
                ' Same occupancy check as after case 1; a hit sends the piece home before the form
                ' for case 2 is built.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle51_2.Top = ctrl4.Top) And (triangle51_2.Left = ctrl4.Left) And (ctrl4.Name <> "triangle51_2") Then
                                    triangle51_2.Enabled = True
                                    triangle51_2.Top = triangle51_1.Top
                                    triangle51_2.Left = triangle51_1.Left
                                    triangle51_2.Enabled = True 'éventuellement aller chercher position initiale.
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'et on pose les calculs sur la feuille
            If trg2 = 1 Then
                ' Form for case 2 uses the same operator rules. The first row pairs chiffre2g with
                ' chiffre1d (5), the second chiffre3d with chiffre1g (4), and the third chiffre4b
                ' with chiffre1h (1).
                Dim calculs = New calculseul
                calculs.Show()

                'cas +
                If operation = 1 Then
                    calculs.chiffre1.Text = chiffre2g
                    calculs.chiffre2.Text = chiffre1d
                    calculs.signe1.Text = "+"
                    'cas -
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculs.chiffre1.Text = chiffre2g
                        calculs.chiffre2.Text = chiffre1d

                    Else
                        calculs.chiffre1.Text = chiffre1d
                        calculs.chiffre2.Text = chiffre2g

                    End If
                    calculs.signe1.Text = "-"
                    'cas x
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculs.chiffre1.Text = chiffre2g
                        calculs.chiffre2.Text = chiffre1d
                    Else
                        calculs.chiffre1.Text = chiffre1d
                        calculs.chiffre2.Text = chiffre2g
                    End If

                    calculs.signe1.Text = "x"

                    'cas : 1
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculs.chiffre1.Text = chiffre2g
                        calculs.chiffre2.Text = chiffre1d

                    Else
                        calculs.chiffre1.Text = chiffre1d
                        calculs.chiffre2.Text = chiffre2g
                    End If
                    calculs.signe1.Text = ":"
                End If


                'cadre 2
                If trd2 = 1 Then

                    'cas +
                    If operation = 1 Then
                        calculs.chiffre3.Text = chiffre3d
                        calculs.chiffre4.Text = chiffre1g
                        calculs.signe2.Text = "+"
                        'cas -
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g

                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d

                        End If
                        calculs.signe2.Text = "-"
                        'cas x
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If

                        calculs.signe2.Text = "x"
                        'cas : 1
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g

                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = ":"
                    End If
                End If

                'cadre3
                If trh2 = 1 Then

                    'cas +
                    If operation = 1 Then
                        calculs.chiffre5.Text = chiffre4b
                        calculs.chiffre6.Text = chiffre1h
                        calculs.signe3.Text = "+"
                        'cas -
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculs.chiffre5.Text = chiffre4b
                            calculs.chiffre6.Text = chiffre1h

                        Else
                            calculs.chiffre5.Text = chiffre1h
                            calculs.chiffre6.Text = chiffre4b

                        End If
                        calculs.signe3.Text = "-"
                        'cas x
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculs.chiffre5.Text = chiffre4b
                            calculs.chiffre6.Text = chiffre1h
                        Else
                            calculs.chiffre5.Text = chiffre1h
                            calculs.chiffre6.Text = chiffre4b
                        End If

                        calculs.signe3.Text = "x"

                        'cas : 1
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculs.chiffre5.Text = chiffre4b
                            calculs.chiffre6.Text = chiffre1h

                        Else
                            calculs.chiffre5.Text = chiffre1h
                            calculs.chiffre6.Text = chiffre4b
                        End If
                        calculs.signe3.Text = ":"
                    End If
                End If

                ' Same "/" filling and disabling as for case 1, driven by trd2 and trh2.
                If trd2 = 0 Then
                    calculs.chiffre3.Text = "/"
                    calculs.chiffre4.Text = "/"
                    calculs.resultat2.Text = "/"
                    calculs.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculs.chiffre5.Text = "/"
                    calculs.chiffre6.Text = "/"
                    calculs.resultat3.Text = "/"
                    calculs.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculs.total.Text = "/"
                    calculs.total.Enabled = False
                End If

                ' Same nombrechiffre prefixes as in case 1, limited to the rows case 2 found.
                If chiffremultiple = 1 Then
                    calculs.m1.Text = nombrechiffre & " x"
                    calculs.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calculs.m3.Text = nombrechiffre & " x"
                        calculs.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calculs.m5.Text = nombrechiffre & " x"
                        calculs.m6.Text = nombrechiffre & " x"

                    End If
                End If

            End If
        End If

        'cas 6
        If trg1 = 0 And trg2 = 0 Then ' trouve à droite
            ' Case 3 runs only when both earlier cases failed. The piece snaps directly below a
            ' placed piece, so the key uses that piece's bottom side ("b") and every code from 1
            ' to 4 is accepted.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And (triangle51_2.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The window is centred 53 px below the placed piece at the same
                                ' Left. Example: a placed piece at Top 100, Left 200 and a drop at
                                ' Top 160, Left 195 give 160−100−53=7 and −5. The piece snaps to
                                ' Top 153, Left 200.
                                If (triangle51_2.Top - ctrl.Top - 53 <= 10) And (triangle51_2.Top - ctrl.Top - 53 >= -10) And (triangle51_2.Left - ctrl.Left <= 10) And (triangle51_2.Left - ctrl.Left >= -10) Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' Kept in chiffre2b and paired in the first row with this
                                        ' piece's top number (1).
                                        chiffre2b = chiffreb 'et on récupère le chiffre de triangle51 pour le multiplier par 4 (nombre de alvatra) ou par un autre nombre à rentrer dans la partie "quel nombre?"
                                        triangle51_2.Top = ctrl.Top + 53
                                        triangle51_2.Left = ctrl.Left
                                        triangle51_2.Enabled = False
                                        trg3 = 1

                                    Else 'retour à la position initiale
                                        triangle51_2.Top = triangle51_1.Top
                                        triangle51_2.Left = triangle51_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            'si on arrive à poser 51 alors, on vérifie tous les autres cas
            If trg3 = 1 Then

                ' Second side for case 3 is a placed piece 30 px to the left. Its right side ("d")
                ' is checked with codes 1 and 4, and the result is stored in chiffre3d and trd3.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle51_2.Left - 30 = ctrl2.Left) And (triangle51_2.Top = ctrl2.Top) Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred  'et on récupère le chiffre de triangle51 pour le multiplier par 4 (nombre de alvatra) ou par un autre nombre à rentrer dans la partie "quel nombre?"
                                            trd3 = 1

                                        Else 'retour à la position initiale
                                            triangle51_2.Top = triangle51_1.Top
                                            triangle51_2.Left = triangle51_1.Left
                                            triangle51_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If


            ' Third side for case 3 is the right-hand neighbour, not a piece above, because the
            ' piece above is the one this piece just snapped under. That neighbour's left side
            ' ("g") is checked with codes 3 and 4.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If (triangle51_2.Left + 30 = ctrl3.Left) And (triangle51_2.Top = ctrl3.Top) Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' Kept in chiffre4g and paired in the third row with
                                            ' chiffre1d (5).
                                            chiffre4g = chiffreg 'et on récupère le chiffre de triangle51 pour le multiplier par 4 (nombre de alvatra) ou par un autre nombre à rentrer dans la partie "quel nombre?"
                                            trh3 = 1

                                        Else 'retour à la position initiale
                                            triangle51_2.Top = triangle51_1.Top
                                            triangle51_2.Left = triangle51_1.Left
                                            triangle51_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            'pour vérifier si il manque un triangle...
            For h = 1 To 61
                ' Same occupancy check as in the other two cases.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle51_2.Top = ctrl4.Top) And (triangle51_2.Left = ctrl4.Left) And (ctrl4.Name <> "triangle51_2") Then
                                    triangle51_2.Enabled = True
                                    triangle51_2.Top = triangle51_1.Top
                                    triangle51_2.Left = triangle51_1.Left
                                    triangle51_2.Enabled = True  'éventuellement aller chercher position initiale.
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'et on pose les calculs sur la feuille
            If trg3 = 1 Then
                ' Form for case 3 uses the same operator rules. The first row pairs chiffre2b with
                ' chiffre1h (1), the second chiffre3d with chiffre1g (4), and the third chiffre4g
                ' with chiffre1d (5).
                Dim calculs = New calculseul
                calculs.Show()

                'cas +
                If operation = 1 Then
                    calculs.chiffre1.Text = chiffre2b
                    calculs.chiffre2.Text = chiffre1h
                    calculs.signe1.Text = "+"
                    'cas -
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculs.chiffre1.Text = chiffre2b
                        calculs.chiffre2.Text = chiffre1h

                    Else
                        calculs.chiffre1.Text = chiffre1h
                        calculs.chiffre2.Text = chiffre2b

                    End If
                    calculs.signe1.Text = "-"
                    'cas x
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculs.chiffre1.Text = chiffre2b
                        calculs.chiffre2.Text = chiffre1h
                    Else
                        calculs.chiffre1.Text = chiffre1h
                        calculs.chiffre2.Text = chiffre2b
                    End If

                    calculs.signe1.Text = "x"

                    'cas : 1
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculs.chiffre1.Text = chiffre2b
                        calculs.chiffre2.Text = chiffre1h

                    Else
                        calculs.chiffre1.Text = chiffre1h
                        calculs.chiffre2.Text = chiffre2b
                    End If
                    calculs.signe1.Text = ":"
                End If


                'cadre 2
                If trd3 = 1 Then

                    'cas +
                    If operation = 1 Then
                        calculs.chiffre3.Text = chiffre3d
                        calculs.chiffre4.Text = chiffre1g
                        calculs.signe2.Text = "+"
                        'cas -
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g

                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d

                        End If
                        calculs.signe2.Text = "-"
                        'cas x
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If

                        calculs.signe2.Text = "x"

                        'cas : 1
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g

                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = ":"
                    End If
                End If

                'cadre3
                If trh3 = 1 Then

                    'cas +
                    If operation = 1 Then
                        calculs.chiffre5.Text = chiffre4g
                        calculs.chiffre6.Text = chiffre1d
                        calculs.signe3.Text = "+"
                        'cas -
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculs.chiffre5.Text = chiffre4g
                            calculs.chiffre6.Text = chiffre1d

                        Else
                            calculs.chiffre5.Text = chiffre1d
                            calculs.chiffre6.Text = chiffre4g

                        End If
                        calculs.signe3.Text = "-"
                        'cas x
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculs.chiffre5.Text = chiffre4g
                            calculs.chiffre6.Text = chiffre1d
                        Else
                            calculs.chiffre5.Text = chiffre1d
                            calculs.chiffre6.Text = chiffre4g
                        End If

                        calculs.signe3.Text = "x"
                        'cas : 1
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculs.chiffre5.Text = chiffre4g
                            calculs.chiffre6.Text = chiffre1d

                        Else
                            calculs.chiffre5.Text = chiffre1d
                            calculs.chiffre6.Text = chiffre4g
                        End If
                        calculs.signe3.Text = ":"
                    End If
                End If


                ' Same "/" filling and disabling, driven by trd3 and trh3.
                If trd3 = 0 Then
                    calculs.chiffre3.Text = "/"
                    calculs.chiffre4.Text = "/"
                    calculs.resultat2.Text = "/"
                    calculs.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculs.chiffre5.Text = "/"
                    calculs.chiffre6.Text = "/"
                    calculs.resultat3.Text = "/"
                    calculs.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculs.total.Text = "/"
                    calculs.total.Enabled = False
                End If

                ' Same nombrechiffre prefixes, limited to the rows case 3 found.
                If chiffremultiple = 1 Then
                    calculs.m1.Text = nombrechiffre & " x"
                    calculs.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calculs.m3.Text = nombrechiffre & " x"
                        calculs.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calculs.m5.Text = nombrechiffre & " x"
                        calculs.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Reached when no case snapped. The piece is moved back to triangle51_1's position and,
        ' never having been disabled, still counts as loose.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle51_2.Top = triangle51_1.Top
            triangle51_2.Left = triangle51_1.Left
        End If

        ' The three cases exclude one another, and every failure path exits earlier. Each
        ' successful placement therefore adds one to compteurtriangle, and the new value is shown
        ' in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
