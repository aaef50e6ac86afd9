' Handles the release of the triangle56_2 piece over a board of triangle controls in Panel1. A
' right click swaps it for triangle56_3. A left drop tries to snap it next to a placed (disabled)
' triangle whose facing edge colour fits, trying three modes in turn: to the right of a triangle,
' to its left, then beneath it. Each anchored mode then checks the other two sides, and any colour
' clash or overlap sends the piece back to triangle56_1's spot and leaves. Matching edges collect
' numbers through the couleur1/couleur_triangle and chiffre/chiffrage pairs, and a calculseul form
' shows one arithmetic pair per touching edge in the shared operation mode. The trg/trd/trh flags
' are reset on entry and read at the end, where a placement bumps compteurtriangle and a failed
' drop returns the piece.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle56_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle56_2.MouseUpEvent
        ' The handler leaves here, so the placement checks below do not run on triangle56_2.
        If e.button = 2 Then
            ' The swap only toggles visibility and z-order between the two controls; no position
            ' is copied from triangle56_2 to triangle56_3 here.
            triangle56_2.Visible = False
            triangle56_3.Visible = True
            triangle56_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; a button value other than 1 or 2 still runs the
        ' placement below with the flag untouched.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine side flags start at 0 on every release. trg1, trg2 and trg3 record which of the
        ' three placement modes anchored the piece. trd* and trh* record the second and third
        ' touching edges for that mode, and the counter and return-home steps at the end read
        ' them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed edge numbers of this piece: g is its left edge (2), d its right edge (4) and h its
        ' top edge (3). Each one is paired with the number on the neighbour edge it touches when
        ' the calculseul form is filled.
        chiffre1g = 2
        chiffre1d = 4
        chiffre1h = 3

        ' Mode 1, piece to the right of a triangle. Names triangle{a}_{b} with b = 1, 3 or 5 are
        ' built and matched by a full pass over Panel1.Controls, so up to 61 x 3 passes are made
        ' whether or not a name exists.
        For a = 1 To 61
            For b = 1 To 5 Step 2 'descendre
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls


                    If ctrl.Name = triangle Then
                        ' A disabled control counts as an already placed triangle. The Top test
                        ' refuses any anchor when the piece was dropped at or below one triangle
                        ' height above socle1.
                        If ctrl.Enabled = 0 And triangle56_2.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from position 9 drops the eight-letter prefix, so triangle12_3
                            ' gives coul12_3d. The last letter chooses the neighbour's edge: d is
                            ' its right edge, the one that faces this piece's left side. The
                            ' colour test below reads couleur after couleur_triangle runs with
                            ' this key.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop must lie within 10 pixels of the neighbour's Top and of its
                            ' Left + 30. Example: a neighbour at Left 200, Top 100 accepts a drop
                            ' with Left 220..240 and Top 90..110.
                            If triangle56_2.Top - ctrl.Top <= 10 And triangle56_2.Top - ctrl.Top >= -10 And triangle56_2.Left - (ctrl.Left + 30) <= 10 And triangle56_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colours 2 and 4 are accepted on the neighbour's right edge.
                                ' Any other colour on a triangle within reach rejects the drop at
                                ' once, even if another triangle might have fitted.
                                If couleur = 2 Or couleur = 4 Then


                                    ' The same key is passed to chiffrage through chiffre. The
                                    ' number it leaves in chiffred is kept as chiffre2d before a
                                    ' later call can change it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps exactly 30 pixels right of the neighbour, so
                                    ' the exact-equality tests in the side checks that follow can
                                    ' match. Disabling it marks it as placed.
                                    triangle56_2.Top = ctrl.Top
                                    triangle56_2.Left = ctrl.Left + 30
                                    triangle56_2.Enabled = False
                                    ' The scan goes on after this. Any further triangle that also
                                    ' fits repeats these steps against the new snapped position.
                                    trg1 = 1


                                Else
                                    ' A rejected drop goes back to triangle56_1's position. The
                                    ' sub exits before the calculation and the counter, so nothing
                                    ' is counted.
                                    triangle56_2.Top = triangle56_1.Top
                                    triangle56_2.Left = triangle56_1.Left


                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second side for mode 1: a placed triangle exactly 30 pixels to the right at the same
        ' Top. Exact equality works because both pieces sit on snapped coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = 0 Then

                                ' The g key reads that triangle's left edge, which touches this
                                ' piece's right edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle56_2.Left + 30 = ctrl2.Left And triangle56_2.Top = ctrl2.Top Then
                                    ' A right neighbour must show colour 3 or 4. It is optional:
                                    ' when none is found, trd1 stays 0 and the row is blanked
                                    ' later.
                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' This number is later paired with chiffre1d, this piece's
                                        ' right edge.
                                        chiffre3g = chiffreg
                                        trd1 = 1


                                    Else
                                        ' A clash here undoes the snap made in the anchor scan.
                                        ' The piece goes back to triangle56_1's spot and is
                                        ' enabled again so it can be dragged once more.
                                        triangle56_2.Top = triangle56_1.Top
                                        triangle56_2.Left = triangle56_1.Left
                                        triangle56_2.Enabled = True


                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next


        End If
        ' Third side for mode 1: a placed triangle whose Top is 53 pixels higher at the same Left,
        ' so its b edge touches this piece's top.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = 0 Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle56_2.Top - 53 = ctrl3.Top And triangle56_2.Left = ctrl3.Left Then
                                    ' Any colour from 1 to 4 fits a b edge. A value outside that
                                    ' range undoes the placement.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' Paired later with chiffre1h, this piece's top edge.
                                        chiffre4b = chiffreb
                                        trh1 = 1


                                    Else
                                        triangle56_2.Top = triangle56_1.Top
                                        triangle56_2.Left = triangle56_1.Left
                                        triangle56_2.Enabled = True


                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' Overlap check on the other triangle set, names ending in 2, 4 or 6. It runs whether or
        ' not mode 1 anchored, and before any calculation form opens.
        For h = 1 To 61
            For i = 2 To 6 Step 2 'remonter
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = 0 Then


                            ' The piece is itself a disabled control named triangle56_2 at its own
                            ' coordinates once snapped. Without the name test it would always
                            ' match itself and be sent home.
                            If triangle56_2.Top = ctrl4.Top And triangle56_2.Left = ctrl4.Left And ctrl4.Name <> "triangle56_2" Then


                                ' Any placed piece at exactly the same spot cancels the drop. The
                                ' flags set above are dropped with it because the sub exits before
                                ' the form and the counter.
                                triangle56_2.Enabled = 1
                                triangle56_2.Top = triangle56_1.Top
                                triangle56_2.Left = triangle56_1.Left
                                triangle56_2.Enabled = 1
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'calcul
        If trg1 = 1 Then
            ' A new calculseul form is created and shown for each successful mode-1 drop. Its rows
            ' stay empty until they are written below.
            Dim calcul3 As New calculseul   'calcul trois
            'ecrire les chiffres
            'haut
            calcul3.Show()
            ' The operation codes map to signs as follows: 1 is +, 2 is -, 3 is x and 4 is :. Row
            ' one pairs the anchor's d number with this piece's g number.
            If operation = 1 Then
                calcul3.chiffre1.Text = chiffre2d
                calcul3.chiffre2.Text = chiffre1g
                calcul3.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first, so that, for example, 7 and 2 give 7 -
                ' 2. When the two are equal, the Else branch writes chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul3.chiffre1.Text = chiffre2d
                    calcul3.chiffre2.Text = chiffre1g

                Else
                    calcul3.chiffre1.Text = chiffre1g
                    calcul3.chiffre2.Text = chiffre2d


                End If

                calcul3.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2. For example, Rnd = 0.7 gives Int(2.4) = 2, which puts chiffre1g first.
                ' Multiplication order is therefore a coin toss.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul3.chiffre1.Text = chiffre2d
                    calcul3.chiffre2.Text = chiffre1g

                Else
                    calcul3.chiffre1.Text = chiffre1g
                    calcul3.chiffre2.Text = chiffre2d


                End If
                calcul3.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, for example 8 : 2.
                If chiffre2d > chiffre1g Then
                    calcul3.chiffre1.Text = chiffre2d
                    calcul3.chiffre2.Text = chiffre1g

                Else
                    calcul3.chiffre1.Text = chiffre1g
                    calcul3.chiffre2.Text = chiffre2d


                End If
                calcul3.signe1.Text = ":"
            End If
            ' Row two appears only when a right neighbour matched. It pairs that triangle's g
            ' number with this piece's d number (4).
            If trd1 = 1 Then 'droite
                If operation = 1 Then
                    calcul3.chiffre3.Text = chiffre3g
                    calcul3.chiffre4.Text = chiffre1d
                    calcul3.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul3.chiffre3.Text = chiffre3g
                        calcul3.chiffre4.Text = chiffre1d

                    Else
                        calcul3.chiffre3.Text = chiffre1d
                        calcul3.chiffre4.Text = chiffre3g


                    End If

                    calcul3.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre3.Text = chiffre3g
                        calcul3.chiffre4.Text = chiffre1d

                    Else
                        calcul3.chiffre3.Text = chiffre1d
                        calcul3.chiffre4.Text = chiffre3g


                    End If
                    calcul3.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul3.chiffre3.Text = chiffre3g
                        calcul3.chiffre4.Text = chiffre1d

                    Else
                        calcul3.chiffre3.Text = chiffre1d
                        calcul3.chiffre4.Text = chiffre3g


                    End If
                    calcul3.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the above triangle's b number with this piece's h number (3).
            If trh1 = 1 Then  'bas
                If operation = 1 Then
                    calcul3.chiffre5.Text = chiffre4b
                    calcul3.chiffre6.Text = chiffre1h
                    calcul3.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul3.chiffre5.Text = chiffre4b
                        calcul3.chiffre6.Text = chiffre1h

                    Else
                        calcul3.chiffre5.Text = chiffre1h
                        calcul3.chiffre6.Text = chiffre4b


                    End If

                    calcul3.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre5.Text = chiffre4b
                        calcul3.chiffre6.Text = chiffre1h

                    Else
                        calcul3.chiffre5.Text = chiffre1h
                        calcul3.chiffre6.Text = chiffre4b

                    End If
                    calcul3.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul3.chiffre5.Text = chiffre4b
                        calcul3.chiffre6.Text = chiffre1h

                    Else
                        calcul3.chiffre5.Text = chiffre1h
                        calcul3.chiffre6.Text = chiffre4b

                    End If

                    calcul3.signe3.Text = ":"
                End If
            End If

            ' A side with no neighbour shows "/" in its two numbers and its result, and the result
            ' is disabled so no answer can be typed there.
            If trd1 = 0 Then
                calcul3.chiffre3.Text = "/"
                calcul3.chiffre4.Text = "/"
                calcul3.resultat2.Text = "/"
                calcul3.resultat2.Enabled = False
            End If
            If trh1 = 0 Then

                calcul3.chiffre5.Text = "/"
                calcul3.chiffre6.Text = "/"
                calcul3.resultat3.Text = "/"
                calcul3.resultat3.Enabled = False
            End If
            ' When neither extra side touched, the total is blanked and disabled as well, leaving
            ' only row one to answer.
            If trd1 = 0 And trh1 = 0 Then
                calcul3.total.Text = "/"
                calcul3.total.Enabled = False
            End If
            ' When chiffremultiple is 1, a nombrechiffre prefix is written before each number of
            ' every filled row. Row one is always filled once the form is shown.
            If chiffremultiple = 1 Then
                calcul3.m1.Text = nombrechiffre & " x"
                calcul3.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul3.m3.Text = nombrechiffre & " x"
                    calcul3.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calcul3.m5.Text = nombrechiffre & " x"
                    calcul3.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        'la suite pour la triangle56_2 à gauche sur le triangle non vide
        If trg1 = 0 Then
            ' Mode 2, tried only when mode 1 did not anchor: piece to the left of a placed
            ' triangle, within 10 pixels of its Top and of its Left - 30.
            For a = 1 To 61
                For b = 1 To 5 Step 2 ' descendre
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle56_2.Top < socle1.Top - triangle1_1.Height Then

                                ' The g key reads the anchor's left edge, which faces this piece's
                                ' right edge. Accepted colours are 3 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle56_2.Top - ctrl.Top <= 10 And triangle56_2.Top - ctrl.Top >= -10 And triangle56_2.Left - (ctrl.Left - 30) <= 10 And triangle56_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' Paired later with chiffre1d. gauche is set to 1 here
                                        ' only; it is left as it was in the other modes.
                                        chiffre2g = chiffreg
                                        triangle56_2.Top = ctrl.Top
                                        triangle56_2.Left = ctrl.Left - 30
                                        triangle56_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1


                                    Else
                                        ' As in mode 1, a clash within reach sends the piece home
                                        ' and skips the count.
                                        triangle56_2.Top = triangle56_1.Top
                                        triangle56_2.Left = triangle56_1.Left



                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Second side for mode 2: a placed triangle exactly 30 pixels to the left. Its d edge
            ' must be colour 2 or 4, and its number is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'couleur en face de triangle2
                                    couleur_triangle()
                                    If triangle56_2.Left - 30 = ctrl2.Left And triangle56_2.Top = ctrl2.Top Then


                                        If couleur = 2 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1


                                        Else
                                            triangle56_2.Top = triangle56_1.Top
                                            triangle56_2.Left = triangle56_1.Left
                                            triangle56_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If



                        Next

                    Next
                Next
            End If
            ' Third side for mode 2: the triangle 53 pixels above, checked the same way as in mode
            ' 1 and written into the same chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls


                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle56_2.Top - 53 = ctrl3.Top And triangle56_2.Left = ctrl3.Left Then


                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1


                                        Else
                                            triangle56_2.Top = triangle56_1.Top
                                            triangle56_2.Left = triangle56_1.Left
                                            triangle56_2.Enabled = True



                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next

                Next
            End If
            ' This overlap scan repeats the mode-1 check against the position mode 2 may have
            ' snapped to. It runs even when mode 2 did not anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then



                                If triangle56_2.Top = ctrl4.Top And triangle56_2.Left = ctrl4.Left And ctrl4.Name <> "triangle56_2" Then


                                    triangle56_2.Enabled = 1
                                    triangle56_2.Top = triangle56_1.Top
                                    triangle56_2.Left = triangle56_1.Left
                                    triangle56_2.Enabled = 1
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next

                Next
            Next
            ' Mode-2 form. Row one pairs chiffre2g with chiffre1d, row two pairs chiffre3d with
            ' chiffre1g, and row three pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calcul3 As New calculseul   'calcul trois pour la gauche
                'ecrire les chiffres
                'haut
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2g
                    calcul3.chiffre2.Text = chiffre1d
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first; on a tie chiffre1d comes first.
                    If chiffre2g > chiffre1d Then
                        calcul3.chiffre1.Text = chiffre2g
                        calcul3.chiffre2.Text = chiffre1d

                    Else
                        calcul3.chiffre1.Text = chiffre1d
                        calcul3.chiffre2.Text = chiffre2g


                    End If

                    calcul3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2g
                        calcul3.chiffre2.Text = chiffre1d

                    Else
                        calcul3.chiffre1.Text = chiffre1d
                        calcul3.chiffre2.Text = chiffre2g


                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul3.chiffre1.Text = chiffre2g
                        calcul3.chiffre2.Text = chiffre1d

                    Else
                        calcul3.chiffre1.Text = chiffre1d
                        calcul3.chiffre2.Text = chiffre2g


                    End If
                    calcul3.signe1.Text = ":"
                End If
                If trd2 = 1 Then 'droite
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' Larger first; on a tie chiffre1g comes first.
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g

                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d


                        End If

                        calcul3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g

                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d


                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g

                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d


                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then  'bas
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4b
                        calcul3.chiffre6.Text = chiffre1h
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul3.chiffre5.Text = chiffre4b
                            calcul3.chiffre6.Text = chiffre1h

                        Else
                            calcul3.chiffre5.Text = chiffre1h
                            calcul3.chiffre6.Text = chiffre4b


                        End If

                        calcul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4b
                            calcul3.chiffre6.Text = chiffre1h

                        Else
                            calcul3.chiffre5.Text = chiffre1h
                            calcul3.chiffre6.Text = chiffre4b


                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul3.chiffre5.Text = chiffre4b
                            calcul3.chiffre6.Text = chiffre1h

                        Else
                            calcul3.chiffre5.Text = chiffre1h
                            calcul3.chiffre6.Text = chiffre4b


                        End If

                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' Blanking uses the mode-2 flags trd2 and trh2 with the same rules as in mode 1.
                If trd2 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh2 = 0 Then

                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        'creuser en bas des deux côtes
        If trg1 = 0 And trg2 = 0 Then
            ' Mode 3, tried only when neither side mode anchored: piece beneath a placed triangle.
            ' The drop must be within 10 pixels of that triangle's Top + 53 and of its Left.
            For a = 1 To 61
                For b = 1 To 5 Step 2 ' descendre
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle56_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The b key reads the upper triangle's bottom edge, which touches
                                ' this piece's top. Any colour from 1 to 4 fits.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle56_2.Top - ctrl.Top - 53 <= 10 And triangle56_2.Top - ctrl.Top - 53 >= -10 And triangle56_2.Left - ctrl.Left <= 10 And triangle56_2.Left - ctrl.Left >= -10 Then


                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b" 'couleur en face de triangle
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snapping 53 pixels lower matches the vertical offset
                                        ' that modes 1 and 2 use when they look for the triangle
                                        ' above.
                                        triangle56_2.Top = ctrl.Top + 53
                                        triangle56_2.Left = ctrl.Left
                                        triangle56_2.Enabled = False
                                        ' chiffre2b holds the upper triangle's number for pairing
                                        ' with chiffre1h.
                                        trg3 = 1


                                    Else
                                        triangle56_2.Top = triangle56_1.Top
                                        triangle56_2.Left = triangle56_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Left side for mode 3: a triangle 30 pixels to the left whose d edge is colour 2 or
            ' 4. Its number goes into chiffre3d and is paired with chiffre1g.
            If trg3 = 1 Then 'gauche
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'couleur en face de triangle2
                                    couleur_triangle()
                                    If triangle56_2.Left - 30 = ctrl2.Left And triangle56_2.Top = ctrl2.Top Then


                                        If couleur = 2 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1


                                        Else
                                            triangle56_2.Top = triangle56_1.Top
                                            triangle56_2.Left = triangle56_1.Left
                                            triangle56_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If
            ' Right side for mode 3: a triangle 30 pixels to the right whose g edge is colour 3 or
            ' 4. The flag is named trh3, but it drives the third row, which pairs chiffre4g with
            ' chiffre1d.
            If trg3 = 1 Then 'droite
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls


                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle56_2.Left + 30 = ctrl3.Left And triangle56_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1


                                        Else
                                            triangle56_2.Top = triangle56_1.Top
                                            triangle56_2.Left = triangle56_1.Left
                                            triangle56_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' Overlap check for the mode-3 position, with the same self-name exclusion as before.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then


                                If triangle56_2.Top = ctrl4.Top And triangle56_2.Left = ctrl4.Left And ctrl4.Name <> "triangle56_2" Then


                                    triangle56_2.Enabled = 1
                                    triangle56_2.Top = triangle56_1.Top
                                    triangle56_2.Left = triangle56_1.Left
                                    triangle56_2.Enabled = 1
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next

                Next
            Next
            ' Mode-3 form. Row one pairs chiffre2b with chiffre1h, row two pairs chiffre3d with
            ' chiffre1g, and row three pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul   'calcul trois
                'ecrire les chiffres
                'haut
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first; on a tie chiffre1h comes first.
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h

                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b


                    End If

                    calcul3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h

                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b


                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h

                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b


                    End If
                    calcul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then 'droite
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g

                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d


                        End If

                        calcul3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g

                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d


                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g

                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d


                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then  'bas
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' Larger first; on a tie chiffre1d comes first.
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d

                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g


                        End If

                        calcul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d

                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g


                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d

                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g


                        End If

                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' Rows without a touching side are blanked from trd3 and trh3 in the same way.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then

                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' remettre la triangle en haut
        'revent dire que la place est juste
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            ' No mode anchored, so the piece returns to triangle56_1's position. This also covers
            ' the Top guard refusing every anchor near socle1.
            triangle56_2.Top = triangle56_1.Top
            triangle56_2.Left = triangle56_1.Left
        End If

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            ' The counter rises at most once per release, because at most one of the three modes
            ' can set its trg flag. The flags are tried in order, each mode only when the earlier
            ' ones stayed 0.
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
