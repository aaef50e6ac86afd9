' Handles the release of a draggable triangle piece on a board panel by trying to attach it to a
' triangle already placed there. A triangle counts as placed when its control is disabled. The
' handler makes three attempts in a fixed order, and each later attempt runs only if the earlier
' ones attached nothing: to the right of a placed triangle, to its left, or below it. Each attempt
' snaps the piece, then checks the colour codes of the touching sides through couleur_triangle and
' reads side numbers through chiffrage, exchanging values with them through class fields
' (couleur1/couleur and chiffre/chiffred/chiffreg/chiffreb). It then rejects overlaps, opens a
' calculseul form with arithmetic exercises that pair those numbers, and raises the placement
' counter. A colour mismatch or an overlap sends the piece back to triangle58_1's position and
' exits early, so no form opens and the counter is unchanged.
Partial Public Class seul
    ''' <summary>
    ''' The three attempts are mutually exclusive because the second runs only when trg1 is 0 and
    ''' the third only when trg1 and trg2 are both 0. A single release therefore opens at most one
    ''' calculseul form and adds at most one to compteurtriangle. Within each attempt the order is
    ''' fixed: anchor scan, neighbour scans, overlap scan, then the form.
    ''' </summary>
    Private Sub triangle58_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle58_6.MouseUpEvent

        ' All three statements after Then run only for the right button (2). The placement checks
        ' below do not run after a right release, because the handler returns here.
        If e.button = 2 Then triangle58_6.Visible = False : triangle58_1.Visible = True : triangle58_1.BringToFront() : Return

        ' Only a left release clears _mouseDown; a button other than 1 or 2 reaches the placement
        ' logic with the flag unchanged.
        If e.button = 1 Then _mouseDown = False

        'initialisation des variables

        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0

        ' These are this piece's own side numbers: left 1, right 1, top 8. Each exercise pairs one
        ' of them with the number on the touching side of a placed triangle, for example chiffre1g
        ' with chiffre2d in the first attempt.
        chiffre1g = 1 : chiffre1d = 1 : chiffre1h = 8

        'traitement du déplacement des images si on met à la place d'un triangle, s'il y a un résultat qui est correcte

        'gauche :

        For a = 1 To 61
            ' b takes the values 1, 3 and 5, so only odd-suffixed triangles can serve as anchors.
            ' With a up to 61 that gives 183 names, and each name is compared against every
            ' control in Panel1.
            For b = 1 To 5 Step 2

                ' The name is rebuilt from the loop counters, e.g. a = 12 and b = 3 give
                ' "triangle12_3", and the control is then located by name rather than by
                ' reference.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Enabled = False is what marks a placed triangle, as the snap below
                        ' shows. The height test keeps the piece at least one triangle height
                        ' above socle1; e.g. with socle1.Top 500 and a height of 53, the piece's
                        ' Top must be below 447.
                        If ctrl.Enabled = False And triangle58_6.Top < socle1.Top - triangle1_1.Height Then

                            ' "triangle" is 8 characters, so Mid from position 9 returns the
                            ' suffix. For example "triangle12_3" gives couleur1 = "coul12_3d",
                            ' where the trailing letter selects the anchor's right side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be assigned before this call, because couleur is
                            ' tested right after it.
                            couleur_triangle()

                            ' This is a ±10 pixel tolerance around the spot 30 px right of the
                            ' anchor. For an anchor at Left 100, Top 200 and the piece at Left
                            ' 135, Top 195, the differences are 5 and -5, so the test passes and
                            ' the piece snaps to Left 130, Top 200.
                            If triangle58_6.Top - ctrl.Top <= 10 And triangle58_6.Top - ctrl.Top >= -10 And triangle58_6.Left - (ctrl.Left + 30) <= 10 And triangle58_6.Left - (ctrl.Left + 30) >= -10 Then
                                '  = BUT
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    ' chiffre uses the same name as couleur1 and is set before
                                    ' chiffrage is called. The number is then taken from chiffred,
                                    ' the field matching the "d" suffix.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The exact snap is required because the neighbour scans below
                                    ' compare positions with strict equality and no tolerance.
                                    triangle58_6.Top = ctrl.Top : triangle58_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, so scans made by
                                    ' other pieces can use it as an anchor. The failure branches
                                    ' further down re-enable it to undo this.
                                    triangle58_6.Enabled = False

                                    ' trg1 = 1 records that the first attempt anchored the piece
                                    ' and gates its right-neighbour scan, its top-neighbour scan
                                    ' and its form.
                                    trg1 = 1

                                Else
                                    ' On a colour mismatch the piece goes back to triangle58_1's
                                    ' position and the handler leaves, so no form opens and
                                    ' nothing is counted.
                                    triangle58_6.Top = triangle58_1.Top : triangle58_6.Left = triangle58_1.Left

                                    Return

                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        'droite :

        If trg1 = 1 Then

            ' This scan looks for a placed triangle directly to the right of the snapped piece,
            ' whose left side touches the piece's right side (chiffre1d).
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' The "g" suffix selects the neighbour's left-side colour code.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' The match is exact, e.g. a piece at Left 130, Top 200 matches
                                ' only a neighbour at Left 160, Top 200.
                                If triangle58_6.Left + 30 = ctrl2.Left And triangle58_6.Top = ctrl2.Top Then

                                    ' A left side accepts only colour codes 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The number is read from chiffreg because the name ends
                                        ' in "g"; it becomes the first operand of the second
                                        ' exercise.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' This undoes the snap: the piece returns to its start and
                                        ' is re-enabled, since it was disabled above, and the
                                        ' handler exits before any form is built.
                                        triangle58_6.Top = triangle58_1.Top : triangle58_6.Left = triangle58_1.Left
                                        triangle58_6.Enabled = True
                                        Return


                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        'haut

        If trg1 = 1 Then

            ' This scan looks for a placed triangle directly above, whose bottom side ("b") meets
            ' this piece's top number chiffre1h.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' A triangle row is 53 px tall here, so a piece at Top 200 matches
                                ' a triangle at Top 147 with the same Left.
                                If triangle58_6.Top - 53 = ctrl3.Top And triangle58_6.Left = ctrl3.Left Then

                                    ' A bottom side accepts only colour codes 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' The stored number becomes the first operand of the third
                                        ' exercise, paired with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle58_6.Top = triangle58_1.Top : triangle58_6.Left = triangle58_1.Left
                                        triangle58_6.Enabled = True
                                        Return


                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' The overlap check scans the even suffixes 2, 4 and 6 and runs whether or not an anchor
        ' was found.
        For h = 1 To 61
            ' i takes the values 2, 4 and 6, which are exactly the suffixes the anchor and
            ' neighbour scans leave out.
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' A disabled even-suffixed triangle at exactly the same spot means the
                            ' place is taken. The name test is needed because this piece has an
                            ' even suffix and is itself disabled after a snap, so it would
                            ' otherwise match itself.
                            If triangle58_6.Top = ctrl4.Top And triangle58_6.Left = ctrl4.Left And ctrl4.Name <> "triangle58_6" Then

                                ' The piece returns to triangle58_1's spot and is re-enabled so it
                                ' can be dragged again; the handler then leaves without opening a
                                ' form.
                                triangle58_6.Enabled = True : triangle58_6.Top = triangle58_1.Top : triangle58_6.Left = triangle58_1.Left

                                triangle58_6.Enabled = True

                                Return

                            End If

                        End If
                    End If
                Next
            Next
        Next

        'création de l'instance de calculseul dans les trois cas

        If trg1 = 1 Then

            ' A new calculseul form is created and shown on every successful placement; this
            ' handler keeps no reference to it after the sub ends.
            Dim point1 As New calculseul()
            point1.Show()
            ' Timer2 is started and valide.Text is set to "1" before the form's fields are filled.
            Timer2.Enabled = True

            valide.Text = "1"

            'gauche


            If operation = 1 Then
                ' For addition the anchor's number comes first and the piece's left number second.
                point1.chiffre1.Text = chiffre2d
                point1.chiffre2.Text = chiffre1g
                point1.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For subtraction the larger number is put first so the difference is not
                ' negative. For example chiffre2d = 7 with chiffre1g = 1 gives "7 - 1", and equal
                ' values take the Else branch, which shows the same result.
                If chiffre2d > chiffre1g Then

                    point1.chiffre1.Text = chiffre2d
                    point1.chiffre2.Text = chiffre1g

                Else

                    point1.chiffre1.Text = chiffre1g
                    point1.chiffre2.Text = chiffre2d

                End If
                point1.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. For example Rnd
                ' 0.7 gives Int(2.4) = 2, which puts the piece's number first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    point1.chiffre1.Text = chiffre2d
                    point1.chiffre2.Text = chiffre1g
                Else
                    point1.chiffre1.Text = chiffre1g
                    point1.chiffre2.Text = chiffre2d
                End If

                point1.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' Division also puts the larger number first, in the same way as subtraction.
                If chiffre2d > chiffre1g Then

                    point1.chiffre1.Text = chiffre2d
                    point1.chiffre2.Text = chiffre1g

                Else

                    point1.chiffre1.Text = chiffre1g
                    point1.chiffre2.Text = chiffre2d

                End If
                point1.signe1.Text = ":"
            End If

            ' The second exercise is filled only when the right-neighbour scan matched; otherwise
            ' the "/" placeholders below are used.
            If trd1 = 1 Then

                If operation = 1 Then
                    ' The neighbour's left number is paired with this piece's right number
                    ' (chiffre1d).
                    point1.chiffre3.Text = chiffre3g
                    point1.chiffre4.Text = chiffre1d
                    point1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction and division order the second pair by size in the same way as
                    ' the first; multiplication picks a random order.
                    If chiffre3g > chiffre1d Then

                        point1.chiffre3.Text = chiffre3g
                        point1.chiffre4.Text = chiffre1d

                    Else

                        point1.chiffre3.Text = chiffre1d
                        point1.chiffre4.Text = chiffre3g

                    End If
                    point1.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        point1.chiffre3.Text = chiffre3g
                        point1.chiffre4.Text = chiffre1d
                    Else
                        point1.chiffre3.Text = chiffre1d
                        point1.chiffre4.Text = chiffre3g
                    End If
                    point1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then

                        point1.chiffre3.Text = chiffre3g
                        point1.chiffre4.Text = chiffre1d

                    Else

                        point1.chiffre3.Text = chiffre1d
                        point1.chiffre4.Text = chiffre3g

                    End If
                    point1.signe2.Text = ":"
                End If
            End If

            ' The third exercise comes from the triangle above: its bottom number paired with this
            ' piece's top number, 8.
            If trh1 = 1 Then

                If operation = 1 Then
                    point1.chiffre5.Text = chiffre4b
                    point1.chiffre6.Text = chiffre1h
                    point1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre1h fixed at 8, a neighbour bottom value of 3 gives "8 - 3", and
                    ' a value of 9 gives "9 - 8".
                    If chiffre4b > chiffre1h Then

                        point1.chiffre5.Text = chiffre4b
                        point1.chiffre6.Text = chiffre1h

                    Else

                        point1.chiffre5.Text = chiffre1h
                        point1.chiffre6.Text = chiffre4b

                    End If
                    point1.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        point1.chiffre5.Text = chiffre4b
                        point1.chiffre6.Text = chiffre1h
                    Else
                        point1.chiffre5.Text = chiffre1h
                        point1.chiffre6.Text = chiffre4b
                    End If
                    point1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then

                        point1.chiffre5.Text = chiffre4b
                        point1.chiffre6.Text = chiffre1h

                    Else

                        point1.chiffre5.Text = chiffre1h
                        point1.chiffre6.Text = chiffre4b

                    End If
                    point1.signe3.Text = ":"
                End If
            End If

            'rajout d'une étoile de par le calcul

            If trd1 = 0 Then
                point1.chiffre3.Text = "/"
                point1.chiffre4.Text = "/"
                point1.resultat2.Text = "/"
                point1.resultat2.Enabled = False

            End If

            If trh1 = 0 Then
                point1.chiffre5.Text = "/"
                point1.chiffre6.Text = "/"
                point1.resultat3.Text = "/"
                point1.resultat3.Enabled = False

            End If

            ' The total box is disabled only when both extra exercises are missing, leaving just
            ' the first one.
            If trd1 = 0 And trh1 = 0 Then

                point1.total.Text = "/"
                point1.total.Enabled = False

            End If

            'chiffre multiplicatif

            If chiffremultiple = 1 Then
                ' m1 and m2 are always set because the first pair always exists once an anchor is
                ' found.
                point1.m1.Text = nombrechiffre & " x" : point1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then point1.m3.Text = nombrechiffre & " x" : point1.m4.Text = nombrechiffre & " x"
                If trh1 = 1 Then point1.m5.Text = nombrechiffre & " x" : point1.m6.Text = nombrechiffre & " x"
            End If
        End If

        'pareil pour les autres valeurs

        If trg1 = 0 Then

            For a = 1 To 61
                ' Only odd-suffixed triangles are scanned here, the same set as in the first
                ' attempt.
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle58_6.Top < socle1.Top - triangle1_1.Height Then

                                ' The trailing "g" reads the anchor's left-side colour code.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target spot is 30 px left of the anchor. For an anchor at
                                ' Left 100, Top 200, a piece at Left 64, Top 208 is within
                                ' tolerance and snaps to Left 70, Top 200.
                                If triangle58_6.Top - ctrl.Top <= 10 And triangle58_6.Top - ctrl.Top >= -10 And triangle58_6.Left - (ctrl.Left - 30) <= 10 And triangle58_6.Left - (ctrl.Left - 30) >= -10 Then
                                    '  = BUT
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle58_6.Top = ctrl.Top : triangle58_6.Left = ctrl.Left - 30
                                        triangle58_6.Enabled = False

                                        ' gauche is set only by this attempt, in addition to trg2.
                                        trg2 = 1 : gauche = 1

                                    Else
                                        ' A colour mismatch returns the piece to its start and
                                        ' exits; it has not been disabled yet on this path.
                                        triangle58_6.Top = triangle58_1.Top : triangle58_6.Left = triangle58_1.Left

                                        Return

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'droite :

            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' The match is exact, e.g. a piece at Left 70 matches a
                                    ' neighbour at Left 40 on the same Top.
                                    If triangle58_6.Left - 30 = ctrl2.Left And triangle58_6.Top = ctrl2.Top Then

                                        ' A right side accepts any colour code from 1 to 4, as in
                                        ' the first attempt's anchor check.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' The snap is undone and the piece re-enabled before
                                            ' leaving, in the same way as the failures of the
                                            ' first attempt.
                                            triangle58_6.Top = triangle58_1.Top : triangle58_6.Left = triangle58_1.Left
                                            triangle58_6.Enabled = True
                                            Return


                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            'bas :

            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle58_6.Top - 53 = ctrl3.Top And triangle58_6.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            ' chiffre4b is shared with the first attempt; only one
                                            ' of the two attempts runs per release, so the value
                                            ' cannot be mixed up.
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle58_6.Top = triangle58_1.Top : triangle58_6.Left = triangle58_1.Left
                                            triangle58_6.Enabled = True
                                            Return


                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The overlap check is repeated for the second attempt's snapped position, with the
            ' same self-exclusion by name.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle58_6.Top = ctrl4.Top And triangle58_6.Left = ctrl4.Left And ctrl4.Name <> "triangle58_6" Then

                                    triangle58_6.Enabled = True : triangle58_6.Top = triangle58_1.Top : triangle58_6.Left = triangle58_1.Left

                                    triangle58_6.Enabled = True

                                    Return

                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' In the form for the second attempt, the anchor's left number chiffre2g is paired
            ' with the piece's right number chiffre1d.
            If trg2 = 1 Then

                Dim point2 As New calculseul()
                point2.Show()
                Timer2.Enabled = True

                valide.Text = "1"

                If operation = 1 Then
                    point2.chiffre1.Text = chiffre2g
                    point2.chiffre2.Text = chiffre1d
                    point2.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' For example chiffre2g = 2 with chiffre1d = 1 shows "2 - 1", and chiffre2g =
                    ' 1 falls to the Else branch and shows "1 - 1".
                    If chiffre2g > chiffre1d Then

                        point2.chiffre1.Text = chiffre2g
                        point2.chiffre2.Text = chiffre1d

                    Else

                        point2.chiffre1.Text = chiffre1d
                        point2.chiffre2.Text = chiffre2g

                    End If
                    point2.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        point2.chiffre1.Text = chiffre2g
                        point2.chiffre2.Text = chiffre1d
                    Else
                        point2.chiffre1.Text = chiffre1d
                        point2.chiffre2.Text = chiffre2g
                    End If
                    point2.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        point2.chiffre1.Text = chiffre2g
                        point2.chiffre2.Text = chiffre1d

                    Else

                        point2.chiffre1.Text = chiffre1d
                        point2.chiffre2.Text = chiffre2g

                    End If
                    point2.signe1.Text = ":"

                End If


                ' The second exercise pairs the left neighbour's right number chiffre3d with the
                ' piece's left number chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        point2.chiffre3.Text = chiffre3d
                        point2.chiffre4.Text = chiffre1g
                        point2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            point2.chiffre3.Text = chiffre3d
                            point2.chiffre4.Text = chiffre1g

                        Else

                            point2.chiffre3.Text = chiffre1g
                            point2.chiffre4.Text = chiffre3d

                        End If
                        point2.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            point2.chiffre3.Text = chiffre3d
                            point2.chiffre4.Text = chiffre1g
                        Else
                            point2.chiffre3.Text = chiffre1g
                            point2.chiffre4.Text = chiffre3d
                        End If
                        point2.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            point2.chiffre3.Text = chiffre3d
                            point2.chiffre4.Text = chiffre1g

                        Else

                            point2.chiffre3.Text = chiffre1g
                            point2.chiffre4.Text = chiffre3d

                        End If
                        point2.signe2.Text = ":"
                    End If

                End If

                ' The third exercise uses the triangle above, exactly as in the first attempt.
                If trh2 = 1 Then
                    If operation = 1 Then
                        point2.chiffre5.Text = chiffre4b
                        point2.chiffre6.Text = chiffre1h
                        point2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then

                            point2.chiffre5.Text = chiffre4b
                            point2.chiffre6.Text = chiffre1h

                        Else

                            point2.chiffre5.Text = chiffre1h
                            point2.chiffre6.Text = chiffre4b

                        End If
                        point2.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            point2.chiffre5.Text = chiffre4b
                            point2.chiffre6.Text = chiffre1h
                        Else
                            point2.chiffre5.Text = chiffre1h
                            point2.chiffre6.Text = chiffre4b
                        End If
                        point2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then

                            point2.chiffre5.Text = chiffre4b
                            point2.chiffre6.Text = chiffre1h

                        Else

                            point2.chiffre5.Text = chiffre1h
                            point2.chiffre6.Text = chiffre4b

                        End If
                        point2.signe3.Text = ":"
                    End If
                End If

                'rajout d'étoiles de par le calcul

                If trd2 = 0 Then
                    point2.chiffre3.Text = "/"
                    point2.chiffre4.Text = "/"
                    point2.resultat2.Text = "/"
                    point2.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    point2.chiffre5.Text = "/"
                    point2.chiffre6.Text = "/"
                    point2.resultat3.Text = "/"
                    point2.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then

                    point2.total.Text = "/"
                    point2.total.Enabled = False

                End If

                'chiffre multiplicatif

                If chiffremultiple = 1 Then
                    point2.m1.Text = nombrechiffre & " x" : point2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then point2.m3.Text = nombrechiffre & " x" : point2.m4.Text = nombrechiffre & " x"
                    If trh2 = 1 Then point2.m5.Text = nombrechiffre & " x" : point2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        'et pour la troisième

        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            ' The height limit against socle1 applies here too, and only to the
                            ' anchor scans, never to the neighbour scans.
                            If ctrl.Enabled = False And triangle58_6.Top < socle1.Top - triangle1_1.Height Then

                                ' The "b" suffix reads the anchor's bottom-side colour code, which
                                ' meets the piece's top number chiffre1h.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' For an anchor at Top 147 and a piece at Top 205, the difference
                                ' 205 - 147 - 53 is 5, which is within tolerance, and the piece
                                ' snaps to Top 200 at the anchor's Left.
                                If triangle58_6.Top - ctrl.Top - 53 <= 10 And triangle58_6.Top - ctrl.Top - 53 >= -10 And triangle58_6.Left - ctrl.Left <= 10 And triangle58_6.Left - ctrl.Left >= -10 Then
                                    '  = BUT
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle58_6.Top = ctrl.Top + 53 : triangle58_6.Left = ctrl.Left
                                        triangle58_6.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle58_6.Top = triangle58_1.Top : triangle58_6.Left = triangle58_1.Left

                                        Return

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'droite :

            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' The match is exact, e.g. a piece at Left 100 matches a
                                    ' neighbour at Left 70 on the same Top.
                                    If triangle58_6.Left - 30 = ctrl2.Left And triangle58_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1 '22/09/2013

                                        Else
                                            triangle58_6.Top = triangle58_1.Top : triangle58_6.Left = triangle58_1.Left
                                            triangle58_6.Enabled = True
                                            Return


                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            'gauche

            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' The match is exact, e.g. a piece at Left 100 matches a
                                    ' neighbour at Left 130 on the same Top.
                                    If triangle58_6.Left + 30 = ctrl3.Left And triangle58_6.Top = ctrl3.Top Then

                                        ' A left side accepts only colour codes 2 or 4.
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle58_6.Top = triangle58_1.Top : triangle58_6.Left = triangle58_1.Left
                                            triangle58_6.Enabled = True
                                            Return


                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The overlap check is repeated for the position below the anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle58_6.Top = ctrl4.Top And triangle58_6.Left = ctrl4.Left And ctrl4.Name <> "triangle58_6" Then

                                    triangle58_6.Enabled = True : triangle58_6.Top = triangle58_1.Top : triangle58_6.Left = triangle58_1.Left

                                    triangle58_6.Enabled = True

                                    Return

                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' In this form the first row pairs the anchor's bottom number with the piece's top
            ' number 8, the second row uses the left neighbour and the third row uses the right
            ' neighbour.
            If trg3 = 1 Then

                Dim point3 As New calculseul
                point3.Show()
                Timer2.Enabled = True

                valide.Text = "1"

                If operation = 1 Then
                    point3.chiffre1.Text = chiffre2b
                    point3.chiffre2.Text = chiffre1h
                    point3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example chiffre2b = 5 against chiffre1h = 8 falls to the Else branch and
                    ' shows "8 - 5".
                    If chiffre2b > chiffre1h Then

                        point3.chiffre1.Text = chiffre2b
                        point3.chiffre2.Text = chiffre1h

                    Else

                        point3.chiffre1.Text = chiffre1h
                        point3.chiffre2.Text = chiffre2b

                    End If
                    point3.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        point3.chiffre1.Text = chiffre2b
                        point3.chiffre2.Text = chiffre1h
                    Else
                        point3.chiffre1.Text = chiffre1h
                        point3.chiffre2.Text = chiffre2b
                    End If
                    point3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then

                        point3.chiffre1.Text = chiffre2b
                        point3.chiffre2.Text = chiffre1h

                    Else

                        point3.chiffre1.Text = chiffre1h
                        point3.chiffre2.Text = chiffre2b

                    End If
                    point3.signe1.Text = ":"

                End If

                ' The second exercise pairs the left neighbour's right number chiffre3d with
                ' chiffre1g, filled only when trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        point3.chiffre3.Text = chiffre3d
                        point3.chiffre4.Text = chiffre1g
                        point3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            point3.chiffre3.Text = chiffre3d
                            point3.chiffre4.Text = chiffre1g

                        Else

                            point3.chiffre3.Text = chiffre1g
                            point3.chiffre4.Text = chiffre3d

                        End If
                        point3.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            point3.chiffre3.Text = chiffre3d
                            point3.chiffre4.Text = chiffre1g
                        Else
                            point3.chiffre3.Text = chiffre1g
                            point3.chiffre4.Text = chiffre3d
                        End If
                        point3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                            point3.chiffre3.Text = chiffre3d
                            point3.chiffre4.Text = chiffre1g

                        Else

                            point3.chiffre3.Text = chiffre1g
                            point3.chiffre4.Text = chiffre3d

                        End If
                        point3.signe2.Text = ":"
                    End If
                End If

                ' The third exercise pairs the right neighbour's left number chiffre4g with
                ' chiffre1d, filled only when trh3 is 1.
                If trh3 = 1 Then

                    If operation = 1 Then
                        point3.chiffre5.Text = chiffre4g
                        point3.chiffre6.Text = chiffre1d
                        point3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then

                            point3.chiffre5.Text = chiffre4g
                            point3.chiffre6.Text = chiffre1d

                        Else

                            point3.chiffre5.Text = chiffre1d
                            point3.chiffre6.Text = chiffre4g

                        End If
                        point3.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            point3.chiffre5.Text = chiffre4g
                            point3.chiffre6.Text = chiffre1d
                        Else
                            point3.chiffre5.Text = chiffre1d
                            point3.chiffre6.Text = chiffre4g
                        End If
                        point3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then

                            point3.chiffre5.Text = chiffre4g
                            point3.chiffre6.Text = chiffre1d

                        Else

                            point3.chiffre5.Text = chiffre1d
                            point3.chiffre6.Text = chiffre4g

                        End If
                        point3.signe3.Text = ":"
                    End If
                End If

                'rajout d'étoiles de par le calcul

                If trd3 = 0 Then
                    point3.chiffre3.Text = "/"
                    point3.chiffre4.Text = "/"
                    point3.resultat2.Text = "/"
                    point3.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    point3.chiffre5.Text = "/"
                    point3.chiffre6.Text = "/"
                    point3.resultat3.Text = "/"
                    point3.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then
                    point3.total.Text = "/"
                    point3.total.Enabled = False
                End If

                'chiffre multiplicatif

                If chiffremultiple = 1 Then
                    point3.m1.Text = nombrechiffre & " x" : point3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then point3.m3.Text = nombrechiffre & " x" : point3.m4.Text = nombrechiffre & " x"
                    If trh3 = 1 Then point3.m5.Text = nombrechiffre & " x" : point3.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        'si le triangle n'a pas été mis sur un socle

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle58_6.Top = triangle58_1.Top : triangle58_6.Left = triangle58_1.Left

        End If

        'donc si il y a un compteur

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub

End Class
