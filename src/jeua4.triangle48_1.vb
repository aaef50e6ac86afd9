' Handles the release of triangle48_1 on Panel1: it snaps the piece beside or above a piece
' already placed there and turns each fit into an arithmetic exercise. On a release that is not a
' right click it tries three placements in order: to the right of a disabled even-suffix piece,
' then to its left, then above it. Each accepted placement also looks for neighbours exactly in
' line with it, and these supply a second and a third pair of operands. Colour codes come from
' couleur_triangle() through the shared couleur1 and couleur fields, and digits come from
' chiffrage() through chiffre and chiffred, chiffreg or chiffreh, so each call must follow the
' assignment of its input field. A successful drop opens one calculseul form for the current
' operation and raises compteurtriangle, and a refused drop sends the piece back to where
' triangle48_2 lies.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs once for each button release on triangle48_1. A right release only swaps the controls.
    ''' Otherwise every placement flag is cleared and the three placement attempts run one after
    ''' another. The second attempt runs only when the first found no spot, and the third only when
    ''' neither did, so at most one calculseul form opens per release. Exit Sub is the refusal path:
    ''' it moves the piece back onto triangle48_2's position and leaves the counter and forms
    ''' untouched.
    ''' </summary>
    Private Sub triangle48_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle48_1.MouseUpEvent

        ' In these mouse codes 2 is the right button and 1 the left. A right click swaps this
        ' control for triangle48_2, and the placement checks below do not run afterwards.
        If e.button = 2 Then

            triangle48_1.Visible = False
            triangle48_2.Visible = True
            triangle48_2.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any other code that is not a right click still
        ' runs all the checks below but leaves that field as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine placement flags restart at 0 on every release, so a fit found on an earlier
        ' drop cannot open a form or raise the counter now. The trg, trd and trh flags suffixed 1,
        ' 2 and 3 belong to the right, left and above placement branches, in that order.
        trg1 = 0
        trd1 = 0
        trh1 = 0 'pour chaque triangle
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These fixed values are set again on each release and are the partner operands for every
        ' row of the forms below. Which one pairs with which row depends on the branch. In the
        ' right-side branch, for example, chiffre1g goes with row one, chiffre1d with row two and
        ' chiffre1b with row three.
        chiffre1g = 2 'pour que il y ai le meme résultat si les triangles sont a chaque fois enlever (triangles corrects) déplacer d'un cran et replacer (le besoin pour le résultat ne se fait pas sentir car les 5 chiffres ne marche pas avec les triangles minuscules)
        chiffre1d = 7
        chiffre1b = 4

        ' First attempt. It walks every name triangleA_B with A from 1 to 61 and B equal to 2, 4
        ' or 6, which makes 183 names. For each name it scans all of Panel1's controls for the one
        ' that carries it.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                triangle = "triangle" + a.ToString + "_" + b.ToString

                For Each ctrl In Panel1.Controls

                    ' A candidate must be disabled, which is the state this handler gives
                    ' triangle48_1 once it is placed. It must also sit higher than one triangle1_1
                    ' height above socle1. For example, with socle1.Top 400 and a height of 53,
                    ' only controls whose Top is under 347 count.
                    If ctrl.Name = (triangle) AndAlso ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                        ' Mid(triangle, 9, 12) drops the eight characters of "triangle" and keeps
                        ' the rest, so triangle12_4 gives couleur1 = "coul12_4d". The d suffix is
                        ' the one read when triangle48_1 lands to the right of that piece.
                        couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                        ' couleur_triangle() works from couleur1 and the code then tests couleur,
                        ' so couleur1 must be assigned first. The code is fetched for every
                        ' qualifying piece, even one too far away to matter.
                        couleur_triangle()

                        ' Snap test: triangle48_1 must lie within 10 pixels vertically of the
                        ' piece and within 10 pixels horizontally of a point 30 pixels to its
                        ' right. Example: a piece at Left 100, Top 200 and a drop at Left 138, Top
                        ' 207 give offsets of 138 - 130 = 8 and 7. Both are inside the limit, so
                        ' the piece snaps to Left 130, Top 200.
                        If triangle48_1.Top - ctrl.Top <= 10 And triangle48_1.Top - ctrl.Top >= -10 And triangle48_1.Left - (ctrl.Left + 30) <= 10 And triangle48_1.Left - (ctrl.Left + 30) >= -10 Then

                            ' Codes 1 to 4 accept a right-side fit. Any other code refuses the
                            ' drop at once, even if another piece later in the scan would have
                            ' fitted.
                            If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                ' The code sets chiffre before calling chiffrage() and then reads
                                ' the digit back from chiffred. That digit becomes chiffre2d, the
                                ' first operand of row one.
                                chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                chiffrage()
                                chiffre2d = chiffred

                                ' The piece is moved exactly onto the snap point: the same Top and
                                ' a Left 30 pixels further right. This lets the neighbour tests
                                ' below use exact equality. If a later piece in the scan also
                                ' passes the tolerance test against this new position, it
                                ' overwrites chiffre2d and the position, so the last match wins.
                                triangle48_1.Top = ctrl.Top
                                triangle48_1.Left = ctrl.Left + 30
                                ' Disabling triangle48_1 marks it as placed. The later refusal
                                ' paths below enable it again.
                                triangle48_1.Enabled = False
                                trg1 = 1
                            Else
                                ' Refusal: the piece jumps back onto triangle48_2's spot. The
                                ' handler ends before the overlap check, the form and the counter.
                                triangle48_1.Top = triangle48_2.Top
                                triangle48_1.Left = triangle48_2.Left

                                Exit Sub
                            End If

                        End If
                    End If

                Next
            Next

        Next


        ' Second row, reached only after a right-side snap. It looks among disabled even-suffix
        ' pieces for one whose Left is exactly triangle48_1.Left + 30 at the same Top. No
        ' tolerance and no height limit apply here.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" + c.ToString + "_" + d.ToString

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = (triangle2) Then
                            If ctrl2.Enabled = False Then 'la piece rentre le long du triangle à cotés verticaux mais le centre est à 30 pixels à filiform suivant pour rentrer comme il faut il faut donc le centre de la piece soit 30 pixels a gauche 'donc si il est vertical on le met a faux triangle1 left + 30= original 
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g" 'le triangle n'est  vertical qu'avec les couleurs jaunes et bordeaux 'couleur1 = cherche a connaitre la couleur de la piece. fonctionne donc si le triangle 2 est plein que on cherche si derriere triangle1 et nous permet si derriere triangle 1, et que la piece est une de ces couleurs nous connaitrons le chiffre des dizaines en sachant que le deuxieme triangle ne peut contenir une piece contenant le chiffre 4 '
                                couleur_triangle()

                                If triangle48_1.Left + 30 = ctrl2.Left And triangle48_1.Top = ctrl2.Top Then

                                    ' Only codes 3 and 4 on that neighbour give a second operand,
                                    ' stored in chiffre3g, and set trd1. Any other colour at that
                                    ' exact spot undoes the whole placement: triangle48_1 is
                                    ' enabled again and returned to triangle48_2's position.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                        chiffrage()

                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle48_1.Top = triangle48_2.Top
                                        triangle48_1.Left = triangle48_2.Left
                                        triangle48_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        ' Third row. It looks for a disabled even-suffix piece exactly 53 pixels below
        ' triangle48_1 at the same Left and reads that piece's h code. For example, triangle48_1
        ' at Top 200 matches only a piece at Top 253.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" + f.ToString + "_" + g.ToString

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = (triangle3) Then
                            If ctrl3.Enabled = False Then 'tous les triangles 3 qui apres l'avoir enlever a été replacer a la bonne place revienne au gauche ref (triangle3 pour créer la couleur2="leur" donc un triangle 3 vert pourrait être rouge ou vert et pour le différencier nous allons tester si le triangle 2 est vide ou pas )

                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()

                                If triangle48_1.Top + 53 = ctrl3.Top And triangle48_1.Left = ctrl3.Left Then

                                    ' Codes 1 and 4 give chiffre4h and set trh1. Any other colour
                                    ' at that spot undoes the placement, just as a wrong neighbour
                                    ' does in the second row.
                                    If couleur = 1 Or couleur = 4 Then 'si c'est un triangle vert
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"

                                        chiffrage()

                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        triangle48_1.Top = triangle48_2.Top
                                        triangle48_1.Left = triangle48_2.Left
                                        triangle48_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" + h.ToString + "_" + i.ToString

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = (triangle4) Then
                        If ctrl4.Enabled = False Then

                            ' On overlap the piece is enabled again and sent back before any form
                            ' opens or the counter moves. This happens even when all three rows
                            ' were matched.
                            If triangle48_1.Top = ctrl4.Top And triangle48_1.Left = ctrl4.Left And ctrl4.Name <> "triangle48_1" Then
                                triangle48_1.Enabled = True
                                triangle48_1.Top = triangle48_2.Top
                                triangle48_1.Left = triangle48_2.Left
                                triangle48_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Form for a right-side fit. Row one always pairs chiffre2d with chiffre1g. Row two pairs
        ' chiffre3g with chiffre1d when trd1 is set, and row three pairs chiffre4h with chiffre1b
        ' when trh1 is set.
        If trg1 = 1 Then

            Dim calcul28 As New calculseul() 'en dehors du for pour que un seul calcul28 soit créer
            calcul28.Show()

            ' operation picks the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":". For
            ' 2 and 4, the operand that compares greater goes into chiffre1, so chiffre2d 3 with
            ' chiffre1g 2 shows 3 - 2, while chiffre2d 1 shows 2 - 1. A tie takes the Else order.
            ' Any other value of operation leaves row one's operands and sign as they were.
            If operation = 1 Then

                calcul28.chiffre1.Text = chiffre2d
                calcul28.chiffre2.Text = chiffre1g

                calcul28.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then

                    calcul28.chiffre1.Text = chiffre2d
                    calcul28.chiffre2.Text = chiffre1g
                Else
                    calcul28.chiffre1.Text = chiffre1g
                    calcul28.chiffre2.Text = chiffre2d
                End If
                calcul28.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds Rnd from the system timer. Rnd returns a value of at least 0
                ' and below 1, so 2 * Rnd() + 1 falls in [1, 3) and Int gives 1 or 2 with even
                ' odds. The result decides which operand is written first.
                Randomize()
                mul = Int((2) * Rnd() + 1) 'choisir aleatoirement par le hazard un nombre pour retourner les deux nombre sans raison
                If mul = 1 Then
                    calcul28.chiffre1.Text = chiffre2d
                    calcul28.chiffre2.Text = chiffre1g
                Else
                    calcul28.chiffre1.Text = chiffre1g
                    calcul28.chiffre2.Text = chiffre2d
                End If

                calcul28.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul28.chiffre1.Text = chiffre2d
                    calcul28.chiffre2.Text = chiffre1g
                Else
                    calcul28.chiffre1.Text = chiffre1g
                    calcul28.chiffre2.Text = chiffre2d
                End If

                calcul28.signe1.Text = ":"
            End If

            ' Row two uses the same operation rules as row one and is filled only when trd1 was
            ' set. Otherwise the trd1 = 0 block below blanks it.
            If trd1 = 1 Then

                If operation = 1 Then

                    calcul28.chiffre3.Text = chiffre3g
                    calcul28.chiffre4.Text = chiffre1d


                    calcul28.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul28.chiffre3.Text = chiffre3g
                        calcul28.chiffre4.Text = chiffre1d
                    Else
                        calcul28.chiffre3.Text = chiffre1d
                        calcul28.chiffre4.Text = chiffre3g
                    End If
                    calcul28.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        calcul28.chiffre3.Text = chiffre3g
                        calcul28.chiffre4.Text = chiffre1d
                    Else
                        calcul28.chiffre3.Text = chiffre1d
                        calcul28.chiffre4.Text = chiffre3g
                    End If

                    calcul28.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul28.chiffre3.Text = chiffre3g
                        calcul28.chiffre4.Text = chiffre1d
                    Else
                        calcul28.chiffre3.Text = chiffre1d
                        calcul28.chiffre4.Text = chiffre3g
                    End If

                    calcul28.signe2.Text = ":"

                End If
            End If

            ' Row three follows the same pattern with chiffre4h and chiffre1b and is filled only
            ' when trh1 was set.
            If trh1 = 1 Then

                If operation = 1 Then

                    calcul28.chiffre5.Text = chiffre4h
                    calcul28.chiffre6.Text = chiffre1b


                    calcul28.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul28.chiffre5.Text = chiffre4h
                        calcul28.chiffre6.Text = chiffre1b
                    Else
                        calcul28.chiffre5.Text = chiffre1b
                        calcul28.chiffre6.Text = chiffre4h
                    End If
                    calcul28.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        calcul28.chiffre5.Text = chiffre4h
                        calcul28.chiffre6.Text = chiffre1b
                    Else
                        calcul28.chiffre5.Text = chiffre1b
                        calcul28.chiffre6.Text = chiffre4h
                    End If

                    calcul28.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul28.chiffre5.Text = chiffre4h
                        calcul28.chiffre6.Text = chiffre1b
                    Else
                        calcul28.chiffre5.Text = chiffre1b
                        calcul28.chiffre6.Text = chiffre4h
                    End If

                    calcul28.signe3.Text = ":"

                End If

            End If

            ' A row without a neighbour shows "/" in both operands and in its result. Its result
            ' box is also disabled, so no answer can be entered there.
            If trd1 = 0 Then

                calcul28.chiffre3.Text = "/"
                calcul28.chiffre4.Text = "/"
                calcul28.resultat2.Text = "/"
                calcul28.resultat2.Enabled = False

            End If

            If trh1 = 0 Then

                calcul28.chiffre5.Text = "/"
                calcul28.chiffre6.Text = "/"
                calcul28.resultat3.Text = "/"
                calcul28.resultat3.Enabled = False

            End If

            ' When neither extra row is in use, the total box is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then

                calcul28.total.Text = "/"
                calcul28.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of a row in use gets nombrechiffre
            ' followed by " x", so nombrechiffre 10 gives "10 x". Labels of rows not in use are
            ' left as they are.
            If chiffremultiple = 1 Then

                calcul28.m1.Text = nombrechiffre & " x"
                calcul28.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    calcul28.m3.Text = nombrechiffre & " x"
                    calcul28.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then

                    calcul28.m5.Text = nombrechiffre & " x"
                    calcul28.m6.Text = nombrechiffre & " x"

                End If


            End If

        End If



        ' Second attempt, run only when no right-side snap happened. It uses the same scan and
        ' height limit, but the drop must be near the point 30 pixels to the left of a placed
        ' piece, and that piece is read through its g code. Example: a piece at Left 100, Top 200
        ' and a drop at Left 75, Top 195 give 75 - 70 = 5 and -5, so the piece snaps to Left 70,
        ' Top 200.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = (triangle) AndAlso ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                            couleur_triangle()

                            If triangle48_1.Top - ctrl.Top <= 10 And triangle48_1.Top - ctrl.Top >= -10 And triangle48_1.Left - (ctrl.Left - 30) <= 10 And triangle48_1.Left - (ctrl.Left - 30) >= -10 Then

                                ' Only codes 3 and 4 accept a left-side fit and provide chiffre2g.
                                ' This is the only place that sets gauche to 1, and nothing in
                                ' this handler resets it.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                    chiffrage()
                                    chiffre2g = chiffreg

                                    triangle48_1.Top = ctrl.Top
                                    triangle48_1.Left = ctrl.Left - 30
                                    triangle48_1.Enabled = False
                                    trg2 = 1
                                    gauche = 1
                                Else
                                    triangle48_1.Top = triangle48_2.Top
                                    triangle48_1.Left = triangle48_2.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second row for a left-side fit. The neighbour must sit exactly at Left
            ' triangle48_1.Left - 30 and the same Top. Any code from 1 to 4 on its d side gives
            ' chiffre3d and sets trd2, and another colour there undoes the placement.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = (triangle2) Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle48_1.Left - 30 = ctrl2.Left And triangle48_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle48_1.Top = triangle48_2.Top
                                            triangle48_1.Left = triangle48_2.Left
                                            triangle48_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' The third row is found exactly as in the first branch: a piece 53 pixels below,
            ' codes 1 or 4 on its h side, feeding chiffre4h and trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = (triangle3) Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()

                                    If triangle48_1.Top + 53 = ctrl3.Top And triangle48_1.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"

                                            chiffrage()

                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle48_1.Top = triangle48_2.Top
                                            triangle48_1.Left = triangle48_2.Left
                                            triangle48_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as after the first attempt, now run against the left-side snap
            ' position or the unchanged drop position.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = (triangle4) Then
                            If ctrl4.Enabled = False Then

                                If triangle48_1.Top = ctrl4.Top And triangle48_1.Left = ctrl4.Left And ctrl4.Name <> "triangle48_1" Then
                                    triangle48_1.Enabled = True
                                    triangle48_1.Top = triangle48_2.Top
                                    triangle48_1.Left = triangle48_2.Left
                                    triangle48_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for a left-side fit. Row one pairs chiffre2g with chiffre1d, row two chiffre3d
            ' with chiffre1g, and row three chiffre4h with chiffre1b. Each row uses the same
            ' operation, ordering and random-swap rules as the first form.
            If trg2 = 1 Then

                Dim calcul29 As New calculseul() 'en dehors du for pour que un seul calcul29 soit créer
                calcul29.Show()

                If operation = 1 Then

                    calcul29.chiffre1.Text = chiffre2g
                    calcul29.chiffre2.Text = chiffre1d

                    calcul29.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then

                        calcul29.chiffre1.Text = chiffre2g
                        calcul29.chiffre2.Text = chiffre1d
                    Else
                        calcul29.chiffre1.Text = chiffre1d
                        calcul29.chiffre2.Text = chiffre2g
                    End If
                    calcul29.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2) * Rnd() + 1) 'choisir aleatoirement par le hazard un nombre pour retourner les deux nombre sans raison
                    If mul = 1 Then
                        calcul29.chiffre1.Text = chiffre2g
                        calcul29.chiffre2.Text = chiffre1d
                    Else
                        calcul29.chiffre1.Text = chiffre1d
                        calcul29.chiffre2.Text = chiffre2g
                    End If

                    calcul29.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul29.chiffre1.Text = chiffre2g
                        calcul29.chiffre2.Text = chiffre1d
                    Else
                        calcul29.chiffre1.Text = chiffre1d
                        calcul29.chiffre2.Text = chiffre2g
                    End If

                    calcul29.signe1.Text = ":"
                End If

                If trd2 = 1 Then

                    If operation = 1 Then

                        calcul29.chiffre3.Text = chiffre3d
                        calcul29.chiffre4.Text = chiffre1g


                        calcul29.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul29.chiffre3.Text = chiffre3d
                            calcul29.chiffre4.Text = chiffre1g
                        Else
                            calcul29.chiffre3.Text = chiffre1g
                            calcul29.chiffre4.Text = chiffre3d
                        End If
                        calcul29.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calcul29.chiffre3.Text = chiffre3d
                            calcul29.chiffre4.Text = chiffre1g
                        Else
                            calcul29.chiffre3.Text = chiffre1g
                            calcul29.chiffre4.Text = chiffre3d
                        End If

                        calcul29.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul29.chiffre3.Text = chiffre3d
                            calcul29.chiffre4.Text = chiffre1g
                        Else
                            calcul29.chiffre3.Text = chiffre1g
                            calcul29.chiffre4.Text = chiffre3d
                        End If

                        calcul29.signe2.Text = ":"

                    End If
                End If

                If trh2 = 1 Then

                    If operation = 1 Then

                        calcul29.chiffre5.Text = chiffre4h
                        calcul29.chiffre6.Text = chiffre1b


                        calcul29.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul29.chiffre5.Text = chiffre4h
                            calcul29.chiffre6.Text = chiffre1b
                        Else
                            calcul29.chiffre5.Text = chiffre1b
                            calcul29.chiffre6.Text = chiffre4h
                        End If
                        calcul29.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calcul29.chiffre5.Text = chiffre4h
                            calcul29.chiffre6.Text = chiffre1b
                        Else
                            calcul29.chiffre5.Text = chiffre1b
                            calcul29.chiffre6.Text = chiffre4h
                        End If

                        calcul29.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul29.chiffre5.Text = chiffre4h
                            calcul29.chiffre6.Text = chiffre1b
                        Else
                            calcul29.chiffre5.Text = chiffre1b
                            calcul29.chiffre6.Text = chiffre4h
                        End If

                        calcul29.signe3.Text = ":"

                    End If
                End If

                ' Rows without a neighbour are blanked with "/" and disabled as in the first form,
                ' and the total follows when both extra rows are absent.
                If trd2 = 0 Then

                    calcul29.chiffre3.Text = "/"
                    calcul29.chiffre4.Text = "/"
                    calcul29.resultat2.Text = "/"
                    calcul29.resultat2.Enabled = False
                End If

                If trh2 = 0 Then

                    calcul29.chiffre5.Text = "/"
                    calcul29.chiffre6.Text = "/"
                    calcul29.resultat3.Text = "/"
                    calcul29.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then

                    calcul29.total.Text = "/"
                    calcul29.total.Enabled = False
                End If

                ' The multiplier prefix rule is the same as in the first form and applies only to
                ' rows that were filled.
                If chiffremultiple = 1 Then

                    calcul29.m1.Text = nombrechiffre & " x"
                    calcul29.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        calcul29.m3.Text = nombrechiffre & " x"
                        calcul29.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then

                        calcul29.m5.Text = nombrechiffre & " x"
                        calcul29.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If

            ' Third attempt, run only when neither side fitted. triangle48_1 must lie within 10
            ' pixels of a point 53 pixels above a placed piece at the same Left, and the piece's h
            ' code is read. Example: a piece at Top 300, Left 100 and a drop at Top 250, Left 104
            ' give 250 - 300 + 53 = 3 and 4, both inside the limit.
            If trg1 = 0 And trg2 = 0 Then

                For a = 1 To 61
                    For b = 2 To 6 Step 2

                        triangle = "triangle" + a.ToString + "_" + b.ToString

                        For Each ctrl In Panel1.Controls

                            If ctrl.Name = (triangle) AndAlso ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()

                                If triangle48_1.Top - ctrl.Top + 53 <= 10 And triangle48_1.Top - ctrl.Top + 53 >= -10 And triangle48_1.Left - ctrl.Left <= 10 And triangle48_1.Left - ctrl.Left >= -10 Then

                                    ' Codes 1 and 4 accept. The piece is then placed at Top
                                    ' ctrl.Top - 53 with the same Left, and chiffre2h becomes row
                                    ' one's operand.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        triangle48_1.Top = ctrl.Top - 53
                                        triangle48_1.Left = ctrl.Left

                                        triangle48_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle48_1.Top = triangle48_2.Top
                                        triangle48_1.Left = triangle48_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If

                        Next

                    Next

                Next

                ' Second row for an above fit: a piece exactly 30 pixels to the left at the same
                ' Top. Any code from 1 to 4 on its d side gives chiffre3d and sets trd3.
                If trg3 = 1 Then

                    For c = 1 To 61
                        For d = 2 To 6 Step 2

                            triangle2 = "triangle" + c.ToString + "_" + d.ToString

                            For Each ctrl2 In Panel1.Controls
                                If ctrl2.Name = (triangle2) Then
                                    If ctrl2.Enabled = False Then

                                        couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                        couleur_triangle()

                                        If triangle48_1.Left - 30 = ctrl2.Left And triangle48_1.Top = ctrl2.Top Then

                                            If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                                chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                                chiffrage()
                                                chiffre3d = chiffred
                                                trd3 = 1
                                            Else
                                                triangle48_1.Top = triangle48_2.Top
                                                triangle48_1.Left = triangle48_2.Left
                                                triangle48_1.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next

                        Next
                    Next
                End If
                ' A piece exactly 30 pixels to the right at the same Top is also tested, through
                ' its g code. Codes 3 and 4 store chiffre3g and set trd3, and any other colour
                ' there undoes the placement.
                If trg3 = 1 Then

                    For f = 1 To 61
                        For g = 2 To 6 Step 2

                            triangle3 = "triangle" + f.ToString + "_" + g.ToString

                            For Each ctrl3 In Panel1.Controls
                                If ctrl3.Name = (triangle3) Then
                                    If ctrl3.Enabled = False Then

                                        couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                        couleur_triangle()

                                        If triangle48_1.Left + 30 = ctrl3.Left And triangle48_1.Top = ctrl3.Top Then

                                            If couleur = 3 Or couleur = 4 Then
                                                chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                                chiffrage()

                                                chiffre3g = chiffreg

                                                trd3 = 1
                                            Else
                                                triangle48_1.Top = triangle48_2.Top
                                                triangle48_1.Left = triangle48_2.Left
                                                triangle48_1.Enabled = True
                                                Exit Sub

                                            End If

                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If

                ' Overlap check for the above snap position, the same as the two before it.
                For h = 1 To 61
                    For i = 1 To 5 Step 2


                        triangle4 = "triangle" + h.ToString + "_" + i.ToString

                        For Each ctrl4 In Panel1.Controls
                            If ctrl4.Name = (triangle4) Then
                                If ctrl4.Enabled = False Then

                                    If triangle48_1.Top = ctrl4.Top And triangle48_1.Left = ctrl4.Left And ctrl4.Name <> "triangle48_1" Then
                                        triangle48_1.Enabled = True
                                        triangle48_1.Top = triangle48_2.Top
                                        triangle48_1.Left = triangle48_2.Left
                                        triangle48_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
                ' Form for an above fit. Row one pairs chiffre2h with chiffre1b and row two pairs
                ' chiffre3d with chiffre1g, under the same operation rules as the other forms.
                If trg3 = 1 Then

                    Dim calcul = New calculseul()
                    calcul.Show()

                    If operation = 1 Then

                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b

                        calcul.signe1.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre2h > chiffre1b Then

                            calcul.chiffre1.Text = chiffre2h
                            calcul.chiffre2.Text = chiffre1b
                        Else
                            calcul.chiffre1.Text = chiffre1b
                            calcul.chiffre2.Text = chiffre2h
                        End If
                        calcul.signe1.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2) * Rnd() + 1) 'choisir aleatoirement par le hazard un nombre pour retourner les deux nombre sans raison
                        If mul = 1 Then
                            calcul.chiffre1.Text = chiffre2h
                            calcul.chiffre2.Text = chiffre1b
                        Else
                            calcul.chiffre1.Text = chiffre1b
                            calcul.chiffre2.Text = chiffre2h
                        End If

                        calcul.signe1.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre2h > chiffre1b Then
                            calcul.chiffre1.Text = chiffre2h
                            calcul.chiffre2.Text = chiffre1b
                        Else
                            calcul.chiffre1.Text = chiffre1b
                            calcul.chiffre2.Text = chiffre2h
                        End If

                        calcul.signe1.Text = ":"
                    End If

                    If trd3 = 1 Then

                        If operation = 1 Then

                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g


                            calcul.signe2.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = "-"
                        ElseIf operation = 3 Then

                            Randomize()
                            mul = Int((2) * Rnd() + 1)
                            If mul = 1 Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If

                            calcul.signe2.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If

                            calcul.signe2.Text = ":"

                        End If
                    End If

                    If trh3 = 1 Then

                        If operation = 1 Then

                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b


                            calcul.signe3.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul.chiffre5.Text = chiffre4h
                                calcul.chiffre6.Text = chiffre1b
                            Else
                                calcul.chiffre5.Text = chiffre1b
                                calcul.chiffre6.Text = chiffre4h
                            End If
                            calcul.signe3.Text = "-"
                        ElseIf operation = 3 Then

                            Randomize()
                            mul = Int((2) * Rnd() + 1)
                            If mul = 1 Then
                                calcul.chiffre5.Text = chiffre4h
                                calcul.chiffre6.Text = chiffre1b
                            Else
                                calcul.chiffre5.Text = chiffre1b
                                calcul.chiffre6.Text = chiffre4h
                            End If

                            calcul.signe3.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre4h > chiffre1b Then
                                calcul.chiffre5.Text = chiffre4h
                                calcul.chiffre6.Text = chiffre1b
                            Else
                                calcul.chiffre5.Text = chiffre1b
                                calcul.chiffre6.Text = chiffre4h
                            End If

                            calcul.signe3.Text = ":"

                        End If
                    End If

                    ' Rows without a neighbour are blanked and disabled here as in the other two
                    ' forms.
                    If trd3 = 0 Then

                        calcul.chiffre3.Text = "/"
                        calcul.chiffre4.Text = "/"
                        calcul.resultat2.Text = "/"
                        calcul.resultat2.Enabled = False
                    End If

                    If trh3 = 0 Then

                        calcul.chiffre5.Text = "/"
                        calcul.chiffre6.Text = "/"
                        calcul.resultat3.Text = "/"
                        calcul.resultat3.Enabled = False

                    End If

                    If trd3 = 0 And trh3 = 0 Then

                        calcul.total.Text = "/"
                        calcul.total.Enabled = False
                    End If

                    If chiffremultiple = 1 Then

                        calcul.m1.Text = nombrechiffre & " x"
                        calcul.m2.Text = nombrechiffre & " x"

                        If trd3 = 1 Then

                            calcul.m3.Text = nombrechiffre & " x"
                            calcul.m4.Text = nombrechiffre & " x"
                        End If

                        If trh3 = 1 Then

                            calcul.m5.Text = nombrechiffre & " x"
                            calcul.m6.Text = nombrechiffre & " x"

                        End If

                    End If
                End If


            End If
        End If


        ' Only an accepted snap that passed every refusal reaches this point. It raises
        ' compteurtriangle by one and shows the new value in compteur. A right release or any Exit
        ' Sub never gets here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' When no branch snapped, the piece also returns to triangle48_2's spot. triangle48_1
        ' stays enabled here, since only a snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle48_1.Top = triangle48_2.Top
            triangle48_1.Left = triangle48_2.Left
        End If

    End Sub

End Class
