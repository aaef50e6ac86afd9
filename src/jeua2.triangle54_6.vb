' Handles the release of the draggable triangle54_6: a right-click hides it and brings
' triangle54_1 forward, while any other release tries to attach it to a triangle already placed on
' Panel1. Three placement attempts run in a fixed order: a neighbour on the left, then one on the
' right, then one above. Each later attempt runs only while the earlier ones have set no trg flag.
' An accepted attempt snaps the piece onto the grid, disables it, and then looks for exactly
' aligned neighbours on its two other sides. Colours and numbers come through the shared variables
' couleur1/couleur and chiffre/chiffre*, set just before the calls to couleur_triangle and
' chiffrage and read just after them. A success opens a calculseul form with one to three number
' pairs laid out for the current operation and increments compteurtriangle, while a rejected
' colour or an occupied spot sends the piece back to triangle54_1's position.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The piece's Top and Left at the moment of release are the drop point, and every test below
    ''' compares them with the positions of controls found by name in Panel1. A button value other
    ''' than 1 or 2 passes both button tests and still runs the placement checks.
    ''' </summary>
    Private Sub triangle54_6_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle54_6.MouseUpEvent
        ' A right-click hides the dragged copy and shows triangle54_1 in its place. The handler
        ' leaves here, so no placement check below runs on a right-click.
        If e.button = 2 Then 'clic bouton droit

            ' Only visibility and z-order change on a right-click; the copy's position, its
            ' Enabled state and compteur keep whatever they had.
            triangle54_6.Visible = False
            triangle54_1.Visible = True 'le triangle s'efface
            triangle54_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. The right button has already left the handler,
        ' so any other button reaches the placement logic with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this piece's sides: 2 for g, 9 for d and 3 for h. Each
        ' neighbour's number is later paired with one of them. For example, a left neighbour's d
        ' number is paired with chiffre1g = 2.
        chiffre1g = 2
        chiffre1d = 9
        chiffre1h = 3
        '------------------------------------------------------------------------------------
        'TRIANGLE GAUCHE

        For a = 1 To 61
            ' b takes the values 1, 3 and 5, so only names with an odd suffix are tested, and
            ' triangle54_6 (suffix 6) never matches here. The three nested loops compare 183
            ' candidate names with every control in Panel1.
            For b = 1 To 5 Step 2
                ' With a = 12 and b = 3 the name is "triangle12_3"; names with no matching control
                ' are simply skipped.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then


                        ' A disabled control counts as a placed piece. The height test accepts a
                        ' drop only when its Top is more than triangle1_1.Height above socle1.Top.
                        ' For example, socle1.Top 500 with a height of 53 needs a Top below 447.
                        If ctrl.Enabled = False And triangle54_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_3" yields "coul12_3d". The d suffix is the one used for
                            ' a neighbour that lies to the left of the drop point.
                            couleur1 = "coul" & Mid(triangle, 9, 12) + "d"
                            ' couleur is tested right after this call, which runs with couleur1
                            ' just set. It runs for every disabled candidate, including ones far
                            ' from the drop point.
                            couleur_triangle() 'appel de la fonction

                            'superposition du triangle via la souris au triangle à gauche
                            If triangle54_6.Top - ctrl.Top <= 10 And triangle54_6.Top - ctrl.Top >= -10 And triangle54_6.Left - (ctrl.Left + 30) <= 10 And triangle54_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Reaching this line means the drop lies within 10 pixels of
                                ' (ctrl.Left + 30, ctrl.Top) on both axes. With ctrl at Left 200
                                ' and Top 100, a drop at Left 238 and Top 107 passes (8 and 7
                                ' pixels), but Left 241 fails (11 pixels). This side accepts
                                ' couleur values 1 to 4.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    ' chiffre gets the same key as couleur1, so chiffrage works on
                                    ' the same neighbour side, and its result is read from
                                    ' chiffred immediately afterwards.
                                    chiffre = "coul" & Mid(triangle, 9, 12) + "d"
                                    'appel de la fonction chiffre avec le paramètre chiffre qui récupère la variable couleur
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap to exactly ctrl.Left + 30 and ctrl.Top matters
                                    ' because the scans for the other two sides compare positions
                                    ' with strict equality, not with the 10-pixel tolerance.
                                    triangle54_6.Top = ctrl.Top : triangle54_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same state the
                                    ' scans use to recognise other placed pieces.
                                    triangle54_6.Enabled = False
                                    ' The loops do not stop at a match, so later candidates are
                                    ' still tested against the piece's new snapped position.
                                    trg1 = 1
                                Else
                                    ' A neighbour within range but with a colour outside 1 to 4
                                    ' sends the piece back to triangle54_1's position and ends the
                                    ' handler. No further attempt, no calculseul form and no count
                                    ' follow.
                                    triangle54_6.Top = triangle54_1.Top : triangle54_6.Left = triangle54_1.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next

            Next
        Next
        ' This runs only after a left neighbour was accepted, so the piece now sits on exact
        ' coordinates and strict equality works for the remaining sides.
        If trg1 = 1 Then


            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Enabled controls are free slots and are ignored; only placed pieces
                            ' are checked as neighbours.
                            If ctrl2.Enabled = False Then ' vérifie que la case est occupée

                                ' The g suffix is used for a piece lying exactly 30 pixels to the
                                ' right of this one.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) + "g"
                                couleur_triangle() 'appel fonction couleur

                                'superposition du triangle via la souris au triangle à gauche
                                If triangle54_6.Left + 30 = ctrl2.Left And triangle54_6.Top = ctrl2.Top Then

                                    ' The right-hand neighbour must match Left + 30 and Top
                                    ' exactly. Only couleur 1 or 4 is accepted on this side, which
                                    ' is a narrower set than the 1 to 4 allowed in the first scan.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) + "g"
                                        'appel de la fonction chiffre avec le paramètre chiffre qui récupère la variable couleur
                                        chiffrage()
                                        ' chiffre3g later becomes the second row of calculseul,
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' At this point the piece was already snapped and
                                        ' disabled, so this reject also re-enables it. trg1 stays
                                        ' 1, but the handler exits before any form or count.
                                        triangle54_6.Top = triangle54_1.Top : triangle54_6.Left = triangle54_1.Left
                                        triangle54_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This is the third side of the same attempt: a placed piece exactly 53 pixels higher,
        ' with the same Left.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then 'vérifie que la case est occupée

                                ' The b suffix is used for the piece lying directly above this
                                ' one.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()

                                'superposition du triangle via la souris au triangle en bas
                                If triangle54_6.Top - 53 = ctrl3.Top And triangle54_6.Left = ctrl3.Left Then

                                    ' For example, this piece at Top 153 matches a neighbour at
                                    ' Top 100 with the same Left. Only couleur 3 or 4 is accepted
                                    ' here.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) + "b"
                                        'appel de la fonction chiffre avec le paramètre chiffre qui récupère la variable couleur
                                        chiffrage()
                                        ' chiffre4b later becomes the third row, paired with
                                        ' chiffre1h = 3.
                                        chiffre4b = chiffreb
                                        trh1 = 1


                                    Else
                                        triangle54_6.Top = triangle54_1.Top : triangle54_6.Left = triangle54_1.Left 'le triangle revient à son emplacement d'origine s'il n'est pas à sa bonne place (ralenti l'exe)
                                        triangle54_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ''---------------------------------------------------------------------------------------------------------------
        'CAS OU AUCUN TRIANGLE N'EST PRESENT A GAUCHE NI AU DESSUS ---------------------------------------------------------------------------------------------

        For h = 1 To 61
            ' i takes the values 2, 4 and 6, so this check looks at even-suffix pieces. It runs
            ' whether or not trg1 was set, and it rejects a drop that lands exactly on an occupied
            ' spot.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test keeps the scan from matching triangle54_6 itself,
                            ' whose suffix 6 is even and whose position equals its own once it has
                            ' been snapped and disabled.
                            If triangle54_6.Top = ctrl4.Top And triangle54_6.Left = ctrl4.Left And ctrl4.Name <> "triangle54_6" Then
                                triangle54_6.Enabled = True 'réactive le triangle à déplacer
                                triangle54_6.Top = triangle54_1.Top : triangle54_6.Left = triangle54_1.Left 'le triangle revient à son emplacement d'origine s'il n'est pas à sa bonne place (ralenti l'exe)
                                triangle54_6.Enabled = True

                                ' Leaving here skips the form and the counter even when trg1 is 1,
                                ' so an overlap always cancels the placement.
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then


            ' Each accepted drop creates and shows a new calculseul form. Show does not block, so
            ' the labels filled below change a form that is already visible.
            Dim calc As New calculseul()
            calc.Show()

            '-------------------------------------------------------------------
            'TRIANGLE GAUCHE
            If operation = 1 Then

                ' For addition, the neighbour's d number comes first, followed by this piece's g
                ' number.
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            End If


            If operation = 2 Then 'si l'operation est une soustraction
                ' For subtraction, the greater value goes first. chiffre2d 7 against chiffre1g 2
                ' gives "7 - 2", while chiffre2d 1 gives "2 - 1". Equal values take the Else
                ' branch, which shows the same text.
                If chiffre2d > chiffre1g Then

                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d

                End If
                calc.signe1.Text = "-"
            End If


            If operation = 3 Then 'si l'operation est une multiplication

                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal chance. A result of 1 keeps the neighbour's number first, and 2
                ' swaps the factors. Randomize reseeds the generator from the system timer before
                ' each draw.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If

                calc.signe1.Text = "x"
            End If


            If operation = 4 Then 'si l'operation est une division

                ' Division uses the same ordering as subtraction: the operand that tests greater
                ' is written first, so the pair reads larger over smaller.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If


                calc.signe1.Text = ":"
            End If
            '-------------------------------------------------------------------
            'TRIANGLE BAS GAUCHE

            If trd1 = 1 Then 'si l'opération gauche a un résultat

                ' The second row pairs the right-hand neighbour's g number (chiffre3g) with this
                ' piece's d number (chiffre1d = 9), using the same per-operation layout as the
                ' first row.
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                End If


                If operation = 2 Then 'si l'opération est une soustraction

                    ' For example, chiffre3g 4 against chiffre1d 9 takes the Else branch and shows
                    ' "9 - 4".
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"
                End If


                If operation = 3 Then 'si l'opération est une multiplication


                    Randomize()
                    ' This is an independent draw, so the second row's factor order can differ
                    ' from the first row's.
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If

                    calc.signe2.Text = "x"
                End If


                If operation = 4 Then 'si l'operation est une division

                    ' As in the first row, the value that tests greater goes first.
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

            '-----------------------------------------------------------------------------------

            If trh1 = 1 Then

                ' The third row pairs the upper neighbour's b number (chiffre4b) with this piece's
                ' h number (chiffre1h = 3).
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4b
                    calc.chiffre6.Text = chiffre1h
                    calc.signe3.Text = "+"
                End If


                If operation = 2 Then 'si l'operation est une soustraction

                    ' For example, chiffre4b 8 gives "8 - 3", while chiffre4b 3 falls to the Else
                    ' branch and shows "3 - 3".
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "-"
                End If


                If operation = 3 Then 'si l'operation est une multiplication

                    Randomize()
                    ' This is another independent draw, just for the third row.
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If

                    calc.signe3.Text = "x"
                End If


                If operation = 4 Then 'si l'operation est une division

                    ' The division layout is the same as in the other rows.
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
            '-------------------------------------------------------------------
            'CAS OU SEUL LE TRIANGLE IMPLIQUE EN GAUCHE EST PRESENT

            If trd1 = 0 Then
                ' Without a right-hand neighbour, the second row shows "/" in every field, and
                ' resultat2 is disabled so nothing can be typed there.
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If

            If trh1 = 0 Then

                ' Without an upper neighbour, the third row is blanked out and locked the same
                ' way.
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If

            ' total is blanked out and disabled only when the first row is the sole active one. If
            ' either other row exists, it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If


            ' When chiffremultiple is 1, the multiplier labels of each active row get
            ' nombrechiffre followed by " x" (5 gives "5 x"). The m labels of rows marked "/" are
            ' left untouched.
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
        'ici le triangle semble complet à gauche
        '-----------------------------------------------------------------------------------
        '-----------------------------------------------------------------------------------
        '-----------------------------------------------------------------------------------
        '-----------------------------------------------------------------------------------
        'EN DESSOUS
        If trg1 = 0 Then


            ' This attempt mirrors the first one and is reached only when no left neighbour was
            ' accepted. Here the reference piece lies to the right, so the drop must be near
            ' ctrl.Left - 30.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And triangle54_6.Top < socle1.Top - triangle1_1.Height Then

                                ' The g suffix is used because the found piece sits to the right
                                ' of the drop point.
                                couleur1 = "coul" & Mid(triangle, 9, 12) + "g"
                                couleur_triangle() 'appel de la fonction

                                'superposition du triangle via la souris au triangle à gauche
                                If triangle54_6.Top - ctrl.Top <= 10 And triangle54_6.Top - ctrl.Top >= -10 And triangle54_6.Left - (ctrl.Left - 30) <= 10 And triangle54_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A neighbour at Left 230 and Top 100 accepts drops with Left
                                    ' 220 to 240 and Top 90 to 110. Only couleur 1 or 4 is allowed
                                    ' on this side.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) + "g"
                                        'appel de la fonction chiffre avec le paramètre chiffre qui récupère la variable couleur
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        ' As in the first attempt, the piece snaps exactly onto
                                        ' the grid so the following side scans can use strict
                                        ' equality.
                                        triangle54_6.Top = ctrl.Top : triangle54_6.Left = ctrl.Left - 30
                                        triangle54_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this attempt, and nothing in this
                                        ' handler reads it.
                                        gauche = 1
                                    Else
                                        triangle54_6.Top = triangle54_1.Top : triangle54_6.Left = triangle54_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next
            ' With a right neighbour accepted, the piece exactly 30 pixels to the left is looked
            ' up next using the d suffix.
            If trg2 = 1 Then


                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then ' vérifie que la case est occupée

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle() 'appel fonction couleur

                                    'superposition du triangle via la souris au triangle à gauche
                                    If triangle54_6.Left - 30 = ctrl2.Left And triangle54_6.Top = ctrl2.Top Then

                                        ' Any couleur from 1 to 4 is accepted for this left-hand
                                        ' piece, and its number is stored in chiffre3d.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) + "d"
                                            'appel de la fonction chiffre avec le paramètre chiffre qui récupère la variable couleur
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' This reject restores the origin position and Enabled
                                            ' state and exits, so no form or count happens.
                                            triangle54_6.Top = triangle54_1.Top : triangle54_6.Left = triangle54_1.Left
                                            triangle54_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The upper neighbour is checked exactly as in the first attempt, and it also writes
            ' chiffre4b, this time setting trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then 'vérifie que la case est occupée

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()

                                    'superposition du triangle via la souris au triangle en bas
                                    If triangle54_6.Top - 53 = ctrl3.Top And triangle54_6.Left = ctrl3.Left Then

                                        ' For example, this piece at Top 153 matches an upper
                                        ' piece at Top 100; only couleur 3 or 4 is accepted.
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) + "b"
                                            'appel de la fonction chiffre avec le paramètre chiffre qui récupère la variable couleur
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1


                                        Else
                                            triangle54_6.Top = triangle54_1.Top : triangle54_6.Left = triangle54_1.Left 'le triangle revient à son emplacement d'origine s'il n'est pas à sa bonne place (ralenti l'exe)
                                            triangle54_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ''---------------------------------------------------------------------------------------------------------------
            'CAS OU AUCUN TRIANGLE N'EST PRESENT A GAUCHE NI AU DESSUS ---------------------------------------------------------------------------------------------

            For h = 1 To 61
                ' The occupancy check runs again because this attempt may just have snapped the
                ' piece onto an even-suffix spot.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                ' The self-exclusion by name is needed here for the same reason as
                                ' in the first attempt.
                                If triangle54_6.Top = ctrl4.Top And triangle54_6.Left = ctrl4.Left And ctrl4.Name <> "triangle54_6" Then
                                    triangle54_6.Enabled = True 'réactive le triangle à déplacer
                                    triangle54_6.Top = triangle54_1.Top : triangle54_6.Left = triangle54_1.Left 'le triangle revient à son emplacement d'origine s'il n'est pas à sa bonne place (ralenti l'exe)
                                    triangle54_6.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then


                ' A separate calculseul form is filled for this attempt. At most one attempt
                ' reaches its form in a single drop.
                Dim calc As New calculseul()
                calc.Show()

                '-------------------------------------------------------------------
                'TRIANGLE GAUCHE
                If operation = 1 Then

                    ' The first row pairs the right neighbour's g number (chiffre2g) with this
                    ' piece's d number (chiffre1d = 9).
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                End If

                If operation = 2 Then 'si l'operation est une soustraction

                    ' For example, chiffre2g 12 gives "12 - 9", and chiffre2g 5 gives "9 - 5".
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If

                    calc.signe1.Text = "-"

                End If

                If operation = 3 Then 'si l'operation est une multiplication


                    Randomize()
                    ' Int of 2 * Rnd() + 1 yields 1 or 2, and that result decides which factor is
                    ' shown first.
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If

                    calc.signe1.Text = "x"

                End If

                If operation = 4 Then 'si l'operation est une division

                    ' Division keeps the operand that tests greater in chiffre1.
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If

                    calc.signe1.Text = ":"


                End If
                '-------------------------------------------------------------------
                'TRIANGLE BAS GAUCHE

                If trd2 = 1 Then 'si l'opération gauche a un résultat

                    ' The second row pairs the left neighbour's d number (chiffre3d) with this
                    ' piece's g number (chiffre1g = 2).
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    End If
                    If operation = 2 Then 'si l'operation est une soustraction
                        ' For example, chiffre3d 6 gives "6 - 2", and chiffre3d 1 gives "2 - 1".
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    End If

                    If operation = 3 Then 'si l'opération est une multiplication

                        Randomize()
                        ' This draw is independent of the first row's.
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If

                        calc.signe2.Text = "x"
                    End If

                    If operation = 4 Then 'si l'operation est une division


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

                '-----------------------------------------------------------------------------------

                If trh2 = 1 Then

                    ' The third row uses the same pair as the first attempt: chiffre4b against
                    ' chiffre1h = 3.
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                        calc.signe3.Text = "+"
                    End If
                    If operation = 2 Then 'si l'operation est une soustraction
                        If chiffre4b > chiffre1h Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = "-"
                    End If

                    If operation = 3 Then 'si l'operation est une multiplication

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
                    End If

                    If operation = 4 Then 'si l'operation est une division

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
                '-------------------------------------------------------------------
                'CAS OU SEUL LE TRIANGLE IMPLIQUE EN GAUCHE EST PRESENT

                If trd2 = 0 Then
                    ' Without a left neighbour in this attempt, the second row is shown as "/" and
                    ' locked.
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If

                If trh2 = 0 Then

                    ' Without an upper neighbour, the third row is shown as "/" and locked.
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If

                ' The total field is locked only when both extra rows are missing.
                If trd2 = 0 And trh2 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as in the first attempt, limited to
                ' the rows found here.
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

        ''---------------------------------------------------------------------------------------------------------------
        ''---------------------------------------------------------------------------------------------------------------
        'EN MILIEU
        If trg1 = 0 And trg2 = 0 Then


            ' The third attempt runs only when neither side neighbour was accepted. The reference
            ' piece must lie about 53 pixels above the drop point.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            ' The same height test against socle1 applies here as in the other
                            ' attempts.
                            If ctrl.Enabled = False And triangle54_6.Top < socle1.Top - triangle1_1.Height Then

                                ' The b suffix is used because the found piece sits above the drop
                                ' point.
                                couleur1 = "coul" & Mid(triangle, 9, 12) + "b"
                                couleur_triangle() 'appel de la fonction

                                'superposition du triangle via la souris au triangle à gauche
                                If triangle54_6.Top - ctrl.Top - 53 <= 10 And triangle54_6.Top - ctrl.Top - 53 >= -10 And triangle54_6.Left - (ctrl.Left) <= 10 And triangle54_6.Left - (ctrl.Left) >= -10 Then

                                    ' Reaching this line means Top - ctrl.Top is within 10 of 53
                                    ' and Left is within 10 of ctrl.Left. With a neighbour at Top
                                    ' 100 and Left 200, drops with Top 143 to 163 and Left 190 to
                                    ' 210 pass. Only couleur 3 or 4 is accepted.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) + "b"
                                        'appel de la fonction chiffre avec le paramètre chiffre qui récupère la variable couleur
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap to ctrl.Top + 53 puts the piece exactly one
                                        ' step below, so the two side scans can compare exactly.
                                        triangle54_6.Top = ctrl.Top + 53 : triangle54_6.Left = ctrl.Left
                                        triangle54_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle54_6.Top = triangle54_1.Top : triangle54_6.Left = triangle54_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next
            ' The left and right sides are now looked up from the snapped position.
            If trg3 = 1 Then


                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then ' vérifie que la case est occupée

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle() 'appel fonction couleur

                                    'superposition du triangle via la souris au triangle à gauche
                                    If triangle54_6.Left - 30 = ctrl2.Left And triangle54_6.Top = ctrl2.Top Then

                                        ' The left neighbour accepts couleur 1 to 4 and its number
                                        ' is stored in chiffre3d.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) + "d"
                                            'appel de la fonction chiffre avec le paramètre chiffre qui récupère la variable couleur
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle54_6.Top = triangle54_1.Top : triangle54_6.Left = triangle54_1.Left
                                            triangle54_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right neighbour is read next, and its number goes into chiffre4g instead of
            ' chiffre4b.
            If trg3 = 1 Then


                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then 'vérifie que la case est occupée

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle() 'Appel fonction

                                    'superposition du triangle via la souris au triangle à droite
                                    If triangle54_6.Left + 30 = ctrl3.Left And triangle54_6.Top = ctrl3.Top Then

                                        ' Only couleur 1 or 4 is accepted for the right-hand
                                        ' piece.
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) + "g"
                                            'appel de la fonction chiffre avec le paramètre chiffre qui récupère la variable couleur
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle54_6.Top = triangle54_1.Top : triangle54_6.Left = triangle54_1.Left
                                            triangle54_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ''---------------------------------------------------------------------------------------------------------------
            'CAS OU AUCUN TRIANGLE N'EST PRESENT A GAUCHE NI AU DESSUS ---------------------------------------------------------------------------------------------

            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                ' The occupancy check uses the same exact-position rule as in the
                                ' other attempts.
                                If triangle54_6.Top = ctrl4.Top And triangle54_6.Left = ctrl4.Left And ctrl4.Name <> "triangle54_6" Then
                                    triangle54_6.Enabled = True 'réactive le triangle à déplacer
                                    triangle54_6.Top = triangle54_1.Top : triangle54_6.Left = triangle54_1.Left 'le triangle revient à son emplacement d'origine s'il n'est pas à sa bonne place (ralenti l'exe)
                                    triangle54_6.Enabled = True

                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then


                ' This form is filled from the vertical attempt's values.
                Dim calc As New calculseul()
                calc.Show()
                '-------------------------------------------------------------------
                'TRIANGLE GAUCHE
                If operation = 1 Then
                    ' The first row pairs the upper neighbour's b number (chiffre2b) with this
                    ' piece's h number (chiffre1h = 3).
                    calc.chiffre1.Text = chiffre2b
                    calc.chiffre2.Text = chiffre1h
                    calc.signe1.Text = "+"
                End If

                If operation = 2 Then 'si l'operation est une soustraction

                    ' For example, chiffre2b 5 gives "5 - 3", and chiffre2b 2 gives "3 - 2".
                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If

                    calc.signe1.Text = "-"
                End If


                If operation = 3 Then 'si l'operation est une multiplication

                    Randomize()
                    ' This is an independent random order for the first row.
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If

                    calc.signe1.Text = "x"
                End If


                If operation = 4 Then 'si l'operation est une division

                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If

                    calc.signe1.Text = ":"
                End If
                '-------------------------------------------------------------------
                'TRIANGLE BAS GAUCHE

                If trd3 = 1 Then 'si l'opération gauche a un résultat

                    ' The second row pairs the left neighbour's d number (chiffre3d) with
                    ' chiffre1g = 2.
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    End If
                    If operation = 2 Then 'si l'operation est une soustraction
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    End If

                    If operation = 3 Then 'si l'opération est une multiplication

                        Randomize()
                        ' This is an independent random order for the second row.
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If

                        calc.signe2.Text = "x"
                    End If

                    If operation = 4 Then 'si l'operation est une division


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

                '-----------------------------------------------------------------------------------

                If trh3 = 1 Then

                    ' The third row pairs the right neighbour's g number (chiffre4g) with
                    ' chiffre1d = 9. In the other two attempts, this row holds the upper neighbour
                    ' instead.
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4g
                        calc.chiffre6.Text = chiffre1d
                        calc.signe3.Text = "+"
                    End If
                    If operation = 2 Then 'si l'operation est une soustraction

                        ' For example, chiffre4g 11 gives "11 - 9", and chiffre4g 4 gives "9 - 4".
                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "-"
                    End If

                    If operation = 3 Then 'si l'operation est une multiplication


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
                    End If


                    If operation = 4 Then 'si l'operation est une division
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
                '-------------------------------------------------------------------
                'CAS OU SEUL LE TRIANGLE IMPLIQUE EN GAUCHE EST PRESENT

                If trd3 = 0 Then
                    ' Without a left neighbour, the second row is shown as "/" and locked.
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If

                If trh3 = 0 Then

                    ' Without a right neighbour, the third row is shown as "/" and locked.
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If

                ' The total field is locked only when both extra rows are missing.
                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as in the other attempts.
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

        ' This is reached when no placed piece was found within range in any attempt, for example
        ' a drop too close to socle1. The piece goes back to triangle54_1's position, and its
        ' Enabled state and visibility are left as they were.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle54_6.Top = triangle54_1.Top : triangle54_6.Left = triangle54_1.Left
        End If
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Every reject path above exits before reaching this line, and at most one trg flag
            ' can be 1 per drop. compteurtriangle therefore rises by exactly one for each accepted
            ' drop.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub


End Class
