' Handles the mouse release over triangle50_2 on Panel1 and tries to snap it beside an already
' placed (disabled) odd-numbered triangle: first on its right, then on its left, then below it.
' Each snap happens only if the matching side colour fits; the colour comes from couleur_triangle
' after couleur1 is set. After a snap, the other sides of the new position are checked for
' neighbours by exact coordinates, and a neighbour with the wrong colour sends the piece back over
' triangle50_1. A position lying exactly on a disabled even-numbered triangle is also rejected.
' Each accepted drop opens a new calculseul window, filled with one to three number pairs taken
' through chiffrage from touching sides and combined according to operation, and bumps the counter
' shown in compteur.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse-up over triangle50_2. Everything it reads and writes lives in class
    ''' fields shared with couleur_triangle, chiffrage and the rest of the form: the tr flags,
    ''' couleur1, couleur, chiffre, the chiffre values, operation and mul. The order of assignments
    ''' before each call therefore matters. The three placement attempts run in a fixed order, right
    ''' of a piece, left of a piece, then below a piece. A later attempt runs only when every
    ''' earlier one left its flag at 0.
    ''' </summary>
    Private Sub triangle50_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle50_2.MouseUpEvent
        ' Button 2 places nothing. It hides triangle50_2, shows triangle50_3 in its place and
        ' brings it above the other panel controls, then leaves before any flag or position is
        ' touched.
        If e.button = 2 Then
            triangle50_2.Visible = False
            triangle50_3.Visible = True
            triangle50_3.BringToFront()
            Exit Sub

        End If


        ' Only button 1 clears _mouseDown. Every button other than 2, including 1, still goes on
        ' to the placement logic below.
        If e.button = 1 Then
            _mouseDown = False

        End If
        ' All nine flags are zeroed on each release so that a previous drop cannot leak into this
        ' one. trg1, trg2 and trg3 record which of the three snaps happened; trd and trh with the
        ' same digit record whether that snap's second and third neighbours were found.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers for triangle50_2's own three sides. Each is the partner of whichever
        ' neighbour side touches it: chiffre1g pairs with a neighbour's d side, chiffre1d with a
        ' neighbour's g side, chiffre1h with a neighbour's b side.
        chiffre1g = 5
        chiffre1d = 6
        chiffre1h = 2

        ' ****************************************************** retour si sur triangle de gauche ******************************************************************************


        For a = 1 To 61 Step 1
            ' The names built here run from triangle1_1 to triangle61_5 with only the odd suffixes
            ' 1, 3 and 5, so these loops look only at odd-numbered pieces; even ones are checked
            ' separately further down. Each name triggers a scan of the whole Panel1.Controls
            ' collection, 183 scans per pass.
            For b = 1 To 5 Step 2


                triangle = "triangle" & a & "_" & b
                ' Matching is done by comparing each control's Name with the built string. A name
                ' with no control in Panel1 simply finds no match and is skipped.
                For Each ctrl In Panel1.Controls

                    'mise à jour à chaque vérification
                    'déplacement de triangle50_2 avec la souris
                    'vérifier que le triangle appartiens bien au dessin ****************lien avec dessin collant ou non********************

                    'triangle de duplication magnétique-je bouge le triangle 50_2
                    'véfifier si le triangle est présent et visible present ou pas
                    'vérifier que le triangle contient la même couleur que mon triangle 50_2

                    If ctrl.Name = triangle Then
                        ' A candidate must be disabled, the same state triangle50_2 is put in once
                        ' it is placed. triangle50_2 must also be higher than the socle top minus
                        ' one piece height. Example: with socle1.Top at 500 and a height of 60,
                        ' only Top values under 440 can snap.
                        If ctrl.Enabled = False And triangle50_2.Top < (socle1.Top - triangle1_1.Height) Then

                            ' Mid from position 9 drops the 8 letters of "triangle" and keeps the
                            ' suffix. For the name triangle12_3, couleur1 becomes coul12_3d, the
                            ' key of that piece's d side. couleur_triangle is then called and
                            ' couleur is read right after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()


                            ' A 10-pixel window in each direction around the slot just right of
                            ' the candidate, at ctrl.Left + 30 on the same Top. Example: a
                            ' candidate at Left 100, Top 200 gives a slot at Left 130.
                            ' triangle50_2 at Left 137, Top 195 differs by 7 and -5 and qualifies,
                            ' while Left 141 does not.
                            If triangle50_2.Top - ctrl.Top <= 10 And triangle50_2.Top - ctrl.Top >= -10 And triangle50_2.Left - (ctrl.Left + 30) <= 10 And triangle50_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only colour values 1 and 4 are accepted for this d side. The
                                ' number chiffrage yields for the same key is kept in chiffre2d as
                                ' the first operand of the first calculation row.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved onto the exact slot, so the later
                                    ' neighbour checks can compare coordinates with plain equality
                                    ' instead of a tolerance.
                                    triangle50_2.Top = ctrl.Top

                                    triangle50_2.Left = ctrl.Left + 30


                                    ' Disabling marks triangle50_2 as placed, the same state the
                                    ' candidate loops look for on other pieces.
                                    triangle50_2.Enabled = False

                                    trg1 = 1

                                Else
                                    ' A close candidate with the wrong colour ends the whole
                                    ' handler at once. triangle50_2 goes back over triangle50_1,
                                    ' and neither the left nor the below placement is tried.
                                    triangle50_2.Top = triangle50_1.Top
                                    triangle50_2.Left = triangle50_1.Left

                                    Exit Sub


                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next


        ' With triangle50_2 now right of a piece, this looks for a piece whose Left is exactly 30
        ' more, touching its own right side. That piece's g side must be colour 3 or 4, and its
        ' number becomes chiffre3g for the second row.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2

                    'vérifie les triangles présents dans le panel

                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls


                        If ctrl2.Name = triangle2 Then


                            'triangle de duplication magnétique-je bouge le triangle 50_2
                            'véfifier si le triangle est présent et visible present ou pas
                            'vérifier que le triangle contient la même couleur que mon triangle 50_2

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' Exact equality works only because triangle50_2 was snapped to
                                ' ctrl.Left + 30 above. With a first candidate at Left 100, this
                                ' is the piece at Left 160 on the same Top.
                                If triangle50_2.Left + 30 = ctrl2.Left And triangle50_2.Top = ctrl2.Top Then


                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        ' A neighbour in the right place but with the wrong colour
                                        ' rejects the snap already made. The piece is returned and
                                        ' re-enabled, so it no longer counts as placed, and
                                        ' nothing is counted or opened.
                                        triangle50_2.Top = triangle50_1.Top
                                        triangle50_2.Left = triangle50_1.Left
                                        triangle50_2.Enabled = True

                                        Exit Sub


                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' Third side: a piece exactly 53 pixels higher at the same Left is the one above. Any
        ' colour from 1 to 4 is accepted for its b side, and its number goes into chiffre4b for
        ' the third row.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2

                    'vérifie les triangles présents dans le panel

                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls


                        If ctrl3.Name = triangle3 Then


                            'triangle de duplication magnétique-je bouge le triangle 50_2
                            'véfifier si le triangle est présent et visible present ou pas
                            'vérifier que le triangle contient la même couleur que mon triangle 50_2

                            If ctrl3.Enabled = False Then

                                ' This is the b-side key of the piece above; its number is later
                                ' paired with triangle50_2's h number.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()

                                If triangle50_2.Top - 53 = ctrl3.Top And triangle50_2.Left = ctrl3.Left Then


                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        triangle50_2.Top = triangle50_1.Top
                                        triangle50_2.Left = triangle50_1.Left
                                        triangle50_2.Enabled = True

                                        Exit Sub


                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard over the even-numbered pieces, suffixes 2, 4 and 6. If a disabled one sits
        ' exactly where triangle50_2 now is, the drop is undone. The guard runs before the
        ' calculation window opens, so a blocked drop opens nothing and is not counted.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i


                For Each ctrl4 In Panel1.Controls


                    If ctrl4.Name = triangle4 Then

                        'triangle de duplication magnétique-je bouge le triangle 50_2
                        'véfifier si le triangle est présent et visible present ou pas
                        'vérifier que le triangle contient la même couleur que mon triangle 50_2

                        If ctrl4.Enabled = False Then

                            ' The name test is needed because triangle50_2 is itself an
                            ' even-numbered name in this set and is disabled after a snap. Without
                            ' the test the piece would match its own position and every snap would
                            ' be undone.
                            If triangle50_2.Top = ctrl4.Top And triangle50_2.Left = ctrl4.Left And ctrl4.Name <> "triangle50_2" Then
                                triangle50_2.Enabled = True
                                triangle50_2.Top = triangle50_1.Top
                                triangle50_2.Left = triangle50_1.Left
                                triangle50_2.Enabled = True
                                Exit Sub

                            End If

                        End If


                    End If
                Next
            Next
        Next


        ' Each accepted right-side snap creates and shows a fresh calculseul window; no reference
        ' to it is kept once the handler returns. Timer2 is started and valide.Text set to 1 at
        ' the same moment, before the fields are filled.
        If trg1 = 1 Then
            ' ouverture de la fenêtre de calcul seul *********************************************************

            Dim calcul_seul As calculseul = New calculseul()
            calcul_seul.Show()
            Timer2.Enabled = True
            valide.Text = "1"


            ' First row: the left neighbour's d number against triangle50_2's own g number, 5.
            ' operation 1 keeps the order and writes +; 2 and 4 put the larger value first for -
            ' and :; 3 picks the order at random for x. Any other value leaves the row as the new
            ' window created it. Example: operation 2 with chiffre2d at 3 gives 5 - 3.
            If operation = 1 Then
                calcul_seul.chiffre1.Text = chiffre2d
                calcul_seul.chiffre2.Text = chiffre1g
                calcul_seul.signe1.Text = "+"
            ElseIf operation = 2 Then

                If chiffre2d > chiffre1g Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d

                End If
                calcul_seul.signe1.Text = "-"

            ElseIf operation = 3 Then

                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int gives 1 or 2 with equal odds. 1 keeps the neighbour's number
                ' first; 2 swaps the pair.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g

                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d

                End If
                calcul_seul.signe1.Text = "x"

            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d

                End If
                calcul_seul.signe1.Text = ":"
            End If

            ' The second row is filled only when the right-hand neighbour was found. It pairs that
            ' neighbour's g number, chiffre3g, with triangle50_2's d number, 6, using the same
            ' sign and ordering rules as the first row.
            If trd1 = 1 Then


                If operation = 1 Then
                    calcul_seul.chiffre3.Text = chiffre3g
                    calcul_seul.chiffre4.Text = chiffre1d
                    calcul_seul.signe2.Text = "+"
                ElseIf operation = 2 Then

                    ' For - the larger operand is written first. Example: chiffre3g at 8 gives 8 -
                    ' 6, while chiffre3g at 4 gives 6 - 4.
                    If chiffre3g > chiffre1d Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g

                    End If
                    calcul_seul.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d

                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g

                    End If
                    calcul_seul.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g

                    End If
                    calcul_seul.signe2.Text = ":"
                End If
            End If


            ' The third row is filled only when the piece above was found. It pairs that piece's b
            ' number, chiffre4b, with triangle50_2's h number, 2.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul_seul.chiffre5.Text = chiffre4b
                    calcul_seul.chiffre6.Text = chiffre1h
                    calcul_seul.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        calcul_seul.chiffre5.Text = chiffre4b
                        calcul_seul.chiffre6.Text = chiffre1h
                    Else
                        calcul_seul.chiffre5.Text = chiffre1h
                        calcul_seul.chiffre6.Text = chiffre4b

                    End If
                    calcul_seul.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul_seul.chiffre5.Text = chiffre4b
                        calcul_seul.chiffre6.Text = chiffre1h

                    Else
                        calcul_seul.chiffre5.Text = chiffre1h
                        calcul_seul.chiffre6.Text = chiffre4b

                    End If
                    calcul_seul.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        calcul_seul.chiffre5.Text = chiffre4b
                        calcul_seul.chiffre6.Text = chiffre1h
                    Else
                        calcul_seul.chiffre5.Text = chiffre1h
                        calcul_seul.chiffre6.Text = chiffre4b

                    End If
                    calcul_seul.signe3.Text = ":"
                End If

            End If

            ' Rows with no neighbour show / and have their result box disabled, so the window asks
            ' only for results of rows that exist. The first row always exists, because this block
            ' runs only after a snap.
            If trd1 = 0 Then
                calcul_seul.chiffre3.Text = "/"
                calcul_seul.chiffre4.Text = "/"
                calcul_seul.resultat2.Text = "/"
                calcul_seul.resultat2.Enabled = False
            End If


            If trh1 = 0 Then
                calcul_seul.chiffre5.Text = "/"
                calcul_seul.chiffre6.Text = "/"
                calcul_seul.resultat3.Text = "/"
                calcul_seul.resultat3.Enabled = False
            End If

            ' With neither extra row present there is nothing to add up, so the total box also
            ' shows / and is disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul_seul.total.Text = "/"
                calcul_seul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of a filled row is prefixed with
            ' nombrechiffre followed by " x". Rows shown as / keep their labels as they were.
            If chiffremultiple = 1 Then


                calcul_seul.m1.Text = nombrechiffre & " x"
                calcul_seul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    calcul_seul.m3.Text = nombrechiffre & " x"
                    calcul_seul.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then


                    calcul_seul.m5.Text = nombrechiffre & " x"
                    calcul_seul.m6.Text = nombrechiffre & " x"


                End If

            End If


        End If


        ' Second attempt, reached only when no right-side snap happened. The odd-numbered scan is
        ' repeated, but the slot is now left of a candidate at ctrl.Left - 30. The candidate's g
        ' side, colour 3 or 4, is the one that must fit.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2


                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        'mise à jour à chaque vérification
                        'déplacement de triangle50_2 avec la souris
                        'vérifier que le triangle appartiens bien au dessin ****************lien avec dessin collant ou non********************

                        'triangle de duplication magnétique-je bouge le triangle 50_2
                        'véfifier si le triangle est présent et visible present ou pas
                        'vérifier que le triangle contient la même couleur que mon triangle 50_2

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle50_2.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' The same 10-pixel window, mirrored. A candidate at Left 100
                                ' gives a slot at 70, so triangle50_2 at any Left from 60 to 80,
                                ' on a Top within 10 of the candidate's, qualifies.
                                If triangle50_2.Top - ctrl.Top <= 10 And triangle50_2.Top - ctrl.Top >= -10 And triangle50_2.Left - (ctrl.Left - 30) <= 10 And triangle50_2.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The candidate's g number becomes chiffre2g, the first
                                        ' operand of the first row, paired later with
                                        ' triangle50_2's d number, 6.
                                        chiffre2g = chiffreg
                                        triangle50_2.Top = ctrl.Top

                                        triangle50_2.Left = ctrl.Left - 30


                                        triangle50_2.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only on this left-side path and is not
                                        ' cleared anywhere in this handler, so it stays 1 through
                                        ' later drops of other kinds.
                                        gauche = 1

                                    Else
                                        triangle50_2.Top = triangle50_1.Top
                                        triangle50_2.Left = triangle50_1.Left

                                        Exit Sub


                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Looks for the piece touching triangle50_2's left side, exactly 30 pixels further
            ' left on the same Top. Its d side must be colour 1 or 4, and its number is kept in
            ' chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2

                        'vérifie les triangles présents dans le panel

                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then


                                'triangle de duplication magnétique-je bouge le triangle 50_2
                                'véfifier si le triangle est présent et visible present ou pas
                                'vérifier que le triangle contient la même couleur que mon triangle 50_2

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    ' With triangle50_2 snapped to ctrl.Left - 30, a first
                                    ' candidate at Left 100 puts this neighbour at Left 40.
                                    If triangle50_2.Left - 30 = ctrl2.Left And triangle50_2.Top = ctrl2.Top Then


                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle50_2.Top = triangle50_1.Top
                                            triangle50_2.Left = triangle50_1.Left
                                            triangle50_2.Enabled = True

                                            Exit Sub


                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' Looks for the piece directly above, 53 pixels higher, with the same b-side colour
            ' rule and the same chiffre4b field as the first attempt.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2

                        'vérifie les triangles présents dans le panel

                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls


                            If ctrl3.Name = triangle3 Then


                                'triangle de duplication magnétique-je bouge le triangle 50_2
                                'véfifier si le triangle est présent et visible present ou pas
                                'vérifier que le triangle contient la même couleur que mon triangle 50_2

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()

                                    If triangle50_2.Top - 53 = ctrl3.Top And triangle50_2.Left = ctrl3.Left Then


                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle50_2.Top = triangle50_1.Top
                                            triangle50_2.Left = triangle50_1.Left
                                            triangle50_2.Enabled = True

                                            Exit Sub


                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap guard as after the first attempt. It runs even when the left-side
            ' snap did not happen, so it also tests the released position as it stands.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then

                            'triangle de duplication magnétique-je bouge le triangle 50_2
                            'véfifier si le triangle est présent et visible present ou pas
                            'vérifier que le triangle contient la même couleur que mon triangle 50_2

                            If ctrl4.Enabled = False Then

                                If triangle50_2.Top = ctrl4.Top And triangle50_2.Left = ctrl4.Left And ctrl4.Name <> "triangle50_2" Then
                                    triangle50_2.Enabled = True
                                    triangle50_2.Top = triangle50_1.Top
                                    triangle50_2.Left = triangle50_1.Left
                                    triangle50_2.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If
                    Next
                Next
            Next

            ' Window for a left-side snap, with the pairs mirrored from the right-side case. The
            ' first row is chiffre2g with triangle50_2's d number 6, the second chiffre3d with its
            ' g number 5, and the third is unchanged as chiffre4b with 2.
            If trg2 = 1 Then

                ' ouverture de la fenêtre de calcul seul *************************************************
                Dim calcul_seul As calculseul = New calculseul()
                calcul_seul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul_seul.chiffre1.Text = chiffre2g
                    calcul_seul.chiffre2.Text = chiffre1d
                    calcul_seul.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        calcul_seul.chiffre1.Text = chiffre2g
                        calcul_seul.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul.chiffre1.Text = chiffre1d
                        calcul_seul.chiffre2.Text = chiffre2g

                    End If
                    calcul_seul.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul_seul.chiffre1.Text = chiffre2g
                        calcul_seul.chiffre2.Text = chiffre1d

                    Else
                        calcul_seul.chiffre1.Text = chiffre1d
                        calcul_seul.chiffre2.Text = chiffre2g

                    End If
                    calcul_seul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calcul_seul.chiffre1.Text = chiffre2g
                        calcul_seul.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul.chiffre1.Text = chiffre1d
                        calcul_seul.chiffre2.Text = chiffre2g

                    End If
                    calcul_seul.signe1.Text = ":"
                End If

                If trd2 = 1 Then

                    If operation = 1 Then
                        calcul_seul.chiffre3.Text = chiffre3d
                        calcul_seul.chiffre4.Text = chiffre1g
                        calcul_seul.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d

                        End If
                        calcul_seul.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g

                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d

                        End If
                        calcul_seul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d

                        End If
                        calcul_seul.signe2.Text = ":"
                    End If
                End If


                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul_seul.chiffre5.Text = chiffre4b
                        calcul_seul.chiffre6.Text = chiffre1h
                        calcul_seul.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            calcul_seul.chiffre5.Text = chiffre4b
                            calcul_seul.chiffre6.Text = chiffre1h
                        Else
                            calcul_seul.chiffre5.Text = chiffre1h
                            calcul_seul.chiffre6.Text = chiffre4b

                        End If
                        calcul_seul.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul_seul.chiffre5.Text = chiffre4b
                            calcul_seul.chiffre6.Text = chiffre1h

                        Else
                            calcul_seul.chiffre5.Text = chiffre1h
                            calcul_seul.chiffre6.Text = chiffre4b

                        End If
                        calcul_seul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            calcul_seul.chiffre5.Text = chiffre4b
                            calcul_seul.chiffre6.Text = chiffre1h
                        Else
                            calcul_seul.chiffre5.Text = chiffre1h
                            calcul_seul.chiffre6.Text = chiffre4b

                        End If
                        calcul_seul.signe3.Text = ":"
                    End If
                End If

                If trd2 = 0 Then

                    calcul_seul.chiffre3.Text = "/"
                    calcul_seul.chiffre4.Text = "/"
                    calcul_seul.resultat2.Text = "/"
                    calcul_seul.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    calcul_seul.chiffre5.Text = "/"
                    calcul_seul.chiffre6.Text = "/"
                    calcul_seul.resultat3.Text = "/"
                    calcul_seul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul_seul.total.Text = "/"
                    calcul_seul.total.Enabled = False
                End If

                ' The same multiplier prefix rule as in the first attempt, applied only to the
                ' rows this snap filled.
                If chiffremultiple = 1 Then


                    calcul_seul.m1.Text = nombrechiffre & " x"
                    calcul_seul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        calcul_seul.m3.Text = nombrechiffre & " x"
                        calcul_seul.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then


                        calcul_seul.m5.Text = nombrechiffre & " x"
                        calcul_seul.m6.Text = nombrechiffre & " x"


                    End If

                End If


            End If
        End If


        ' Third attempt, only if neither side snap happened: triangle50_2 is placed under a
        ' candidate. The odd-numbered scan is repeated with the candidate's b side, and any colour
        ' from 1 to 4 fits.
        If trg1 = 0 And trg2 = 0 Then

            'surveille d'abord le grand panel 1 - The main Panel

            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2


                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        'mise à jour à chaque vérification
                        'déplacement de triangle50_2 avec la souris
                        'vérifier que le triangle appartiens bien au dessin ****************lien avec dessin collant ou non********************

                        'triangle de duplication magnétique-je bouge le triangle 50_2
                        'véfifier si le triangle est présent et visible present ou pas
                        'vérifier que le triangle contient la même couleur que mon triangle 50_2

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle50_2.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()


                                ' The target slot is 53 pixels below the candidate at the same
                                ' Left. Example: a candidate at Top 200 gives a slot Top of 253,
                                ' so triangle50_2 at Top 245 gives 245 - 200 - 53 = -8 and
                                ' qualifies. Left must also be within 10 of the candidate's.
                                If triangle50_2.Top - ctrl.Top - 53 <= 10 And triangle50_2.Top - ctrl.Top - 53 >= -10 And triangle50_2.Left - ctrl.Left <= 10 And triangle50_2.Left - ctrl.Left >= -10 Then


                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' The candidate's b number becomes chiffre2b and is paired
                                        ' in the first row with triangle50_2's h number, 2.
                                        chiffre2b = chiffreb
                                        triangle50_2.Top = ctrl.Top + 53

                                        triangle50_2.Left = ctrl.Left


                                        triangle50_2.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle50_2.Top = triangle50_1.Top
                                        triangle50_2.Left = triangle50_1.Left

                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' From the new position below, this searches for the pieces on either side. One 30
            ' pixels to the left on the same Top, with d colour 1 or 4, gives chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2

                        'vérifie les triangles présents dans le panel

                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then


                                'triangle de duplication magnétique-je bouge le triangle 50_2
                                'véfifier si le triangle est présent et visible present ou pas
                                'vérifier que le triangle contient la même couleur que mon triangle 50_2

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle50_2.Left - 30 = ctrl2.Left And triangle50_2.Top = ctrl2.Top Then


                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle50_2.Top = triangle50_1.Top
                                            triangle50_2.Left = triangle50_1.Left
                                            triangle50_2.Enabled = True

                                            Exit Sub


                                        End If

                                    End If
                                End If

                            End If

                        Next
                    Next
                Next
            End If

            ' The piece 30 pixels to the right, with g colour 3 or 4, gives chiffre4g and is
            ' recorded in trh3. In this attempt the third row therefore holds a side pair rather
            ' than a piece above.
            If trg3 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2

                        'vérifie les triangles présents dans le panel

                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls


                            If ctrl3.Name = triangle3 Then


                                'triangle de duplication magnétique-je bouge le triangle 50_2
                                'véfifier si le triangle est présent et visible present ou pas
                                'vérifier que le triangle contient la même couleur que mon triangle 50_2

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle50_2.Left + 30 = ctrl3.Left And triangle50_2.Top = ctrl3.Top Then


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else
                                            triangle50_2.Top = triangle50_1.Top
                                            triangle50_2.Left = triangle50_1.Left
                                            triangle50_2.Enabled = True

                                            Exit Sub


                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If


            ' The same overlap guard as after the two earlier attempts, run before any window is
            ' opened.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then

                            'triangle de duplication magnétique-je bouge le triangle 50_2
                            'véfifier si le triangle est présent et visible present ou pas
                            'vérifier que le triangle contient la même couleur que mon triangle 50_2

                            If ctrl4.Enabled = False Then

                                If triangle50_2.Top = ctrl4.Top And triangle50_2.Left = ctrl4.Left And ctrl4.Name <> "triangle50_2" Then
                                    triangle50_2.Enabled = True
                                    triangle50_2.Top = triangle50_1.Top
                                    triangle50_2.Left = triangle50_1.Left
                                    triangle50_2.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If
                    Next
                Next
            Next
            ' Window for a below snap. The first row is chiffre2b with 2, the second chiffre3d
            ' with triangle50_2's g number 5, and the third chiffre4g with its d number 6.
            If trg3 = 1 Then
                ' ouverture de la fenêtre de calcul seul *************************************************


                Dim calcul_seul As calculseul = New calculseul()
                calcul_seul.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then
                    calcul_seul.chiffre1.Text = chiffre2b
                    calcul_seul.chiffre2.Text = chiffre1h
                    calcul_seul.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then
                        calcul_seul.chiffre1.Text = chiffre2b
                        calcul_seul.chiffre2.Text = chiffre1h
                    Else
                        calcul_seul.chiffre1.Text = chiffre1h
                        calcul_seul.chiffre2.Text = chiffre2b

                    End If
                    calcul_seul.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul_seul.chiffre1.Text = chiffre2b
                        calcul_seul.chiffre2.Text = chiffre1h

                    Else
                        calcul_seul.chiffre1.Text = chiffre1h
                        calcul_seul.chiffre2.Text = chiffre2b

                    End If
                    calcul_seul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        calcul_seul.chiffre1.Text = chiffre2b
                        calcul_seul.chiffre2.Text = chiffre1h
                    Else
                        calcul_seul.chiffre1.Text = chiffre1h
                        calcul_seul.chiffre2.Text = chiffre2b

                    End If
                    calcul_seul.signe1.Text = ":"
                End If

                If trd3 = 1 Then


                    If operation = 1 Then
                        calcul_seul.chiffre3.Text = chiffre3d
                        calcul_seul.chiffre4.Text = chiffre1g
                        calcul_seul.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d

                        End If
                        calcul_seul.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g

                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d

                        End If
                        calcul_seul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d

                        End If
                        calcul_seul.signe2.Text = ":"
                    End If
                End If


                ' Unlike the other two attempts, the third row here pairs chiffre4g with
                ' chiffre1d, not chiffre4b with chiffre1h.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul_seul.chiffre5.Text = chiffre4g
                        calcul_seul.chiffre6.Text = chiffre1d
                        calcul_seul.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            calcul_seul.chiffre5.Text = chiffre4g
                            calcul_seul.chiffre6.Text = chiffre1d
                        Else
                            calcul_seul.chiffre5.Text = chiffre1d
                            calcul_seul.chiffre6.Text = chiffre4g

                        End If
                        calcul_seul.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul_seul.chiffre5.Text = chiffre4g
                            calcul_seul.chiffre6.Text = chiffre1d

                        Else
                            calcul_seul.chiffre5.Text = chiffre1d
                            calcul_seul.chiffre6.Text = chiffre4g

                        End If
                        calcul_seul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            calcul_seul.chiffre5.Text = chiffre4g
                            calcul_seul.chiffre6.Text = chiffre1d
                        Else
                            calcul_seul.chiffre5.Text = chiffre1d
                            calcul_seul.chiffre6.Text = chiffre4g

                        End If
                        calcul_seul.signe3.Text = ":"
                    End If

                End If

                ' The same blanking rules as before: a missing side row shows / and its result box
                ' is disabled, and with both missing the total is disabled too.
                If trd3 = 0 Then
                    calcul_seul.chiffre3.Text = "/"
                    calcul_seul.chiffre4.Text = "/"
                    calcul_seul.resultat2.Text = "/"
                    calcul_seul.resultat2.Enabled = False
                End If


                If trh3 = 0 Then
                    calcul_seul.chiffre5.Text = "/"
                    calcul_seul.chiffre6.Text = "/"
                    calcul_seul.resultat3.Text = "/"
                    calcul_seul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul_seul.total.Text = "/"
                    calcul_seul.total.Enabled = False
                End If

                ' The multiplier prefix is applied to the first row and to whichever of the two
                ' side rows exist.
                If chiffremultiple = 1 Then


                    calcul_seul.m1.Text = nombrechiffre & " x"
                    calcul_seul.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        calcul_seul.m3.Text = nombrechiffre & " x"
                        calcul_seul.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then


                        calcul_seul.m5.Text = nombrechiffre & " x"
                        calcul_seul.m6.Text = nombrechiffre & " x"


                    End If

                End If

            End If


        End If
        ' No snap of any kind: triangle50_2 is returned over triangle50_1, and its Enabled state
        ' is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then


            triangle50_2.Top = triangle50_1.Top
            triangle50_2.Left = triangle50_1.Left

        End If

        ' Each accepted drop adds one to compteurtriangle and shows it in compteur. Drops rejected
        ' by a colour or overlap check leave the handler earlier, and a drop that snapped nowhere
        ' leaves every trg flag at 0, so neither is counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle

        End If
    End Sub

End Class
