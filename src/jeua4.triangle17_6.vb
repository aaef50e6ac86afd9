Imports AxTransPicture

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs for a release of any mouse button over triangle17_6; the piece's Top and Left at that
    ''' moment are the drop point every test below measures from, and a snap rewrites them to exact
    ''' grid positions.
    ''' </summary>
    Private Sub triangle17_6_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle17_6.MouseUpEvent

        ' One local per snap attempt; since the attempts exclude one another through trg1, trg2
        ' and trg3, at most one of them is instantiated on a given release, and each New opens a
        ' separate window rather than reusing an earlier one.
        Dim calculseul, calculseul2, calculseul3 As calculseul


        ' Button 2 is the right button and 1 the left, as in the ActiveX mouse events. A right
        ' click swaps this piece for triangle17_1, raised above overlapping controls. The placement
        ' tests below do not run after a right release.
        If e.button = 2 Then
            triangle17_6.Visible = False
            triangle17_1.Visible = True
            triangle17_1.BringToFront()
            Exit Sub
        End If


        ' Only a left release clears _mouseDown; a release reported with any button other than 1
        ' or 2 keeps the flag and still runs the placement tests.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not declared in this handler, so they keep their values from the
        ' previous release; zeroing them first stops an old snap from gating the scans or rows
        ' below. trgN marks that attempt N snapped, trdN and trhN that its second and third
        ' neighbour was found.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers of this piece's sides, used with the same pairing in all three attempts: g
        ' meets a left neighbour's d side, d meets a right neighbour's g side, and h meets the b
        ' side of a triangle 53 px above.
        chiffre1g = 4 'chiffres du triangle déplacé ici
        chiffre1d = 2
        chiffre1h = 5


        ' First attempt: the drop is tested against placed triangles named triangle1_1 to
        ' triangle61_5 with an odd last index, 183 names in all; each name is looked up by walking
        ' all of Panel1.Controls, and names with no control simply match nothing.
        For a = 1 To 61

            For b = 1 To 5 Step 2

                ' The name is matched against Ctrl.Name, so the order of Panel1.Controls decides
                ' which placed triangle is met first.
                triangle = "triangle" & a & "_" & b ' ici on part dans les triangles verts ou on les oranges , le triangle n'est plus au-dessus d'un autre, donc il peut etre positionné si sa couleur est identique à ceux présents au dessus des autres, donc je recherche la couleur

                For Each Ctrl In Panel1.Controls

                    If Ctrl.Name = triangle Then

                        ' Only disabled controls count as placed, the same marker this handler
                        ' sets on a snap. The drop must also lie strictly higher than socle1's top
                        ' minus one triangle height: with socle1.Top 500 and a height of 50, Top
                        ' 449 passes and 450 does not, so drops on or near the base never snap.
                        If Ctrl.Enabled = False And triangle17_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 skips the eight letters of "triangle", so for
                            ' triangle12_3 the suffix is "12_3" and couleur1 becomes "coul12_3d";
                            ' a length of 12 covers the longest suffix, such as "61_5".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur_triangle() is called with couleur1 already set and the test
                            ' below reads couleur straight after, so this order must hold. It runs
                            ' for every placed triangle, even ones far from the drop.
                            couleur_triangle()

                            ' Both offsets must lie within 10 px inclusive of a spot 30 px right
                            ' of the placed triangle. Example: placed at Top 100, Left 200, a drop
                            ' at Top 106, Left 222 gives 6 and -8, both in range, so the piece
                            ' snaps to Top 100, Left 230.
                            If (triangle17_6.Top - Ctrl.Top <= 10) And (triangle17_6.Top - Ctrl.Top >= -10) And (triangle17_6.Left - (Ctrl.Left + 30) <= 10) And (triangle17_6.Left - (Ctrl.Left + 30) >= -10) Then

                                ' The placed triangle's d side must carry code 2 or 4; throughout
                                ' this handler code 4 is accepted on any side, while d also takes
                                ' 2, g takes 1 and b takes 3.
                                If couleur = 2 Or couleur = 4 Then

                                    ' The number lookup reuses the colour key string, so colour
                                    ' and number always come from the same side of the same
                                    ' triangle.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" ' chiffre est la couleur

                                    ' chiffrage() is called with chiffre set and chiffred is read
                                    ' right after, so chiffre2d holds the number read for that
                                    ' side, used in row one of the calculation.
                                    chiffrage() 'déclencheur récupération chiffre

                                    chiffre2d = chiffred

                                    ' The snap overwrites the drop point with the exact spot,
                                    ' which the later scans need because they compare positions by
                                    ' strict equality.
                                    triangle17_6.Top = Ctrl.Top
                                    triangle17_6.Left = Ctrl.Left + 30
                                    ' Disabling the piece gives it the placed marker the scans
                                    ' test for; the rejections that follow a snap undo this with
                                    ' Enabled = True.
                                    triangle17_6.Enabled = False

                                    trg1 = 1
                                Else
                                    ' A wrong colour at a spot within tolerance sends the piece
                                    ' back to where triangle17_1 sits and ends the handler, with
                                    ' no counter change and no calculation window. Enabled is not
                                    ' reset here, unlike the later rejections that follow a snap.
                                    triangle17_6.Top = triangle17_1.Top
                                    triangle17_6.Left = triangle17_1.Left

                                    Exit Sub

                                End If
                            End If
                        End If
                    End If

                Next Ctrl
            Next b
        Next a

        ' Second scan, only after a snap: looks for a placed odd triangle exactly 30 px to the
        ' right on the same row and checks its g side against this piece's d side. Exact equality
        ' works only because the snap above moved the piece onto the grid.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d ' ici on part dans les triangles verts ou on les oranges

                    For Each Ctrl2 In Panel1.Controls

                        If Ctrl2.Name = triangle2 Then

                            ' Unlike the first scan, no socle limit is applied here, since the
                            ' piece has already been snapped.
                            If Ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' With the piece at Left 230, only a placed triangle at Left 260
                                ' on the same Top matches.
                                If (triangle17_6.Left + 30 = Ctrl2.Left) And (triangle17_6.Top = Ctrl2.Top) Then

                                    ' The right neighbour's g side must carry 1 or 4. A mismatch
                                    ' undoes the whole snap: the piece goes back to triangle17_1's
                                    ' spot, is re-enabled and the handler ends, even though the
                                    ' first contact was valid.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g" ' chiffre est la couleur

                                        chiffrage() 'déclencheur récupération chiffre

                                        ' chiffre3g feeds row two of the calculation, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle17_6.Top = triangle17_1.Top
                                        triangle17_6.Left = triangle17_1.Left
                                        triangle17_6.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If
                    Next Ctrl2
                Next d
            Next c
        End If

        ' Third scan: a placed odd triangle exactly 53 px above at the same Left, whose b side
        ' must carry 3 or 4; its number lands in chiffre4b for row three. A mismatch rejects the
        ' drop the same way as the second scan.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2


                    triangle3 = "triangle" & f & "_" & g ' ici on part dans les triangles verts ou on les oranges

                    For Each Ctrl3 In Panel1.Controls

                        If Ctrl3.Name = triangle3 Then

                            If Ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()

                                ' With the piece at Top 153, only a placed triangle at Top 100 and
                                ' the same Left matches.
                                If (triangle17_6.Top - 53 = Ctrl3.Top) And (triangle17_6.Left = Ctrl3.Left) Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b" ' chiffre est la couleur

                                        chiffrage() 'déclencheur récupération chiffre

                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else

                                        triangle17_6.Top = triangle17_1.Top
                                        triangle17_6.Left = triangle17_1.Left
                                        triangle17_6.Enabled = True

                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If


                    Next Ctrl3
                Next g
            Next f
        End If

        ' Occupancy check, run after the first attempt's scans whether or not it snapped: a placed
        ' even-numbered triangle at exactly the same Top and Left means the spot is taken. This
        ' piece is itself even-numbered and disabled after a snap, so its own name is excluded,
        ' otherwise it would always find itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each Ctrl4 In Panel1.Controls

                    If Ctrl4.Name = triangle4 Then

                        If Ctrl4.Enabled = False Then

                            If triangle17_6.Top = Ctrl4.Top And triangle17_6.Left = Ctrl4.Left And Ctrl4.Name <> "triangle17_6" Then
                                ' The spot is taken: the piece is re-enabled and returned to
                                ' triangle17_1's position. When no snap happened, this exit also
                                ' skips the second and third attempts for this release.
                                triangle17_6.Enabled = True

                                triangle17_6.Top = triangle17_1.Top
                                triangle17_6.Left = triangle17_1.Left
                                triangle17_6.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next Ctrl4
            Next i
        Next h

        ' The window opens only when the first attempt kept its snap; every rejection above has
        ' already left the handler.
        If trg1 = 1 Then
            ' on affiche le calcul correspondant au triangle orange déplacé vide, le calcul n'est pas en vert car l'utilisateur ne fait qu'ajouter un nombre obligatoirement , donc c'est une opération incomplete.

            calculseul = New calculseul

            ' Show() is modeless, so the labels are filled after the window is already on screen
            ' and the handler does not wait for an answer.
            calculseul.Show()

            ' operation picks the sign and operand order for each row; for a value other than 1 to
            ' 4 the row's labels are left unchanged.
            If operation = 1 Then 'addition

                ' Addition keeps a fixed order: the neighbour's number first, this piece's side
                ' second.
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            Else
                If operation = 2 Then 'soustraction

                    ' Subtraction puts the value that compares greater first so the difference
                    ' cannot be negative; ties take the else branch. Example: chiffre2d 7 and
                    ' chiffre1g 4 give 7 - 4, while chiffre2d 3 gives 4 - 3.
                    If chiffre2d > chiffre1g Then
                        calculseul.chiffre1.Text = chiffre2d
                        calculseul.chiffre2.Text = chiffre1g
                    Else

                        calculseul.chiffre1.Text = chiffre1g
                        calculseul.chiffre2.Text = chiffre2d
                    End If
                    calculseul.signe1.Text = "-"
                Else
                    If operation = 3 Then 'multiplication

                        Randomize()
                        ' Rnd() is in [0, 1), so 2 * Rnd() + 1 is in [1, 3) and Int yields 1 or 2
                        ' with even odds, choosing the operand order at random; Randomize()
                        ' reseeds from the timer first.
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul.chiffre1.Text = chiffre2d
                            calculseul.chiffre2.Text = chiffre1g
                        Else
                            calculseul.chiffre1.Text = chiffre1g
                            calculseul.chiffre2.Text = chiffre2d
                        End If


                        calculseul.signe1.Text = "x"
                    Else
                        If operation = 4 Then 'division

                            ' Division orders operands like subtraction, larger first: chiffre2d 8
                            ' with chiffre1g 4 shows 8 : 4.
                            If chiffre2d > chiffre1g Then
                                calculseul.chiffre1.Text = chiffre2d
                                calculseul.chiffre2.Text = chiffre1g
                            Else

                                calculseul.chiffre1.Text = chiffre1g
                                calculseul.chiffre2.Text = chiffre2d
                            End If

                            calculseul.signe1.Text = ":"
                        End If
                    End If
                End If
            End If

            ' Row two is filled only when the right neighbour was found and pairs chiffre3g with
            ' chiffre1d under the same four rules as row one.
            If trd1 = 1 Then 'dans le cas ouj'aa rappliqué le triangle vert et le triangle orange il existe un chiffre deja pour orange.
                If operation = 1 Then 'addition

                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                Else
                    If operation = 2 Then 'soustraction

                        ' Ties again take the else branch, putting chiffre1d first.
                        If chiffre3g > chiffre1d Then
                            calculseul.chiffre3.Text = chiffre3g
                            calculseul.chiffre4.Text = chiffre1d
                        Else

                            calculseul.chiffre3.Text = chiffre1d
                            calculseul.chiffre4.Text = chiffre3g
                        End If
                        calculseul.signe2.Text = "-"
                    Else
                        If operation = 3 Then 'multiplication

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
                        Else
                            If operation = 4 Then 'division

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
                    End If
                End If
            End If
            ' Row three pairs the upper neighbour's chiffre4b with chiffre1h, again under row
            ' one's ordering rules.
            If trh1 = 1 Then 'dans le cas ou l'on a placé aussi le bleu.
                If operation = 1 Then 'addition

                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                Else
                    If operation = 2 Then 'soustraction

                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else

                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "-"
                    Else
                        If operation = 3 Then 'multiplication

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
                        Else
                            If operation = 4 Then 'division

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
                    End If
                End If
            End If
            ' Row two is blanked only through its numbers and result; signe2 is not written on
            ' this path, so it keeps the text the new form starts with.
            If trd1 = 0 Then 'si le deplacement est simple , donc qu'il manque deux chiffre , de ce fait celui situé en orange disparait mais aussi l'opération et le résultat.
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                ' Disabling resultat2 keeps the blank row from being edited.
                calculseul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then 'idem pour le sinple , donc qu'il manque deux chiffre , de ce fait celui situé en orange disparait mais aussi l'opération et le résultat.
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If

            ' total is disabled only when both extra rows are empty; with one extra row present it
            ' stays enabled.
            If trd1 = 0 And trh1 = 0 Then 'si le deplacement est simple , donc qu'il manque deux chiffre , de ce fait celui situé en orange disparait mais aussi l'opération et le resultat.
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of row one, and of rows two and three
            ' only if filled, gets nombrechiffre followed by " x", for example "3 x" when
            ' nombrechiffre is 3.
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

        ' Second attempt, only if the first did not snap: the same scan over placed odd triangles,
        ' but the target spot is 30 px to their left and their g side is checked, since this
        ' piece's d side now faces it.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b ' ici on part dans les triangles verts ou on les oranges , le triangle n'est plus au-dessus d'un autre, donc il peut etre positionné si sa couleur est identique à ceux présents au dessus des autres, donc je recherche la couleur

                    For Each Ctrl In Panel1.Controls

                        If Ctrl.Name = triangle Then

                            If Ctrl.Enabled = False And triangle17_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' Tolerance as in the first attempt, now around Ctrl.Left - 30: a
                                ' placed triangle at Left 200 and a drop at Left 175 give 175 -
                                ' 170 = 5, inside, so the piece snaps to Left 170.
                                If (triangle17_6.Top - Ctrl.Top <= 10) And (triangle17_6.Top - Ctrl.Top >= -10) And (triangle17_6.Left - (Ctrl.Left - 30) <= 10) And (triangle17_6.Left - (Ctrl.Left - 30) >= -10) Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" ' chiffre est la couleur

                                        chiffrage() 'déclencheur récupération chiffre

                                        ' chiffre2g feeds row one of the second window, paired
                                        ' with chiffre1d.
                                        chiffre2g = chiffreg

                                        triangle17_6.Top = Ctrl.Top
                                        triangle17_6.Left = Ctrl.Left - 30
                                        triangle17_6.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only on this left-side snap; nothing in
                                        ' this handler reads it.
                                        gauche = 1

                                    Else
                                        triangle17_6.Top = triangle17_1.Top
                                        triangle17_6.Left = triangle17_1.Left

                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If


                    Next Ctrl
                Next b
            Next a

            ' Left neighbour: a placed odd triangle exactly 30 px to the left on the same row,
            ' whose d side must carry 2 or 4; its number goes to chiffre3d for row two, paired
            ' with chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d ' ici on part dans les triangles verts ou on les oranges

                        For Each Ctrl2 In Panel1.Controls

                            If Ctrl2.Name = triangle2 Then

                                If Ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    ' With the piece at Left 170, only a placed triangle at Left
                                    ' 140 on the same Top matches.
                                    If (triangle17_6.Left - 30 = Ctrl2.Left) And (triangle17_6.Top = Ctrl2.Top) Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" ' chiffre est la couleur

                                            chiffrage() 'déclencheur récupération chiffre

                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle17_6.Top = triangle17_1.Top
                                            triangle17_6.Left = triangle17_1.Left
                                            triangle17_6.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If
                        Next Ctrl2
                    Next d
                Next c
            End If
            ' Upper neighbour check as in the first attempt: 53 px above, b side 3 or 4, number
            ' into chiffre4b, which both attempts use for row three.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g ' ici on part dans les triangles verts ou on les oranges

                        For Each Ctrl3 In Panel1.Controls

                            If Ctrl3.Name = triangle3 Then

                                If Ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()

                                    If (triangle17_6.Top - 53 = Ctrl3.Top) And (triangle17_6.Left = Ctrl3.Left) Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b" ' chiffre est la couleur

                                            chiffrage() 'déclencheur récupération chiffre

                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else

                                            triangle17_6.Top = triangle17_1.Top
                                            triangle17_6.Left = triangle17_1.Left
                                            triangle17_6.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If


                        Next Ctrl3
                    Next g
                Next f
            End If


            ' Same occupancy check, now after the left-side attempt; a hit here ends the handler
            ' before the third attempt can run.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each Ctrl4 In Panel1.Controls

                        If Ctrl4.Name = triangle4 Then

                            If Ctrl4.Enabled = False Then

                                If triangle17_6.Top = Ctrl4.Top And triangle17_6.Left = Ctrl4.Left And Ctrl4.Name <> "triangle17_6" Then
                                    triangle17_6.Enabled = True

                                    triangle17_6.Top = triangle17_1.Top
                                    triangle17_6.Left = triangle17_1.Left
                                    triangle17_6.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next Ctrl4
                Next i
            Next h

            ' Second window, built like the first but with row one as chiffre2g against chiffre1d,
            ' row two as chiffre3d against chiffre1g and row three as chiffre4b against chiffre1h.
            If trg2 = 1 Then

                calculseul2 = New calculseul

                calculseul2.Show()

                If operation = 1 Then 'addition

                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                Else
                    If operation = 2 Then 'soustraction

                        If chiffre2g > chiffre1d Then
                            calculseul2.chiffre1.Text = chiffre2g
                            calculseul2.chiffre2.Text = chiffre1d
                        Else

                            calculseul2.chiffre1.Text = chiffre1d
                            calculseul2.chiffre2.Text = chiffre2g
                        End If
                        calculseul2.signe1.Text = "-"
                    Else
                        If operation = 3 Then 'multiplication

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
                        Else
                            If operation = 4 Then 'division

                                If chiffre2g > chiffre1d Then
                                    calculseul2.chiffre1.Text = chiffre2g
                                    calculseul2.chiffre2.Text = chiffre1d
                                Else

                                    calculseul2.chiffre1.Text = chiffre1d
                                    calculseul2.chiffre2.Text = chiffre2g
                                End If

                                calculseul2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                If trd2 = 1 Then 'dans le cas ou j'ai rappliqué le triangle vert et le triangle orange il existe un chiffre deja pour orange.
                    If operation = 1 Then 'addition

                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    Else
                        If operation = 2 Then 'soustraction

                            If chiffre3d > chiffre1g Then
                                calculseul2.chiffre3.Text = chiffre3d
                                calculseul2.chiffre4.Text = chiffre1g
                            Else

                                calculseul2.chiffre3.Text = chiffre1g
                                calculseul2.chiffre4.Text = chiffre3d
                            End If
                            calculseul2.signe2.Text = "-"
                        Else
                            If operation = 3 Then 'multiplication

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
                            Else
                                If operation = 4 Then 'division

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
                        End If
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then 'addition

                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    Else
                        If operation = 2 Then 'soustraction

                            If chiffre4b > chiffre1h Then
                                calculseul2.chiffre5.Text = chiffre4b
                                calculseul2.chiffre6.Text = chiffre1h
                            Else

                                calculseul2.chiffre5.Text = chiffre1h
                                calculseul2.chiffre6.Text = chiffre4b
                            End If
                            calculseul2.signe3.Text = "-"
                        Else
                            If operation = 3 Then 'multiplication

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
                            Else
                                If operation = 4 Then 'division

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
                        End If
                    End If
                End If
                ' Missing rows are blanked as in the first window: an empty row shows "/" with its
                ' result disabled, and total is disabled only if both extra rows are empty.
                If trd2 = 0 Then 'en cass ou ilreste une case vide en orange et que l'on deplace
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
                ' Prefixes again go only on row one and on the extra rows that were filled.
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
        ' Third attempt, only if neither side snap happened: the piece is tested for a spot 53 px
        ' below a placed odd triangle, which brings its h side against that triangle's b side.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b ' ici on part dans les triangles verts ou on les oranges , le triangle n'est plus au-dessus d'un autre, donc il peut etre positionné si sa couleur est identique à ceux présents au dessus des autres, donc je recherch la couleur

                    For Each Ctrl In Panel1.Controls

                        If Ctrl.Name = triangle Then

                            If Ctrl.Enabled = False And triangle17_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()

                                ' The vertical offset is measured from 53 px below the placed
                                ' triangle and the horizontal one from its Left, each within 10
                                ' px. Example: placed at Top 100, Left 200, a drop at Top 160,
                                ' Left 195 gives 160 - 100 - 53 = 7 and -5, so it snaps to Top
                                ' 153, Left 200.
                                If (triangle17_6.Top - Ctrl.Top - 53 <= 10) And (triangle17_6.Top - Ctrl.Top - 53 >= -10) And ((triangle17_6.Left - Ctrl.Left <= 10) And (triangle17_6.Left - Ctrl.Left >= -10)) Then

                                    ' Only b-side codes 3 or 4 accept the piece; anything else
                                    ' returns it to triangle17_1's position without re-enabling
                                    ' it.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b" ' chiffre est la couleur

                                        chiffrage() 'déclencheur récupération chiffre

                                        ' chiffre2b holds the upper triangle's b-side number and
                                        ' feeds row one of the third window, paired with
                                        ' chiffre1h.
                                        chiffre2b = chiffreb

                                        triangle17_6.Top = Ctrl.Top + 53 'on rappl le triangle bleu 53 pixels plus bas que les verts et orange
                                        triangle17_6.Left = Ctrl.Left
                                        triangle17_6.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle17_6.Top = triangle17_1.Top
                                        triangle17_6.Left = triangle17_1.Left

                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If


                    Next Ctrl
                Next b
            Next a
            ' After the snap below, the side neighbours are found by exact position: the left
            ' one's d side (2 or 4) gives chiffre3d, the right one's g side (1 or 4) gives
            ' chiffre4g, and either mismatch rejects the whole drop.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d ' ici on part dans les triangles verts ou on les oranges

                        For Each Ctrl2 In Panel1.Controls

                            If Ctrl2.Name = triangle2 Then

                                If Ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    ' With the piece at Left 200 on Top 153, only a left neighbour
                                    ' at Left 170 on Top 153 matches.
                                    If (triangle17_6.Left - 30 = Ctrl2.Left) And (triangle17_6.Top = Ctrl2.Top) Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" ' chiffre est la couleur

                                            chiffrage() 'déclencheur récupération chiffre

                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle17_6.Top = triangle17_1.Top
                                            triangle17_6.Left = triangle17_1.Left
                                            triangle17_6.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If
                        Next Ctrl2
                    Next d
                Next c
            End If

            ' In this attempt row three comes from the right neighbour instead of from a triangle
            ' above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2


                        triangle3 = "triangle" & f & "_" & g ' ici on part dans les triangles verts ou on les oranges

                        For Each Ctrl3 In Panel1.Controls

                            If Ctrl3.Name = triangle3 Then

                                If Ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    ' With the piece at Left 200, the right neighbour must sit at
                                    ' Left 230 on the same Top.
                                    If (triangle17_6.Left + 30 = Ctrl3.Left) And (triangle17_6.Top = Ctrl3.Top) Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g" ' chiffre est la couleur

                                            chiffrage() 'déclencheur récupération chiffre

                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else

                                            triangle17_6.Top = triangle17_1.Top
                                            triangle17_6.Left = triangle17_1.Left
                                            triangle17_6.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next Ctrl3
                    Next g
                Next f
            End If


            ' Same occupancy test as in the other attempts, applied to the spot below.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each Ctrl4 In Panel1.Controls

                        If Ctrl4.Name = triangle4 Then

                            If Ctrl4.Enabled = False Then

                                If triangle17_6.Top = Ctrl4.Top And triangle17_6.Left = Ctrl4.Left And Ctrl4.Name <> "triangle17_6" Then
                                    triangle17_6.Enabled = True

                                    triangle17_6.Top = triangle17_1.Top
                                    triangle17_6.Left = triangle17_1.Left
                                    triangle17_6.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next Ctrl4
                Next i
            Next h

            ' Third window: row one is chiffre2b against chiffre1h, row two chiffre3d against
            ' chiffre1g and row three chiffre4g against chiffre1d, each ordered by the rules of
            ' the first window.
            If trg3 = 1 Then

                calculseul3 = New calculseul

                calculseul3.Show()


                If operation = 1 Then 'addition

                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                Else
                    If operation = 2 Then 'soustraction

                        If chiffre2b > chiffre1h Then
                            calculseul3.chiffre1.Text = chiffre2b
                            calculseul3.chiffre2.Text = chiffre1h
                        Else

                            calculseul3.chiffre1.Text = chiffre1h
                            calculseul3.chiffre2.Text = chiffre2b
                        End If
                        calculseul3.signe1.Text = "-"
                    Else
                        If operation = 3 Then 'multiplication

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
                        Else
                            If operation = 4 Then 'division

                                If chiffre2b > chiffre1h Then
                                    calculseul3.chiffre1.Text = chiffre2b
                                    calculseul3.chiffre2.Text = chiffre1h
                                Else

                                    calculseul3.chiffre1.Text = chiffre1h
                                    calculseul3.chiffre2.Text = chiffre2b
                                End If

                                calculseul3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                If trd3 = 1 Then 'dans le cas ou j'ai rappliqué le triangle vert et le triangle orange il existe un chiffre deja pour orange.
                    If operation = 1 Then 'addition

                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    Else
                        If operation = 2 Then 'soustraction

                            If chiffre3d > chiffre1g Then
                                calculseul3.chiffre3.Text = chiffre3d
                                calculseul3.chiffre4.Text = chiffre1g
                            Else

                                calculseul3.chiffre3.Text = chiffre1g
                                calculseul3.chiffre4.Text = chiffre3d
                            End If
                            calculseul3.signe2.Text = "-"
                        Else
                            If operation = 3 Then 'multiplication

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
                            Else
                                If operation = 4 Then 'division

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
                        End If
                    End If
                End If

                ' Row three here uses the right neighbour's chiffre4g, paired with this piece's
                ' d-side number chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then 'addition

                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    Else
                        If operation = 2 Then 'soustraction

                            If chiffre4g > chiffre1d Then
                                calculseul3.chiffre5.Text = chiffre4g
                                calculseul3.chiffre6.Text = chiffre1d
                            Else

                                calculseul3.chiffre5.Text = chiffre1d
                                calculseul3.chiffre6.Text = chiffre4g
                            End If
                            calculseul3.signe3.Text = "-"
                        Else
                            If operation = 3 Then 'multiplication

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
                            Else
                                If operation = 4 Then 'division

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
                        End If
                    End If
                End If
                ' Blanking and the nombrechiffre prefixes below follow the first window, keyed on
                ' trd3 and trh3.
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

        ' No attempt snapped and no rejection exited, so the drop was within 10 px of no snap spot
        ' beside or below a placed odd triangle, or was not above the socle limit.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle17_6.Top = triangle17_1.Top
            triangle17_6.Left = triangle17_1.Left 'dans le cas où l'utilisateur déplace le triangle dans une mauvaise partie , d'ou là c'est que c une mauvaise positionnement donc le triangle retourne à sa base

        End If
        ' Since the attempts exclude one another, at most one flag is set and the counter rises by
        ' exactly one per successful drop; rejected drops left earlier and never reach here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            ' compteur.Text is rewritten from the running total on each successful drop.
            compteur.Text = compteurtriangle

        End If
    End Sub
End Class
