' Handles the release of the draggable piece triangle18_4 on Panel1. On release it tries to snap
' the piece against a piece already placed, checks that each touching edge carries an accepted
' colour code, and opens a calculseul form with one to three arithmetic exercises. Each exercise
' pairs the number on a neighbour's facing edge with one of this piece's own numbers. Placed
' pieces are marked by Enabled = False, and every search walks the controls named triangleN_M for
' N from 1 to 61, so disabling this piece is what lets later drops find it as a neighbour. Three
' anchoring modes are tried in priority order: to the right of a piece, to its left, then below
' it. Each mode runs only if the earlier ones did not anchor, and each is followed by
' extra-neighbour searches and an overlap check. A colour mismatch or an overlap sends the piece
' back to triangle18_1's position and leaves at once.
Partial Public Class jeua4
    Inherits Form

#Region "jeu simplifie"
    ''' <summary>
    ''' Placement runs on every button release but a right one. Button 2 swaps this piece for
    ''' triangle18_5 and button 1 ends the drag; after button 1 the search below uses triangle18_4's
    ''' current position.
    ''' </summary>
    Private Sub triangle18_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle18_4.MouseUpEvent
        ' Button 2 swaps the visible piece and returns before the flags are reset, so the tr flags
        ' and the chiffre values keep whatever the previous release left in them.
        If e.button = 2 Then
            triangle18_4.Visible = False
            triangle18_5.Visible = True
            ' Bringing the swapped-in piece to the front keeps it on top of the other controls
            ' that share Panel1.
            triangle18_5.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. A release with any button other than 1 or 2 still runs
        ' the whole placement below but leaves the drag flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' The nine flags record what this release finds. trg1, trg2 and trg3 mean the piece was
        ' anchored in mode 1, 2 or 3. The matching trd and trh flags mean a second or third
        ' neighbour also matched in that mode. They are reset here so that a previous drop cannot
        ' leak into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge numbers. Each exercise pairs one of them with the number
        ' read from the facing edge of a neighbour; for example, mode 1 pairs chiffre2d with
        ' chiffre1g, which is 9.
        chiffre1g = 9
        chiffre1d = 3  'var dcim 3
        chiffre1h = 9
        ' Mode 1 looks for a placed piece whose right side this piece sits against. Only odd
        ' suffixes 1, 3 and 5 are scanned, so triangle18_4 itself, with suffix 4, is never a
        ' candidate. Each name is rebuilt and then matched against every control of Panel1, so a
        ' name with no control behind it is simply skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        'triangle en dessous à gauche
                        If Not ctrl.Enabled And triangle18_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the eight letters of "triangle", so
                            ' "triangle7_3" gives the key "coul7_3d". The trailing letter picks
                            ' the side of that piece: d is its right side, g its left, and b the
                            ' side checked for pieces stacked 53 pixels apart.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every disabled candidate, even one outside
                            ' the snap window. The colour test below reads couleur, which this
                            ' handler never assigns, so couleur1 has to be set before the call.
                            couleur_triangle()
                            ' Snap window: the piece must lie within 10 pixels, either way, of the
                            ' spot at the candidate's Top and 30 pixels to its right. Example:
                            ' with a candidate at Left 200, Top 100 and this piece at Left 236,
                            ' Top 95, the offsets are 236 - 230 = 6 and 95 - 100 = -5, so the
                            ' piece snaps to Left 230, Top 100.
                            If triangle18_4.Top - ctrl.Top <= 10 And triangle18_4.Top - ctrl.Top >= -10 And triangle18_4.Left - (ctrl.Left + 30) <= 10 And triangle18_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 3 and 4 on the candidate's d side accept the piece.
                                ' Any other code inside the window rejects the drop outright, even
                                ' if another candidate would have matched.
                                If couleur = 3 Or couleur = 4 Then 'trame bleu et multicolore
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage gets the same key that was used for the colour,
                                    ' and its result is read back from chiffred. Row 1 of the mode
                                    ' 1 form then uses that value as the neighbour's number.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle18_4.Top = ctrl.Top
                                    triangle18_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed for every later search.
                                    ' The overlap check below has to exclude this piece by name,
                                    ' because once snapped it is disabled at exactly its own
                                    ' position.
                                    triangle18_4.Enabled = False
                                    ' The loops keep scanning after a snap. A later candidate
                                    ' whose window still contains the new position snaps the piece
                                    ' again and overwrites chiffre2d, or sends it back if its code
                                    ' does not match.
                                    trg1 = 1
                                Else
                                    'retour à sa place initiale
                                    triangle18_4.Top = triangle18_1.Top
                                    triangle18_4.Left = triangle18_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbour in mode 1: a placed piece exactly 30 pixels to the right at the same
        ' Top, checked on its g side. Exact equality is used here rather than the 10-pixel window,
        ' so only a piece already sitting on that precise spot counts.
        If trg1 = 1 Then ' si un triangle a été placé on shifte à gauche
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            'On cherche à verifier s'il y a un trangle placé à droite du triangle en cours de déplacement
                            If Not ctrl2.Enabled Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle18_4.Left + 30 = ctrl2.Left And triangle18_4.Top = ctrl2.Top Then
                                    ' A touching neighbour whose code is neither 2 nor 4 undoes
                                    ' the placement. The piece is re-enabled and returned, so one
                                    ' bad edge cancels the whole drop, including the snap already
                                    ' made.
                                    If couleur = 2 Or couleur = 4 Then 'trame rouge et multicolore
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the neighbour's operand in row 2,
                                        ' where it is paired with this piece's right number
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        'retour à sa place initiale
                                        triangle18_4.Top = triangle18_1.Top
                                        triangle18_4.Left = triangle18_1.Left
                                        triangle18_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third neighbour in mode 1: a placed piece at the same Left whose Top is exactly 53 less,
        ' checked on its b side with codes 1 or 4. For example, with this piece snapped at Top
        ' 153, a piece at Top 100 on the same Left is examined.
        If trg1 = 1 Then 'si aucun triangle n'est placé pas la peine de chercher
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            'On cherche à verifier s'il y a un trangle placé en bas du triangle en cours de déplacement
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle18_4.Top - 53 = ctrl3.Top And triangle18_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then  'trame jaune et multicolore
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' Mode 2 assigns chiffre4b the same way. Its third search
                                        ' runs only when trg1 = 1, and mode 2 runs only when trg1
                                        ' = 0, so the two never write this value in the same
                                        ' release.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        'retour à sa place initiale
                                        triangle18_4.Top = triangle18_1.Top
                                        triangle18_4.Left = triangle18_1.Left
                                        triangle18_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'Si aucun triangle n'est placé sous celui là quitte la sub

        For h = 1 To 61
            ' Overlap check: even suffixes 2, 4 and 6 are scanned for a placed piece at exactly
            ' this piece's Top and Left. It runs whether or not mode 1 anchored the piece. When
            ' trg1 is 0, a match here exits before modes 2 and 3 are ever tried.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            If triangle18_4.Top = ctrl4.Top And triangle18_4.Left = ctrl4.Left And ctrl4.Name <> "triangle18_4" Then
                                triangle18_4.Enabled = True
                                'retour à sa place initiale
                                triangle18_4.Top = triangle18_1.Top
                                triangle18_4.Left = triangle18_1.Left
                                triangle18_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Each successful mode 1 drop opens a new calculseul form. The value of operation picks
        ' the sign: 1 plus, 2 minus, 3 times, 4 divide. Any other value leaves the operand and
        ' sign boxes of the filled rows empty.
        If trg1 = 1 Then
            Dim f1 As New calculseul
            ' The form is shown before its boxes are filled; the assignments that follow write
            ' into the form that is already open.
            f1.Show()
            If operation = 1 Then
                f1.chiffre1.Text = chiffre2d
                f1.chiffre2.Text = chiffre1g
                f1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first, so the exercise has a non-negative
                ' result. For example, chiffre2d = 7 against chiffre1g = 9 shows 9 - 7. On a tie
                ' the else branch puts this piece's number first, which gives the same exercise.
                If chiffre2d > chiffre1g Then
                    f1.chiffre1.Text = chiffre2d
                    f1.chiffre2.Text = chiffre1g
                Else
                    f1.chiffre1.Text = chiffre1g
                    f1.chiffre2.Text = chiffre2d
                End If
                f1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2 with equal odds. It only decides which factor is shown first. Randomize
                ' reseeds from the system timer on every call.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    f1.chiffre1.Text = chiffre2d
                    f1.chiffre2.Text = chiffre1g
                Else
                    f1.chiffre1.Text = chiffre1g
                    f1.chiffre2.Text = chiffre2d
                End If
                f1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction; for example, 3 and 9
                ' shows 9 : 3.
                If chiffre2d > chiffre1g Then
                    f1.chiffre1.Text = chiffre2d
                    f1.chiffre2.Text = chiffre1g
                Else
                    f1.chiffre1.Text = chiffre1g
                    f1.chiffre2.Text = chiffre2d
                End If
                f1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour matched. It follows the same sign
            ' and ordering rules as row 1, with chiffre3g against chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    f1.chiffre3.Text = chiffre3g
                    f1.chiffre4.Text = chiffre1d
                    f1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        f1.chiffre3.Text = chiffre3g
                        f1.chiffre4.Text = chiffre1d
                    Else
                        f1.chiffre3.Text = chiffre1d
                        f1.chiffre4.Text = chiffre3g
                    End If
                    f1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        f1.chiffre3.Text = chiffre3g
                        f1.chiffre4.Text = chiffre1d
                    Else
                        f1.chiffre3.Text = chiffre1d
                        f1.chiffre4.Text = chiffre3g
                    End If
                    f1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        f1.chiffre3.Text = chiffre3g
                        f1.chiffre4.Text = chiffre1d
                    Else
                        f1.chiffre3.Text = chiffre1d
                        f1.chiffre4.Text = chiffre3g
                    End If
                    f1.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the b-side number chiffre4b with this piece's chiffre1h, again putting
            ' the larger number first for minus and divide.
            If trh1 = 1 Then
                If operation = 1 Then
                    f1.chiffre5.Text = chiffre4b
                    f1.chiffre6.Text = chiffre1h
                    f1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        f1.chiffre5.Text = chiffre4b
                        f1.chiffre6.Text = chiffre1h
                    Else
                        f1.chiffre5.Text = chiffre1h
                        f1.chiffre6.Text = chiffre4b
                    End If
                    f1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        f1.chiffre5.Text = chiffre4b
                        f1.chiffre6.Text = chiffre1h
                    Else
                        f1.chiffre5.Text = chiffre1h
                        f1.chiffre6.Text = chiffre4b
                    End If
                    f1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        f1.chiffre5.Text = chiffre4b
                        f1.chiffre6.Text = chiffre1h
                    Else
                        f1.chiffre5.Text = chiffre1h
                        f1.chiffre6.Text = chiffre4b
                    End If
                    f1.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in its operands and result, and its result box is
            ' disabled, so the form only asks for the exercises that exist.
            If trd1 = 0 Then
                f1.chiffre3.Text = "/"
                f1.chiffre4.Text = "/"
                f1.resultat2.Text = "/"
                f1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                f1.chiffre5.Text = "/"
                f1.chiffre6.Text = "/"
                f1.resultat3.Text = "/"
                f1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing; with at least one
            ' extra row it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                f1.total.Text = "/"
                f1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" in
            ' its two m labels. m3 to m6 follow the same row flags as the operands, so the labels
            ' of empty rows are left untouched.
            If chiffremultiple = 1 Then
                f1.m1.Text = nombrechiffre & " x"
                f1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    f1.m3.Text = nombrechiffre & " x"
                    f1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    f1.m5.Text = nombrechiffre & " x"
                    f1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Mode 2 is tried only when mode 1 did not anchor the piece. Here the piece goes to the
        ' left of a candidate, 30 pixels less than the candidate's Left, and the candidate's g
        ' side must carry code 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And triangle18_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is the same 10 pixels either way, centred on the
                                ' candidate's Left minus 30. Example: with a candidate at Left
                                ' 200, Top 100 and this piece at Left 178, Top 108, the offsets
                                ' are 178 - 170 = 8 and 108 - 100 = 8, so the piece snaps to Left
                                ' 170, Top 100.
                                If triangle18_4.Top - ctrl.Top <= 10 And triangle18_4.Top - ctrl.Top >= -10 And triangle18_4.Left - (ctrl.Left - 30) <= 10 And triangle18_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then 'trame rouge et multicolore
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g holds the neighbour's left-side number, which
                                        ' row 1 of the mode 2 form pairs with this piece's right
                                        ' number chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle18_4.Top = ctrl.Top
                                        triangle18_4.Left = ctrl.Left - 30
                                        triangle18_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        'retour à sa place initiale
                                        triangle18_4.Top = triangle18_1.Top
                                        triangle18_4.Left = triangle18_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'shift à droite fins et milieux

            If trg2 = 1 Then
                ' Second neighbour in mode 2: a placed piece exactly 30 pixels to the left at the
                ' same Top, checked on its d side with codes 3 or 4. Its number goes to chiffre3d
                ' and is paired with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                'On cherche à verifier s'il y a un trangle placé à gauche du triangle en cours de déplacement
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle18_4.Left - 30 = ctrl2.Left And triangle18_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then 'trame bleu et multicolore
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            'retour à sa place initiale
                                            triangle18_4.Top = triangle18_1.Top
                                            triangle18_4.Left = triangle18_1.Left
                                            triangle18_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            'shift haut


            If trg2 = 1 Then 'si aucun trg n'est placé pas la pein
                ' The third neighbour in mode 2 uses the same rule as in mode 1: same Left, Top
                ' exactly 53 less, b side, codes 1 or 4.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                'On cherche à verifier s'il y a un trangle placé en bas du triangle en cours de déplacement
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle18_4.Top - 53 = ctrl3.Top And triangle18_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then  'trame jaune et multicolore
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            'retour à sa place initiale
                                            triangle18_4.Top = triangle18_1.Top
                                            triangle18_4.Left = triangle18_1.Left
                                            triangle18_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap check as in mode 1, run after mode 2's searches, so a mode
            ' 2 snap onto a spot already held by a placed even-suffix piece is undone.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle18_4.Top = ctrl4.Top And triangle18_4.Left = ctrl4.Left And ctrl4.Name <> "triangle18_4" Then
                                    triangle18_4.Enabled = True
                                    'retour à sa place initiale
                                    triangle18_4.Top = triangle18_1.Top
                                    triangle18_4.Left = triangle18_1.Left
                                    triangle18_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The mode 2 form pairs chiffre2g with chiffre1d in row 1, chiffre3d with chiffre1g in
            ' row 2, and chiffre4b with chiffre1h in row 3, under the same operation rules as mode
            ' 1.
            If trg2 = 1 Then
                Dim f2 As New calculseul
                f2.Show()
                If operation = 1 Then
                    f2.chiffre1.Text = chiffre2g
                    f2.chiffre2.Text = chiffre1d
                    f2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, under operation 2, chiffre2g = 5 against chiffre1d = 3 shows 5
                    ' - 3, while 2 against 3 shows 3 - 2.
                    If chiffre2g > chiffre1d Then
                        f2.chiffre1.Text = chiffre2g
                        f2.chiffre2.Text = chiffre1d
                    Else
                        f2.chiffre1.Text = chiffre1d
                        f2.chiffre2.Text = chiffre2g
                    End If
                    f2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        f2.chiffre1.Text = chiffre2g
                        f2.chiffre2.Text = chiffre1d
                    Else
                        f2.chiffre1.Text = chiffre1d
                        f2.chiffre2.Text = chiffre2g
                    End If
                    f2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        f2.chiffre1.Text = chiffre2g
                        f2.chiffre2.Text = chiffre1d
                    Else
                        f2.chiffre1.Text = chiffre1d
                        f2.chiffre2.Text = chiffre2g
                    End If
                    f2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        f2.chiffre3.Text = chiffre3d
                        f2.chiffre4.Text = chiffre1g
                        f2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            f2.chiffre3.Text = chiffre3d
                            f2.chiffre4.Text = chiffre1g
                        Else
                            f2.chiffre3.Text = chiffre1g
                            f2.chiffre4.Text = chiffre3d
                        End If
                        f2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            f2.chiffre3.Text = chiffre3d
                            f2.chiffre4.Text = chiffre1g
                        Else
                            f2.chiffre3.Text = chiffre1g
                            f2.chiffre4.Text = chiffre3d
                        End If
                        f2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            f2.chiffre3.Text = chiffre3d
                            f2.chiffre4.Text = chiffre1g
                        Else
                            f2.chiffre3.Text = chiffre1g
                            f2.chiffre4.Text = chiffre3d
                        End If
                        f2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        f2.chiffre5.Text = chiffre4b
                        f2.chiffre6.Text = chiffre1h
                        f2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            f2.chiffre5.Text = chiffre4b
                            f2.chiffre6.Text = chiffre1h
                        Else
                            f2.chiffre5.Text = chiffre1h
                            f2.chiffre6.Text = chiffre4b
                        End If
                        f2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            f2.chiffre5.Text = chiffre4b
                            f2.chiffre6.Text = chiffre1h
                        Else
                            f2.chiffre5.Text = chiffre1h
                            f2.chiffre6.Text = chiffre4b
                        End If
                        f2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            f2.chiffre5.Text = chiffre4b
                            f2.chiffre6.Text = chiffre1h
                        Else
                            f2.chiffre5.Text = chiffre1h
                            f2.chiffre6.Text = chiffre4b
                        End If
                        f2.signe3.Text = ":"
                    End If
                End If
                ' As in mode 1, each missing row is filled with "/" and its result box disabled,
                ' and the total is disabled only when both extra rows are missing.
                If trd2 = 0 Then
                    f2.chiffre3.Text = "/"
                    f2.chiffre4.Text = "/"
                    f2.resultat2.Text = "/"
                    f2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    f2.chiffre5.Text = "/"
                    f2.chiffre6.Text = "/"
                    f2.resultat3.Text = "/"
                    f2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    f2.total.Text = "/"
                    f2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    f2.m1.Text = nombrechiffre & " x"
                    f2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        f2.m3.Text = nombrechiffre & " x"
                        f2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        f2.m5.Text = nombrechiffre & " x"
                        f2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Mode 3 is tried only when neither side mode anchored the piece. The piece goes 53 pixels
        ' below a candidate at the same Left, and the candidate's b side must carry code 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And triangle18_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred on the candidate's Top plus 53. Example:
                                ' with a candidate at Top 100, Left 200 and this piece at Top 160,
                                ' Left 195, the offsets are 160 - 100 - 53 = 7 and 195 - 200 = -5,
                                ' so the piece snaps to Top 153, Left 200.
                                If triangle18_4.Top - ctrl.Top - 53 <= 10 And triangle18_4.Top - ctrl.Top - 53 >= -10 And triangle18_4.Left - ctrl.Left <= 10 And triangle18_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then 'trame jaune et multicolore
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle18_4.Top = ctrl.Top + 53
                                        triangle18_4.Left = ctrl.Left
                                        triangle18_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        'retour à sa place initiale
                                        triangle18_4.Top = triangle18_1.Top
                                        triangle18_4.Left = triangle18_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Extra neighbours in mode 3 sit at the same Top. First comes a piece exactly 30
            ' pixels to the left, checked on its d side with codes 3 or 4; its number goes into
            ' chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            'On cherche à verifier s'il y a un trangle placé à gauche du triangle en cours de déplacement
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle18_4.Left - 30 = ctrl2.Left And triangle18_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then 'trame bleu et multicolor
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            'retour à sa place initiale
                                            triangle18_4.Top = triangle18_1.Top
                                            triangle18_4.Left = triangle18_1.Left
                                            triangle18_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Next comes a piece exactly 30 pixels to the right, checked on its g side with codes
            ' 2 or 4. In this mode trh3 and chiffre4g describe that right-hand neighbour, not one
            ' stacked above.
            If trg3 = 1 Then 'si aucun trg n'est placé pas la pein
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                'On cherche à verifier s'il y a un trangle placé à droite du triangle en cours de déplacement
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle18_4.Left + 30 = ctrl3.Left And triangle18_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then  'trame rouge et multicolore
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            'retour à sa place initiale
                                            triangle18_4.Top = triangle18_1.Top
                                            triangle18_4.Left = triangle18_1.Left
                                            triangle18_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated for mode 3. A match returns the piece and exits before
            ' any form is opened.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle18_4.Top = ctrl4.Top And triangle18_4.Left = ctrl4.Left And ctrl4.Name <> "triangle18_4" Then
                                    triangle18_4.Enabled = True
                                    'retour à sa place initiale
                                    triangle18_4.Top = triangle18_1.Top
                                    triangle18_4.Left = triangle18_1.Left
                                    triangle18_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The mode 3 form pairs chiffre2b with chiffre1h in row 1, chiffre3d with chiffre1g in
            ' row 2, and chiffre4g with chiffre1d in row 3.
            If trg3 = 1 Then
                Dim f3 As New calculseul
                f3.Show()
                If operation = 1 Then
                    f3.chiffre1.Text = chiffre2b
                    f3.chiffre2.Text = chiffre1h
                    f3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        f3.chiffre1.Text = chiffre2b
                        f3.chiffre2.Text = chiffre1h
                    Else
                        f3.chiffre1.Text = chiffre1h
                        f3.chiffre2.Text = chiffre2b
                    End If
                    f3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        f3.chiffre1.Text = chiffre2b
                        f3.chiffre2.Text = chiffre1h
                    Else
                        f3.chiffre1.Text = chiffre1h
                        f3.chiffre2.Text = chiffre2b
                    End If
                    f3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        f3.chiffre1.Text = chiffre2b
                        f3.chiffre2.Text = chiffre1h
                    Else
                        f3.chiffre1.Text = chiffre1h
                        f3.chiffre2.Text = chiffre2b
                    End If
                    f3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        f3.chiffre3.Text = chiffre3d
                        f3.chiffre4.Text = chiffre1g
                        f3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            f3.chiffre3.Text = chiffre3d
                            f3.chiffre4.Text = chiffre1g
                        Else
                            f3.chiffre3.Text = chiffre1g
                            f3.chiffre4.Text = chiffre3d
                        End If
                        f3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            f3.chiffre3.Text = chiffre3d
                            f3.chiffre4.Text = chiffre1g
                        Else
                            f3.chiffre3.Text = chiffre1g
                            f3.chiffre4.Text = chiffre3d
                        End If
                        f3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            f3.chiffre3.Text = chiffre3d
                            f3.chiffre4.Text = chiffre1g
                        Else
                            f3.chiffre3.Text = chiffre1g
                            f3.chiffre4.Text = chiffre3d
                        End If
                        f3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        f3.chiffre5.Text = chiffre4g
                        f3.chiffre6.Text = chiffre1d
                        f3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            f3.chiffre5.Text = chiffre4g
                            f3.chiffre6.Text = chiffre1d
                        Else
                            f3.chiffre5.Text = chiffre1d
                            f3.chiffre6.Text = chiffre4g
                        End If
                        f3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            f3.chiffre5.Text = chiffre4g
                            f3.chiffre6.Text = chiffre1d
                        Else
                            f3.chiffre5.Text = chiffre1d
                            f3.chiffre6.Text = chiffre4g
                        End If
                        f3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            f3.chiffre5.Text = chiffre4g
                            f3.chiffre6.Text = chiffre1d
                        Else
                            f3.chiffre5.Text = chiffre1d
                            f3.chiffre6.Text = chiffre4g
                        End If
                        f3.signe3.Text = ":"
                    End If
                End If
                ' As in the other modes, each missing row is filled with "/" and its result box
                ' disabled.
                If trd3 = 0 Then
                    f3.chiffre3.Text = "/"
                    f3.chiffre4.Text = "/"
                    f3.resultat2.Text = "/"
                    f3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    f3.chiffre5.Text = "/"
                    f3.chiffre6.Text = "/"
                    f3.resultat3.Text = "/"
                    f3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    f3.total.Text = "/"
                    f3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    f3.m1.Text = nombrechiffre & " x"
                    f3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        f3.m3.Text = nombrechiffre & " x"
                        f3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        f3.m5.Text = nombrechiffre & " x"
                        f3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' If no mode anchored the piece, it goes back to triangle18_1's position. This covers
        ' drops below the height limit and drops with no candidate inside any window. Enabled is
        ' left as it was on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle18_4.Top = triangle18_1.Top
            triangle18_4.Left = triangle18_1.Left
        End If
        ' The three modes exclude one another, so the counter grows by at most one per release. It
        ' is never incremented on any of the early exits above.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
#End Region

End Class
