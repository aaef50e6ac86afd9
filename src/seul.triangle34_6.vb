' Handles the release of the draggable triangle triangle34_6 over the grid in Panel1. It tries to
' snap the triangle next to an already locked odd-numbered triangle, checks the colour of each
' touching side, and on success opens a calculseul window holding up to three operand pairs.
' Placements are tried in a fixed order: right of a grid triangle, then left of one, then below
' one, and each later attempt runs only when no earlier one set its flag, so at most one window
' opens per release. Each attempt runs the same sequence: a tolerant scan that snaps and locks the
' triangle, exact-position scans for two further neighbours, a collision scan against locked
' even-numbered triangles, then filling the window. couleur_triangle and chiffrage take no
' arguments; here couleur1 or chiffre is set before each call, and couleur or chiffred, chiffreg
' or chiffreb is read right after it.
Imports AxTransPicture
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle34_6 and returns nothing. Its results are the
    ''' triangle's new Top, Left and Enabled, the form-level flags and operands, the counter, and
    ''' possibly a new calculseul window; e.button carries the button code, with 2 and 1 tested
    ''' below.
    ''' </summary>
    Private Sub triangle34_6_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle34_6.MouseUpEvent


        ' The right-button branch returns, so the placement scan below does not run for the right
        ' button. A right click hides this triangle and leaves triangle34_1 visible in front;
        ' triangle34_1's position is also where rejected drops are sent back.
        If e.button = 2 Then
            triangle34_6.Visible = False
            triangle34_1.Visible = True
            triangle34_1.BringToFront()
            Exit Sub
        End If

        ' Every button code other than 2 falls through to the placement scan below, but only code
        ' 1 clears _mouseDown.
        If e.button = 1 Then
            _mouseDown = False
            'if le triangle est bien lacher dans le socle alors lancer le scan

        End If

        'les 3 signes ne peuvent être placé qun a la suite l'un de l'autre
        'scan de tous les triangles multiplication et dimension possible dans le socle1


        trg1 = 0
        ' These flags are form fields, so trg1 above and the rest must be reset on every release,
        ' or a previous drop's results would leak into this one. trg1, trg2 and trg3 record which
        ' placement snapped, and the trd and trh flags record whether that placement's second and
        ' third neighbours were found.
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The values of this triangle's own three sides. The form pairs chiffre1g with the value
        ' of a neighbour on the left, chiffre1d with a neighbour on the right and chiffre1h with
        ' the neighbour 53 pixels above, in all three placements below.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1h = 3

        'scan des triangles placés sur la grille multiplication
        For a = 1 To 61
            ' Only suffixes 1, 3 and 5 are tried, so the candidates are triangleN_1, triangleN_3
            ' and triangleN_5 for N from 1 to 61, 183 names in all; triangle34_6 itself can never
            ' be one of them.
            For b = 1 To 5 Step 2
                ' Each candidate name is compared with every control in Panel1, so a name with no
                ' matching control is simply never found and costs only the loop.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        'on regarde si le triangle est bien replacé dans le socle1
                        If ctrl.Enabled = False And triangle34_6.Top < socle1.Top - triangle1_1.Height Then 'si enable=false cela signifie que le triangle a été déplacé dans la grille
                            ' Mid from character 9 drops the 8-character prefix triangle, so
                            ' triangle12_3 gives couleur1 = coul12_3d. The d suffix selects the
                            ' grid triangle's right side, the side that touches this one when it
                            ' sits to the right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, so the call must stay
                            ' between setting couleur1 and the colour test.
                            Call couleur_triangle()
                            ' Accepts a release within 10 pixels either way of the slot 30 pixels
                            ' right of ctrl. With ctrl at Top 200, Left 120 and a release at Top
                            ' 205, Left 148, the offsets are 5 and 148 - 150 = -2, so the triangle
                            ' matches and snaps to Top 200, Left 150.
                            If triangle34_6.Top - ctrl.Top <= 10 And triangle34_6.Top - ctrl.Top >= -10 And (triangle34_6.Left - (ctrl.Left + 30)) <= 10 And triangle34_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' In every colour test of this handler, colour 4 is accepted on
                                ' any side, while 1, 2 and 3 are accepted only for the d, g and b
                                ' sides respectively.
                                If couleur = 1 Or couleur = 4 Then 'si la couleur du triangle déplacé correspond au chiffre qui ete cliquer alors le chiffre est valide!!!!! donc important
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" 'recuperation des valeurs
                                    ' chiffrage runs with chiffre set to the same side name as
                                    ' couleur1. chiffred is read right after it and kept in
                                    ' chiffre2d, the first operand of row one.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle34_6.Top = ctrl.Top 'positionnement du triangle dans la grille
                                    triangle34_6.Left = ctrl.Left + 30
                                    ' The lock matters later: the neighbour scans compare against
                                    ' these snapped coordinates exactly, and the collision scan
                                    ' must skip this triangle's own name because it is now
                                    ' disabled like the grid triangles.
                                    triangle34_6.Enabled = False 'blocage du triangle dans la grille
                                    ' The loops keep running after a match, so later candidates
                                    ' are compared with the snapped position. A later candidate
                                    ' within 10 pixels but of the wrong colour still sends the
                                    ' triangle back.
                                    trg1 = 1

                                Else
                                    ' A wrong colour at a matching slot returns the triangle to
                                    ' triangle34_1's position and ends the handler. The left and
                                    ' below placements are not tried, no flag counts and no window
                                    ' opens.
                                    triangle34_6.Top = triangle34_1.Top
                                    triangle34_6.Left = triangle34_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'scan des triangles a gauche placés sur la grille multiplication
        If trg1 = 1 Then
            ' Runs only after a snap, because it uses exact equality with the snapped coordinates
            ' rather than the 10 pixel tolerance of the first scan.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g suffix reads the left side of a grid triangle, which
                                ' touches this triangle's right side when that triangle sits to
                                ' the right.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' A neighbour qualifies only if its Left is exactly this
                                ' triangle's Left plus 30 and its Top is equal. With the triangle
                                ' snapped to Left 150 and Top 200, that means a locked triangle at
                                ' Left 180, Top 200.
                                If triangle34_6.Left + 30 = ctrl2.Left And triangle34_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then 'si la couleur du triangle déplacé correspond au chiffre qui ete cliquer alors le chiffre est valide!!!!! donc important
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g" 'recuperation des valeurs
                                        Call chiffrage()
                                        ' chiffre3g becomes row two's neighbour operand, paired
                                        ' with this triangle's chiffre1d.
                                        chiffre3g = chiffreg
                                        ' trd1 tells the form-building step below to fill
                                        ' chiffre3, chiffre4 and signe2 instead of marking that
                                        ' row with slashes.
                                        trd1 = 1
                                    Else
                                        ' This rejection, unlike the one in the first scan, also
                                        ' re-enables the triangle, undoing the lock applied when
                                        ' it snapped, so it can be dragged again from
                                        ' triangle34_1's position.
                                        triangle34_6.Top = triangle34_1.Top
                                        triangle34_6.Left = triangle34_1.Left
                                        triangle34_6.Enabled = True
                                        Exit Sub


                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        'scan des triangles a droite placés sur la grille multiplication
        If trg1 = 1 Then
            ' Exact-match scan for the neighbour directly above. Its Top must equal this
            ' triangle's Top minus 53 at the same Left, and its b side feeds row three through
            ' chiffre4b and trh1.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' With the triangle snapped to Top 200, Left 150, the upper
                                ' neighbour must be at exactly Top 147, Left 150.
                                If triangle34_6.Top - 53 = ctrl3.Top And triangle34_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then 'si la couleur du triangle déplacé correspond au chiffre qui ete cliquer alors le chiffre est valide!!!!! donc important
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b" 'recuperation des valeurs
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle34_6.Top = triangle34_1.Top
                                        triangle34_6.Left = triangle34_1.Left
                                        triangle34_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        'scan des triangles sous1 placés sur la grille multiplication
        For h = 1 To 61
            ' Collision scan over suffixes 2, 4 and 6, a set that includes triangle34_6's own
            ' name. Any locked one at exactly this triangle's Top and Left means the slot is
            ' already taken.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is required: after a snap, triangle34_6 is itself
                            ' disabled and at its own position, so without it every snapped drop
                            ' would collide with itself.
                            If triangle34_6.Top = ctrl4.Top And triangle34_6.Left = ctrl4.Left And ctrl4.Name <> "triangle34_6" Then
                                ' This scan runs whether or not the snap succeeded. A rejection
                                ' here discards any trd1 or trh1 already found, and the early exit
                                ' skips the window and the counter.
                                triangle34_6.Enabled = True
                                triangle34_6.Top = triangle34_1.Top
                                triangle34_6.Left = triangle34_1.Left
                                triangle34_6.Enabled = True 'si le triangle25 n'est pas dépllacé dans le socle2
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' A fresh calculseul window is created and shown for each successful right-side placement;
        ' Timer2 is started and valide is set to 1 before the operand fields are filled.
        If trg1 = 1 Then
            Dim f_addition As New calculseul
            f_addition.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' Row one always exists in this branch: the left neighbour's chiffre2d against this
            ' triangle's chiffre1g. operation selects the sign, and any value outside 1 to 4
            ' leaves chiffre1, chiffre2 and signe1 untouched.
            If operation = 1 Then
                f_addition.chiffre1.Text = chiffre2d
                f_addition.chiffre2.Text = chiffre1g
                f_addition.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. With chiffre2d = 5 and chiffre1g =
                ' 8, 5 > 8 is false, so the window shows 8 - 5; with equal values the else branch
                ' runs and the order makes no visible difference.
                If chiffre2d > chiffre1g Then
                    f_addition.chiffre1.Text = chiffre2d
                    f_addition.chiffre2.Text = chiffre1g
                Else
                    f_addition.chiffre1.Text = chiffre1g
                    f_addition.chiffre2.Text = chiffre2d

                End If
                f_addition.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. With 1 the neighbour's value comes first; with 2 this triangle's value
                ' does.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    f_addition.chiffre1.Text = chiffre2d
                    f_addition.chiffre2.Text = chiffre1g
                Else
                    f_addition.chiffre1.Text = chiffre1g
                    f_addition.chiffre2.Text = chiffre2d

                End If
                f_addition.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, so the smaller value
                ' is always the divisor.
                If chiffre2d > chiffre1g Then
                    f_addition.chiffre1.Text = chiffre2d
                    f_addition.chiffre2.Text = chiffre1g
                Else
                    f_addition.chiffre1.Text = chiffre1g
                    f_addition.chiffre2.Text = chiffre2d

                End If

                f_addition.signe1.Text = ":"

            End If


            ' Row two pairs the right neighbour's chiffre3g with chiffre1d, using the same
            ' per-operation ordering as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    f_addition.chiffre3.Text = chiffre3g
                    f_addition.chiffre4.Text = chiffre1d
                    f_addition.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        f_addition.chiffre3.Text = chiffre3g
                        f_addition.chiffre4.Text = chiffre1d
                    Else
                        f_addition.chiffre3.Text = chiffre1d
                        f_addition.chiffre4.Text = chiffre3g

                    End If
                    f_addition.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        f_addition.chiffre3.Text = chiffre3g
                        f_addition.chiffre4.Text = chiffre1d
                    Else
                        f_addition.chiffre3.Text = chiffre1d
                        f_addition.chiffre4.Text = chiffre3g
                    End If
                    f_addition.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        f_addition.chiffre3.Text = chiffre3g
                        f_addition.chiffre4.Text = chiffre1d
                    Else
                        f_addition.chiffre3.Text = chiffre1d
                        f_addition.chiffre4.Text = chiffre3g
                    End If
                    f_addition.signe2.Text = ":"

                End If

            End If

            ' Row three pairs the upper neighbour's chiffre4b with chiffre1h, with the same
            ' ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    f_addition.chiffre5.Text = chiffre4b
                    f_addition.chiffre6.Text = chiffre1h
                    f_addition.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        f_addition.chiffre5.Text = chiffre4b
                        f_addition.chiffre6.Text = chiffre1h
                    Else
                        f_addition.chiffre5.Text = chiffre1h
                        f_addition.chiffre6.Text = chiffre4b

                    End If
                    f_addition.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        f_addition.chiffre5.Text = chiffre4b
                        f_addition.chiffre6.Text = chiffre1h

                    Else
                        f_addition.chiffre5.Text = chiffre1h
                        f_addition.chiffre6.Text = chiffre4b

                    End If
                    f_addition.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        f_addition.chiffre5.Text = chiffre4b
                        f_addition.chiffre6.Text = chiffre1h
                    Else
                        f_addition.chiffre5.Text = chiffre1h
                        f_addition.chiffre6.Text = chiffre4b
                    End If
                    f_addition.signe3.Text = ":"

                End If

            End If

            ' A missing neighbour fills its row with slash markers and disables that row's result
            ' box, so only rows with an operand pair keep an enabled answer field.
            If trd1 = 0 Then
                f_addition.chiffre3.Text = "/"
                f_addition.chiffre4.Text = "/"
                f_addition.resultat2.Text = "/"
                f_addition.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                f_addition.chiffre5.Text = "/"
                f_addition.chiffre6.Text = "/"
                f_addition.resultat3.Text = "/"
                f_addition.resultat3.Enabled = False
            End If

            ' total stays enabled only when row two or row three exists. With row one alone it is
            ' marked with a slash and disabled.
            If trd1 = 0 And trh1 = 0 Then
                f_addition.total.Text = "/"
                f_addition.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of an existing row gets nombrechiffre
            ' followed by x. Row one always gets it; rows two and three get it only when their
            ' neighbour was found.
            If chiffremultiple = 1 Then
                f_addition.m1.Text = nombrechiffre & " x"
                f_addition.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then 'a mettre en commentaire si une erreur de multiplication
                    f_addition.m3.Text = nombrechiffre & " x"
                    f_addition.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then 'a mettre en commentaire si une erreur de multiplication
                    f_addition.m5.Text = nombrechiffre & " x"
                    f_addition.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If


        'scan des triangles placés sur la grille multiplication a gauche
        If trg1 = 0 Then


            ' Second placement, tried only when the right-side snap did not happen. The slot lies
            ' 30 pixels to the left of a locked odd-numbered triangle, and that triangle's g side,
            ' the one touching this triangle's right side, is read.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle34_6.Top < socle1.Top - triangle1_1.Height Then 'si enable=false cela signifie que le triangle a été déplacé dans la grille
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The tolerance is again 10 pixels each way, now around ctrl.Left
                                ' - 30. With ctrl at Left 180, Top 200 and a release at Left 155,
                                ' Top 196, the offsets are 5 and -4, so the triangle snaps to Left
                                ' 150, Top 200.
                                If triangle34_6.Top - ctrl.Top <= 10 And triangle34_6.Top - ctrl.Top >= -10 And triangle34_6.Left - (ctrl.Left - 30) <= 10 And triangle34_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then 'si la couleur du triangle déplacé correspond au chiffre qui ete cliquer alors le chiffre est valide!!!!! donc important
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" 'recuperation des valeurs
                                        Call chiffrage()
                                        ' chiffre2g becomes row one's neighbour operand, paired
                                        ' with this triangle's chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle34_6.Top = ctrl.Top 'positionnement du triangle dans la grille
                                        triangle34_6.Left = ctrl.Left - 30
                                        triangle34_6.Enabled = False 'blocage du triangle dans la grille
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' As in the first scan, a wrong colour here ends the
                                        ' handler without re-enabling the triangle and without
                                        ' trying the below placement.
                                        triangle34_6.Top = triangle34_1.Top
                                        triangle34_6.Left = triangle34_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'scan des triangles placés a gauche
            If trg2 = 1 Then

                ' Exact-match scan for a locked triangle on the left. Its d side becomes chiffre3d
                ' for row two, paired with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' With the triangle snapped to Left 150, that neighbour must
                                    ' be at exactly Left 120 and the same Top.
                                    If triangle34_6.Left - 30 = ctrl2.Left And triangle34_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then 'si la couleur du triangle déplacé correspond au chiffre qui ete cliquer alors le chiffre est valide!!!!! donc important
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'recuperation des valeurs
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' This rejection re-enables the triangle, because the
                                            ' scan above had already locked it in the left slot.
                                            triangle34_6.Top = triangle34_1.Top
                                            triangle34_6.Left = triangle34_1.Left
                                            triangle34_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'scan des triangles placés a droite
            If trg2 = 1 Then
                ' Neighbour above, checked as in the first placement: Top minus 53 at equal Left,
                ' with its b side going into chiffre4b. That field is shared with the first
                ' placement, but only one of the two can run per release.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle34_6.Top - 53 = ctrl3.Top And triangle34_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then 'si la couleur du triangle déplacé correspond au chiffre qui ete cliquer alors le chiffre est valide!!!!! donc important
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b" 'recuperation des valeurs
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle34_6.Top = triangle34_1.Top
                                            triangle34_6.Left = triangle34_1.Left
                                            triangle34_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'scan des triangles sous1
            For h = 1 To 61
                ' Same collision check as in the first placement, now against the position snapped
                ' into the left slot; it also runs when that snap failed.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_6.Top = ctrl4.Top And triangle34_6.Left = ctrl4.Left And ctrl4.Name <> "triangle34_6" Then
                                    triangle34_6.Enabled = True
                                    triangle34_6.Top = triangle34_1.Top
                                    triangle34_6.Left = triangle34_1.Left
                                    triangle34_6.Enabled = True 'si le triangle25 n'est pas dépllacé dans le socle2
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Same form building as the first placement, but row one pairs chiffre2g with
            ' chiffre1d, row two chiffre3d with chiffre1g, and row three chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim f_addition1 As New calculseul
                f_addition1.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                'le resultat n'étant pas calculé forcément par le calcul 1 alors le calcul 2 corrige le resultat si il est incorrecte et donc inverse

                If operation = 1 Then
                    f_addition1.chiffre1.Text = chiffre2g
                    f_addition1.chiffre2.Text = chiffre1d
                    f_addition1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2g = 9 against chiffre1d = 2 gives 9 - 2 for operation 2
                    ' and 9 : 2 for operation 4, whichever side the values came from.
                    If chiffre2g > chiffre1d Then
                        f_addition1.chiffre1.Text = chiffre2g
                        f_addition1.chiffre2.Text = chiffre1d
                    Else
                        f_addition1.chiffre1.Text = chiffre1d
                        f_addition1.chiffre2.Text = chiffre2g
                    End If
                    f_addition1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Same 1-or-2 draw as before. With 1 the grid neighbour's value leads; with 2
                    ' this triangle's side value leads.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        f_addition1.chiffre1.Text = chiffre2g
                        f_addition1.chiffre2.Text = chiffre1d
                    Else
                        f_addition1.chiffre1.Text = chiffre1d
                        f_addition1.chiffre2.Text = chiffre2g
                    End If
                    f_addition1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        f_addition1.chiffre1.Text = chiffre2g
                        f_addition1.chiffre2.Text = chiffre1d
                    Else
                        f_addition1.chiffre1.Text = chiffre1d
                        f_addition1.chiffre2.Text = chiffre2g
                    End If

                    f_addition1.signe1.Text = ":"
                End If

                ' Row two is filled only when the left neighbour was found, with chiffre3d against
                ' chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        f_addition1.chiffre3.Text = chiffre3d
                        f_addition1.chiffre4.Text = chiffre1g
                        f_addition1.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            f_addition1.chiffre3.Text = chiffre3d
                            f_addition1.chiffre4.Text = chiffre1g
                        Else
                            f_addition1.chiffre3.Text = chiffre1g
                            f_addition1.chiffre4.Text = chiffre3d
                        End If
                        f_addition1.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            f_addition1.chiffre3.Text = chiffre3d
                            f_addition1.chiffre4.Text = chiffre1g
                        Else
                            f_addition1.chiffre3.Text = chiffre1g
                            f_addition1.chiffre4.Text = chiffre3d
                        End If
                        f_addition1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            f_addition1.chiffre3.Text = chiffre3d
                            f_addition1.chiffre4.Text = chiffre1g
                        Else
                            f_addition1.chiffre3.Text = chiffre1g
                            f_addition1.chiffre4.Text = chiffre3d
                        End If
                        f_addition1.signe2.Text = ":"

                    End If

                End If

                ' Row three is filled only when the upper neighbour was found, with chiffre4b
                ' against chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        f_addition1.chiffre5.Text = chiffre4b
                        f_addition1.chiffre6.Text = chiffre1h
                        f_addition1.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            f_addition1.chiffre5.Text = chiffre4b
                            f_addition1.chiffre6.Text = chiffre1h
                        Else
                            f_addition1.chiffre5.Text = chiffre1h
                            f_addition1.chiffre6.Text = chiffre4b
                        End If

                        f_addition1.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            f_addition1.chiffre5.Text = chiffre4b
                            f_addition1.chiffre6.Text = chiffre1h

                        Else
                            f_addition1.chiffre5.Text = chiffre1h
                            f_addition1.chiffre6.Text = chiffre4b
                        End If
                        f_addition1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            f_addition1.chiffre5.Text = chiffre4b
                            f_addition1.chiffre6.Text = chiffre1h
                        Else
                            f_addition1.chiffre5.Text = chiffre1h
                            f_addition1.chiffre6.Text = chiffre4b
                        End If
                        f_addition1.signe3.Text = ":"

                    End If

                End If

                ' As in the first window, rows without a neighbour get slashes and disabled result
                ' boxes, and total is disabled when both are missing.
                If trd2 = 0 Then
                    f_addition1.chiffre3.Text = "/"
                    f_addition1.chiffre4.Text = "/"
                    f_addition1.resultat2.Text = "/"
                    f_addition1.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    f_addition1.chiffre5.Text = "/"
                    f_addition1.chiffre6.Text = "/"
                    f_addition1.resultat3.Text = "/"
                    f_addition1.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    f_addition1.total.Text = "/"
                    f_addition1.total.Enabled = False
                End If

                ' The nombrechiffre prefixes follow the same rule as in the first window: always
                ' on row one, and on rows two and three only when they were filled.
                If chiffremultiple = 1 Then
                    f_addition1.m1.Text = nombrechiffre & " x"
                    f_addition1.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then 'a mettre en commentaire si une erreur de multiplication
                        f_addition1.m3.Text = nombrechiffre & " x"
                        f_addition1.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then 'a mettre en commentaire si une erreur de multiplication
                        f_addition1.m5.Text = nombrechiffre & " x"
                        f_addition1.m6.Text = nombrechiffre & " x"

                    End If
                End If

            End If
        End If

        'scan des triangles placés a droite'scan des triangles placés sur la grille multiplication
        If trg1 = 0 And trg2 = 0 Then
            ' Third placement, tried only when neither side placement snapped. The slot is 53
            ' pixels below a locked odd-numbered triangle at the same Left, and that triangle's b
            ' side is read.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle34_6.Top < socle1.Top - triangle1_1.Height Then 'si enable=false cela signifie que le triangle a été déplacé dans la grille
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' With ctrl at Top 147, Left 150 and a release at Top 206, Left
                                ' 153, the offsets are 206 - 147 - 53 = 6 and 3, both within 10.
                                ' The triangle therefore snaps to Top 200, Left 150.
                                If triangle34_6.Top - ctrl.Top - 53 <= 10 And triangle34_6.Top - ctrl.Top - 53 >= -10 And triangle34_6.Left - ctrl.Left <= 10 And triangle34_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then 'si la couleur du triangle déplacé correspond au chiffre qui ete cliquer alors le chiffre est valide!!!!! donc important
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b" 'recuperation des valeurs
                                        Call chiffrage()
                                        ' chiffre2b becomes row one's neighbour operand, paired
                                        ' with this triangle's chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle34_6.Top = ctrl.Top + 53 'positionnement du triangle dans la grille
                                        triangle34_6.Left = ctrl.Left
                                        triangle34_6.Enabled = False 'blocage du triangle dans la grille
                                        trg3 = 1

                                    Else
                                        triangle34_6.Top = triangle34_1.Top
                                        triangle34_6.Left = triangle34_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'scan des triangles a gauche placés a droite
            If trg3 = 1 Then
                ' In this placement the second and third neighbours are on either side instead of
                ' above. The left one's d side goes into chiffre3d for row two, paired with
                ' chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' With the triangle snapped to Left 150, the left neighbour
                                    ' must be at exactly Left 120 and the same Top.
                                    If triangle34_6.Left - 30 = ctrl2.Left And triangle34_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then 'si la couleur du triangle déplacé correspond au chiffre qui ete cliquer alors le chiffre est valide!!!!! donc important
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'recuperation des valeurs
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle34_6.Top = triangle34_1.Top
                                            triangle34_6.Left = triangle34_1.Left
                                            triangle34_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'scan des triangles a droite placés a droite
            If trg3 = 1 Then
                ' The right neighbour's g side goes into chiffre4g for row three, paired with
                ' chiffre1d; it must sit at exactly Left + 30 and the same Top, so at Left 180 for
                ' a triangle at Left 150.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle34_6.Left + 30 = ctrl3.Left And triangle34_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then 'si la couleur du triangle déplacé correspond au chiffre qui ete cliquer alors le chiffre est valide!!!!! donc important
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g" 'recuperation des valeurs
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle34_6.Top = triangle34_1.Top
                                            triangle34_6.Left = triangle34_1.Left
                                            triangle34_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'scan des triangles sous1
            For h = 1 To 61
                ' Collision check against the position snapped below a grid triangle; as in the
                ' other placements, this triangle's own name is excluded.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_6.Top = ctrl4.Top And triangle34_6.Left = ctrl4.Left And ctrl4.Name <> "triangle34_6" Then
                                    triangle34_6.Enabled = True
                                    triangle34_6.Top = triangle34_1.Top
                                    triangle34_6.Left = triangle34_1.Left
                                    triangle34_6.Enabled = True 'si le triangle25 n'est pas dépllacé dans le socle2
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Window for the below placement. Row one is chiffre2b against chiffre1h, row two
            ' chiffre3d against chiffre1g, and row three chiffre4g against chiffre1d.
            If trg3 = 1 Then
                Dim f_addition2 As New calculseul
                f_addition2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    f_addition2.chiffre1.Text = chiffre2b
                    f_addition2.chiffre2.Text = chiffre1h
                    f_addition2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' For example, chiffre2b = 4 against chiffre1h = 3 gives 4 - 3 for subtraction
                    ' and 4 : 3 for division, since 4 > 3 keeps the neighbour first.
                    If chiffre2b > chiffre1h Then
                        f_addition2.chiffre1.Text = chiffre2b
                        f_addition2.chiffre2.Text = chiffre1h
                    Else
                        f_addition2.chiffre1.Text = chiffre1h
                        f_addition2.chiffre2.Text = chiffre2b
                    End If
                    f_addition2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' Same 1-or-2 random order as in the other windows, drawn again for each row.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        f_addition2.chiffre1.Text = chiffre2b
                        f_addition2.chiffre2.Text = chiffre1h
                    Else
                        f_addition2.chiffre1.Text = chiffre1h
                        f_addition2.chiffre2.Text = chiffre2b
                    End If
                    f_addition2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        f_addition2.chiffre1.Text = chiffre2b
                        f_addition2.chiffre2.Text = chiffre1h
                    Else
                        f_addition2.chiffre1.Text = chiffre1h
                        f_addition2.chiffre2.Text = chiffre2b
                    End If
                    f_addition2.signe1.Text = ":"

                End If

                ' Row two is filled only when the left neighbour was found during this placement.
                If trd3 = 1 Then
                    If operation = 1 Then
                        f_addition2.chiffre3.Text = chiffre3d
                        f_addition2.chiffre4.Text = chiffre1g
                        f_addition2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            f_addition2.chiffre3.Text = chiffre3d
                            f_addition2.chiffre4.Text = chiffre1g
                        Else
                            f_addition2.chiffre3.Text = chiffre1g
                            f_addition2.chiffre4.Text = chiffre3d
                        End If
                        f_addition2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            f_addition2.chiffre3.Text = chiffre3d
                            f_addition2.chiffre4.Text = chiffre1g
                        Else
                            f_addition2.chiffre3.Text = chiffre1g
                            f_addition2.chiffre4.Text = chiffre3d
                        End If
                        f_addition2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            f_addition2.chiffre3.Text = chiffre3d
                            f_addition2.chiffre4.Text = chiffre1g
                        Else
                            f_addition2.chiffre3.Text = chiffre1g
                            f_addition2.chiffre4.Text = chiffre3d
                        End If
                        f_addition2.signe2.Text = ":"

                    End If

                End If

                ' Row three is filled only when the right neighbour was found during this
                ' placement.
                If trh3 = 1 Then
                    If operation = 1 Then
                        f_addition2.chiffre5.Text = chiffre4g
                        f_addition2.chiffre6.Text = chiffre1d
                        f_addition2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            f_addition2.chiffre5.Text = chiffre4g
                            f_addition2.chiffre6.Text = chiffre1d
                        Else
                            f_addition2.chiffre5.Text = chiffre1d
                            f_addition2.chiffre6.Text = chiffre4g
                        End If
                        f_addition2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            f_addition2.chiffre5.Text = chiffre4g
                            f_addition2.chiffre6.Text = chiffre1d
                        Else
                            f_addition2.chiffre5.Text = chiffre1d
                            f_addition2.chiffre6.Text = chiffre4g
                        End If
                        f_addition2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            f_addition2.chiffre5.Text = chiffre4g
                            f_addition2.chiffre6.Text = chiffre1d
                        Else
                            f_addition2.chiffre5.Text = chiffre1d
                            f_addition2.chiffre6.Text = chiffre4g
                        End If

                        f_addition2.signe3.Text = ":"

                    End If

                End If

                ' Rows without a neighbour are marked and disabled exactly as in the other two
                ' windows.
                If trd3 = 0 Then
                    f_addition2.chiffre3.Text = "/"
                    f_addition2.chiffre4.Text = "/"
                    f_addition2.resultat2.Text = "/"
                    f_addition2.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    f_addition2.chiffre5.Text = "/"
                    f_addition2.chiffre6.Text = "/"
                    f_addition2.resultat3.Text = "/"
                    f_addition2.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    f_addition2.total.Text = "/"
                    f_addition2.total.Enabled = False
                End If

                ' Prefix rule as before: row one always, and rows two and three only when filled.
                If chiffremultiple = 1 Then
                    f_addition2.m1.Text = nombrechiffre & " x"
                    f_addition2.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then 'a mettre en commentaire si une erreur de multiplication
                        f_addition2.m3.Text = nombrechiffre & " x"
                        f_addition2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then 'a mettre en commentaire si une erreur de multiplication
                        f_addition2.m5.Text = nombrechiffre & " x"
                        f_addition2.m6.Text = nombrechiffre & " x"

                    End If
                End If

            End If
        End If
        ' Reached with no flag set only when nothing snapped and no early exit happened. The
        ' triangle goes back to triangle34_1's position, and its Enabled state is left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle34_6.Top = triangle34_1.Top
            triangle34_6.Left = triangle34_1.Left
        End If
        ' Each successful placement adds exactly one to compteurtriangle and shows the new count
        ' in compteur; rejected releases exit earlier and never reach this step.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
