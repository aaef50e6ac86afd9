' Handles the release of the draggable piece triangle53_4 on Panel1. It tries to snap the piece
' next to a fixed grid piece, checks the colour values on the touching sides, and then opens a
' calculseul window with one to three number pairs to work out. Placement is tried in a fixed
' order: to the right of a grid piece, then to its left, then below it, and each attempt runs only
' when the earlier ones found nothing. Grid pieces are found by building names of the form
' "triangle<a>_<b>" and scanning Panel1.Controls, and a piece counts as fixed when its Enabled is
' False. Colour and number lookups set the shared fields couleur1 or chiffre, call
' couleur_triangle or chiffrage, and then read couleur, chiffreg, chiffred or chiffreb. A
' rejection sends the piece back to triangle53_1's position, while a success disables the piece
' and adds one to compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle53_4. Each placement has its own flags: trgN
    ''' records the snap, trdN a second side neighbour and trhN a third neighbour. The trd and trh
    ''' flags only decide which rows of the calculseul window receive numbers and which are filled
    ''' with slashes.
    ''' </summary>
    Private Sub triangle53_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle53_4.MouseUpEvent
        ' The right button hides this piece and shows and raises triangle53_5. The placement logic
        ' below does not run for triangle53_4 after a right release.
        If e.button = 2 Then
            triangle53_4.Visible = False
            triangle53_5.Visible = True
            triangle53_5.BringToFront()
            Return
        End If
        ' Only button value 1 clears _mouseDown. Any value other than 1 and 2 runs the placement
        ' below and leaves _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are fields and keep their values between releases, so they are cleared
        ' first. The later tests trg1 = 0 and trg2 = 0, and the final counter step, all depend on
        ' starting from zero.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        'VARIABLES ET DECLARATIONS
        chiffre1g = 1
        ' These are the moved piece's own numbers. chiffre1g is always paired with a neighbour on
        ' its left, chiffre1d with one on its right, and chiffre1h with one above it. Their values
        ' are fixed here as 1, 1 and 4.
        chiffre1d = 1
        chiffre1h = 4
        'a et b pour le nom des triangles
        For a = 1 To 61
            ' First placement: look for a fixed grid piece whose slot, 30 to its right at the same
            ' height, is near the release point. The loops build names with suffixes 1, 3 and 5
            ' only, giving 183 names from triangle1_1 to triangle61_5, and each name is compared
            ' with every control in Panel1.
            For b = 1 To 5 Step 2
                ' Mid from character 9 drops the eight letters of "triangle". For example,
                ' "triangle12_3" gives "12_3", so the colour key built below becomes "coul12_3d".
                triangle = "triangle" & a & "_" & b 'triangle correspondant au triangle 53_4 en cours de déplacement / attention il faut le trouver pour accéder aux propriétés de tas mais y a pas la couleur!!!
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as grid pieces. The release also has to be
                        ' above socle1's top by more than one triangle height, so a piece dropped
                        ' lower is never snapped by this loop.
                        If ctrl.Enabled = False And triangle53_4.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'savoir de quel triangle il s'agit
                            ' couleur is fetched for every matching grid piece before the position
                            ' test, whether or not that piece is near the release point.
                            couleur_triangle() 'avoir sa couleur
                            ' The tolerance is 10 in each direction around the slot. Example: a
                            ' grid piece at Top 100, Left 200 gives a slot at Left 230. A release
                            ' at Top 105, Left 238 gives differences of 5 and 8, both within
                            ' range, so the piece snaps to Top 100, Left 230.
                            If triangle53_4.Top - ctrl.Top <= 10 And triangle53_4.Top - ctrl.Top >= -10 And triangle53_4.Left - (ctrl.Left + 30) <= 10 And triangle53_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour values 3 and 4 are accepted on the grid piece's
                                ' right side. Any other value moves the piece back to
                                ' triangle53_1's spot and ends the handler without showing a
                                ' calculation.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage() 'chiffre2d
                                    ' This is the right-side number of the grid piece, which goes
                                    ' into the first row against chiffre1g.
                                    chiffre2d = chiffred
                                    triangle53_4.Top = ctrl.Top
                                    triangle53_4.Left = ctrl.Left + 30 'valeur à refaire à chaque conception triangle
                                    ' Disabling the piece makes it fixed like the other grid
                                    ' pieces. The occupied check further down skips it by name so
                                    ' it does not match itself.
                                    triangle53_4.Enabled = False
                                    ' The loops do not stop after a match, so every remaining name
                                    ' is still scanned.
                                    trg1 = 1
                                Else
                                    triangle53_4.Top = triangle53_1.Top
                                    triangle53_4.Left = triangle53_1.Left
                                    Return
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then 'il y a un triangle à gauche du 53_4
            'le triangle 2, triangle à gauche
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    ' Only the control whose name equals the built name is examined; every other
                    ' control is passed over.
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then 'si triangle fait partie de la grille (non déplaçable et intouchable)
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle() 'savoir de quelle couleur est ce gros connard de triangle
                                ' Example: a piece snapped at Top 100, Left 230 looks for a fixed
                                ' piece at Top 100, Left 260.
                                If triangle53_4.Left + 30 = ctrl2.Left And triangle53_4.Top = ctrl2.Top Then
                                    'on connait le triangle triangle2 et sa couleur : son chiffre de droite est connu
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage() 'chiffreg connu
                                        ' Stored for the second row, where it is paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle53_4.Top = triangle53_1.Top
                                        triangle53_4.Left = triangle53_1.Left
                                        ' Enabled is restored because the snap had set it to
                                        ' False, which would otherwise leave the piece fixed at
                                        ' triangle53_1's position.
                                        triangle53_4.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        If trg1 = 1 Then 'il y a un triangle au dessus
            'triangle3 pour triangle situé au dessus
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then 'si triangle fait partie de la grille (non déplaçable et intouchable)
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle() 'savoir de quelle couleur est ce triangle
                                ' Example: a piece at Top 153, Left 230 matches a fixed piece at
                                ' Top 100, Left 230.
                                If triangle53_4.Top - 53 = ctrl3.Top And triangle53_4.Left = ctrl3.Left Then 'si triangle est au dessus
                                    'on connait le triangle triangle3 ((et sa couleur)) : son chiffre du bas est connu
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage() 'chiffreb connu
                                        ' Stored for the third row, where it is paired with
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle53_4.Top = triangle53_1.Top
                                        triangle53_4.Left = triangle53_1.Left
                                        triangle53_4.Enabled = True
                                        Return
                                        'triangle pas reconnu fournir raisons qui ne sont pas dues à lutilisateur
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '---------------pour la condition de rétablissement-rééssayer--------------------
        For h = 1 To 61
            ' Occupied check: a fixed piece with suffix 2, 4 or 6 may already sit at exactly this
            ' position. In that case the piece returns to triangle53_1's spot, is re-enabled and
            ' the handler exits, so no window opens and the counter stays the same. The check also
            ' runs when nothing snapped; then the release point itself is compared.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle53_4 itself, which has an even suffix
                            ' and, after a snap, is disabled at this very position.
                            If triangle53_4.Top = ctrl4.Top And triangle53_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle53_4" Then
                                triangle53_4.Enabled = True
                                triangle53_4.Top = triangle53_1.Top
                                triangle53_4.Left = triangle53_1.Left
                                triangle53_4.Enabled = True
                                Return
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '----------------proposition calcul---------------------

        If trg1 = 1 Then 'il y en a un à gauche
            ' A new calculseul window is created for each successful placement. Show is non-modal,
            ' so the handler keeps filling the window's fields after it appears and then finishes.
            Dim hop As New calculseul
            hop.Show()
            ' operation selects the sign used in every row: 1 gives +, 2 gives -, 3 gives x and 4
            ' gives :. Any other value leaves the row's number and sign fields untouched.
            If operation = 1 Then
                ' For addition, the grid piece's number comes first.
                hop.chiffre1.Text = chiffre2d
                hop.chiffre2.Text = chiffre1g
                hop.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the difference is not negative. On a
                ' tie the Else branch shows the same two values. Example: chiffre2d 7 and
                ' chiffre1g 1 show as 7 - 1.
                If chiffre2d > chiffre1g Then
                    hop.chiffre1.Text = chiffre2d
                    hop.chiffre2.Text = chiffre1g
                Else
                    hop.chiffre1.Text = chiffre1g
                    hop.chiffre2.Text = chiffre2d
                End If
                hop.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd + 1) is 1
                ' or 2 with about equal chance, and it decides which factor is shown first.
                ' Randomize reseeds the generator from the system timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    hop.chiffre1.Text = chiffre2d
                    hop.chiffre2.Text = chiffre1g
                Else
                    hop.chiffre1.Text = chiffre1g
                    hop.chiffre2.Text = chiffre2d
                End If
                hop.signe1.Text = "x"
            ElseIf operation = 4 Then 'division plus grand -> plus petit

                ' Division also puts the larger number first. For example, 1 and 4 are shown as 4
                ' : 1.
                If chiffre2d > chiffre1g Then
                    hop.chiffre1.Text = chiffre2d
                    hop.chiffre2.Text = chiffre1g
                Else
                    hop.chiffre1.Text = chiffre1g
                    hop.chiffre2.Text = chiffre2d
                End If
                hop.signe1.Text = ":"
            End If
            ' The second row is filled only when a second neighbour was found; otherwise it
            ' receives slashes further down.
            If trd1 = 1 Then
                'deuxième ope
                If operation = 1 Then
                    hop.chiffre3.Text = chiffre3g
                    hop.chiffre4.Text = chiffre1d
                    hop.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Same ordering rule as the first row, applied to the right neighbour's
                    ' chiffre3g and the piece's own chiffre1d.
                    If chiffre3g > chiffre1d Then
                        hop.chiffre3.Text = chiffre3g
                        hop.chiffre4.Text = chiffre1d
                    Else
                        hop.chiffre3.Text = chiffre1d
                        hop.chiffre4.Text = chiffre3g
                    End If
                    hop.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Each row draws its own order, so two multiplication rows in the same window
                    ' can be ordered differently.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        hop.chiffre3.Text = chiffre3g
                        hop.chiffre4.Text = chiffre1d
                    Else
                        hop.chiffre3.Text = chiffre1d
                        hop.chiffre4.Text = chiffre3g
                    End If
                    hop.signe2.Text = "x"
                ElseIf operation = 4 Then 'division plus grand -> plus petit

                    If chiffre3g > chiffre1d Then
                        hop.chiffre3.Text = chiffre3g
                        hop.chiffre4.Text = chiffre1d
                    Else
                        hop.chiffre3.Text = chiffre1d
                        hop.chiffre4.Text = chiffre3g
                    End If
                    hop.signe2.Text = ":"

                End If
            End If

            If trh1 = 1 Then 'pareil dessous
                ' The third row pairs the number of the piece above with chiffre1h. Example: with
                ' operation 2 and chiffre4b equal to 2, the row shows 4 - 2.
                If operation = 1 Then
                    hop.chiffre5.Text = chiffre4b
                    hop.chiffre6.Text = chiffre1h
                    hop.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        hop.chiffre5.Text = chiffre4b
                        hop.chiffre6.Text = chiffre1h
                    Else
                        hop.chiffre5.Text = chiffre1h
                        hop.chiffre6.Text = chiffre4b
                    End If
                    hop.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        hop.chiffre5.Text = chiffre4b
                        hop.chiffre6.Text = chiffre1h
                    Else
                        hop.chiffre5.Text = chiffre1h
                        hop.chiffre6.Text = chiffre4b
                    End If
                    hop.signe3.Text = "x"
                ElseIf operation = 4 Then 'division plus grand -> plus petit

                    If chiffre4b > chiffre1h Then
                        hop.chiffre5.Text = chiffre4b
                        hop.chiffre6.Text = chiffre1h
                    Else
                        hop.chiffre5.Text = chiffre1h
                        hop.chiffre6.Text = chiffre4b
                    End If
                    hop.signe3.Text = ":"

                End If
            End If
            ' A row with no neighbour shows slashes, and its answer box resultat2 or resultat3 is
            ' disabled so it takes no input.
            If trd1 = 0 Then
                hop.chiffre3.Text = "/"
                hop.chiffre4.Text = "/"
                hop.resultat2.Text = "/"
                hop.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                hop.chiffre5.Text = "/"
                hop.chiffre6.Text = "/"
                hop.resultat3.Text = "/"
                hop.resultat3.Enabled = False
            End If
            ' When only the first row is active, the total box is disabled too, leaving a single
            ' calculation.
            If trd1 = 0 And trh1 = 0 Then
                hop.total.Text = "/"
                hop.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active row's operands get a nombrechiffre & " x"
            ' prefix. m1 and m2 are always set, while m3 to m6 are set only for rows that have a
            ' neighbour. Example: nombrechiffre 3 gives the text "3 x".
            If chiffremultiple = 1 Then
                hop.m1.Text = nombrechiffre & " x"
                hop.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    hop.m3.Text = nombrechiffre & " x"
                    hop.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    hop.m5.Text = nombrechiffre & " x"
                    hop.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        '--------------------------------- trg2
        If trg1 = 0 Then
            ' Second placement, tried only when the first found nothing. The slot is 30 to the
            ' left of a grid piece, matched on that piece's left-side "g" key, and any colour
            ' value from 1 to 4 is accepted.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b 'triangle correspondant au triangle 53_4 en cours de déplacement / attention il faut le trouver pour accéder aux propriétés de tas mais y a pas la couleur!!!
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle53_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The key ends with "g" this time, so "triangle12_3" gives
                                ' "coul12_3g".
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" 'savoir de quel triangle il s'agit
                                couleur_triangle() 'avoir sa couleur
                                ' Same tolerance of 10, now centred on ctrl.Left - 30. A grid
                                ' piece at Left 200 gives a slot at Left 170, and a release at
                                ' Left 163 still snaps.
                                If triangle53_4.Top - ctrl.Top <= 10 And triangle53_4.Top - ctrl.Top >= -10 And triangle53_4.Left - (ctrl.Left - 30) <= 10 And triangle53_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage() 'chiffre2g
                                        ' Goes into the first row against chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle53_4.Top = ctrl.Top
                                        triangle53_4.Left = ctrl.Left - 30 'valeur à refaire à chaque conception triangle
                                        triangle53_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this placement and is never
                                        ' cleared in this handler, so it keeps its value across
                                        ' later releases.
                                        gauche = 1
                                    Else
                                        triangle53_4.Top = triangle53_1.Top
                                        triangle53_4.Left = triangle53_1.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then 'il y a un triangle à gauche du 53_4
                ' Second neighbour: a fixed piece exactly 30 to the left of the new position, at
                ' the same Top. It is read by its right-side "d" key and limited to colour values
                ' 3 and 4, and its number chiffre3d is paired with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then 'si triangle fait partie de la grille (non déplaçable et intouchable)
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle() 'savoir de quelle couleur est ce gros connard de triangle
                                    ' Example: a piece snapped at Left 170 looks for a fixed piece
                                    ' at Left 140 with the same Top.
                                    If triangle53_4.Left - 30 = ctrl2.Left And triangle53_4.Top = ctrl2.Top Then
                                        'on connait le triangle triangle2 et sa couleur : son chiffre de droite est connu
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage() 'chiffred connu
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle53_4.Top = triangle53_1.Top
                                            triangle53_4.Left = triangle53_1.Left
                                            triangle53_4.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg2 = 1 Then 'il y a un triangle au dessus
                ' The third neighbour is found as in the first placement: exactly 53 above, bottom
                ' key, colour value 1 or 4, and stored in chiffre4b.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then 'si triangle fait partie de la grille (non déplaçable et intouchable)
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle() 'savoir de quelle couleur est ce triangle
                                    If triangle53_4.Top - 53 = ctrl3.Top And triangle53_4.Left = ctrl3.Left Then 'si triangle est au dessus
                                        'on connait le triangle triangle3 ((et sa couleur)) : son chiffre du bas est connu
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage() 'chiffreb connu
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle53_4.Top = triangle53_1.Top
                                            triangle53_4.Left = triangle53_1.Left
                                            triangle53_4.Enabled = True
                                            Return
                                            'triangle pas reconnu fournir raisons qui ne sont pas dues à lutilisateur
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '---------------pour la condition de rétablissement-rééssayer--------------------
            For h = 1 To 61
                ' Same occupied check as before, now against the position this placement snapped
                ' to. An exact match undoes the snap and exits before any window opens.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_4.Top = ctrl4.Top And triangle53_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle53_4" Then
                                    triangle53_4.Enabled = True
                                    triangle53_4.Top = triangle53_1.Top
                                    triangle53_4.Left = triangle53_1.Left
                                    triangle53_4.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '----------------proposition calcul---------------------

            If trg2 = 1 Then 'il y en a un à gauche
                Dim hop As New calculseul
                hop.Show()
                ' The first row pairs chiffre2g, from the grid piece on the right, with chiffre1d.
                ' The sign and ordering rules are the same as in the first placement.
                If operation = 1 Then
                    hop.chiffre1.Text = chiffre2g
                    hop.chiffre2.Text = chiffre1d
                    hop.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        hop.chiffre1.Text = chiffre2g
                        hop.chiffre2.Text = chiffre1d
                    Else
                        hop.chiffre1.Text = chiffre1d
                        hop.chiffre2.Text = chiffre2g
                    End If
                    hop.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        hop.chiffre1.Text = chiffre2g
                        hop.chiffre2.Text = chiffre1d
                    Else
                        hop.chiffre1.Text = chiffre1d
                        hop.chiffre2.Text = chiffre2g
                    End If
                    hop.signe1.Text = "x"
                ElseIf operation = 4 Then 'division plus grand -> plus petit

                    If chiffre2g > chiffre1d Then
                        hop.chiffre1.Text = chiffre2g
                        hop.chiffre2.Text = chiffre1d
                    Else
                        hop.chiffre1.Text = chiffre1d
                        hop.chiffre2.Text = chiffre2g
                    End If
                    hop.signe1.Text = ":"
                End If
                ' The second row uses chiffre3d from the left neighbour against chiffre1g.
                If trd2 = 1 Then
                    'deuxième ope
                    If operation = 1 Then
                        hop.chiffre3.Text = chiffre3d
                        hop.chiffre4.Text = chiffre1g
                        hop.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            hop.chiffre3.Text = chiffre3d
                            hop.chiffre4.Text = chiffre1g
                        Else
                            hop.chiffre3.Text = chiffre1g
                            hop.chiffre4.Text = chiffre3d
                        End If
                        hop.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            hop.chiffre3.Text = chiffre3d
                            hop.chiffre4.Text = chiffre1g
                        Else
                            hop.chiffre3.Text = chiffre1g
                            hop.chiffre4.Text = chiffre3d
                        End If
                        hop.signe2.Text = "x"
                    ElseIf operation = 4 Then 'division plus grand -> plus petit

                        If chiffre3d > chiffre1g Then
                            hop.chiffre3.Text = chiffre3d
                            hop.chiffre4.Text = chiffre1g
                        Else
                            hop.chiffre3.Text = chiffre1g
                            hop.chiffre4.Text = chiffre3d
                        End If
                        hop.signe2.Text = ":"

                    End If

                End If

                ' The third row is identical to the first placement's third row: chiffre4b from
                ' the piece above against chiffre1h.
                If trh2 = 1 Then 'pareil dessous
                    If operation = 1 Then
                        hop.chiffre5.Text = chiffre4b
                        hop.chiffre6.Text = chiffre1h
                        hop.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            hop.chiffre5.Text = chiffre4b
                            hop.chiffre6.Text = chiffre1h
                        Else
                            hop.chiffre5.Text = chiffre1h
                            hop.chiffre6.Text = chiffre4b
                        End If
                        hop.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            hop.chiffre5.Text = chiffre4b
                            hop.chiffre6.Text = chiffre1h
                        Else
                            hop.chiffre5.Text = chiffre1h
                            hop.chiffre6.Text = chiffre4b
                        End If
                        hop.signe3.Text = "x"
                    ElseIf operation = 4 Then 'division plus grand -> plus petit

                        If chiffre4b > chiffre1h Then
                            hop.chiffre5.Text = chiffre4b
                            hop.chiffre6.Text = chiffre1h
                        Else
                            hop.chiffre5.Text = chiffre1h
                            hop.chiffre6.Text = chiffre4b
                        End If
                        hop.signe3.Text = ":"

                    End If
                End If
                ' Rows with no neighbour are filled with slashes and their answer boxes disabled;
                ' if both are missing, the total box is disabled as well.
                If trd2 = 0 Then
                    hop.chiffre3.Text = "/"
                    hop.chiffre4.Text = "/"
                    hop.resultat2.Text = "/"
                    hop.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    hop.chiffre5.Text = "/"
                    hop.chiffre6.Text = "/"
                    hop.resultat3.Text = "/"
                    hop.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    hop.total.Text = "/"
                    hop.total.Enabled = False
                End If
                ' The multiple prefixes follow the same rule: m1 and m2 are always set, and the
                ' other pairs only for rows that have a neighbour.
                If chiffremultiple = 1 Then
                    hop.m1.Text = nombrechiffre & " x"
                    hop.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        hop.m3.Text = nombrechiffre & " x"
                        hop.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        hop.m5.Text = nombrechiffre & " x"
                        hop.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If 'fin trg2
        'début  trg3
        If trg1 = 0 And trg2 = 0 Then
            ' Third placement, tried only when both side placements failed. The slot is directly
            ' below a grid piece, 53 lower at the same Left, matched on its bottom "b" key with
            ' colour value 1 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b 'triangle correspondant au triangle 53_4 en cours de déplacement / attention il faut le trouver pour accéder aux propriétés de tas mais y a pas la couleur!!!
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle53_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b" 'savoir de quel triangle il s'agit
                                couleur_triangle() 'avoir sa couleur
                                ' The tolerance is measured around ctrl.Top + 53. A grid piece at
                                ' Top 100, Left 200 gives a slot at Top 153, Left 200; a release
                                ' at Top 160, Left 195 differs by 7 and -5, so it snaps there.
                                If triangle53_4.Top - ctrl.Top - 53 <= 10 And triangle53_4.Top - ctrl.Top - 53 >= -10 And triangle53_4.Left - ctrl.Left <= 10 And triangle53_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage() 'chiffre2b
                                        ' Goes into the first row against chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle53_4.Top = ctrl.Top + 53
                                        triangle53_4.Left = ctrl.Left 'valeur à refaire à chaque conception triangle
                                        triangle53_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle53_4.Top = triangle53_1.Top
                                        triangle53_4.Left = triangle53_1.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then 'il y a un triangle à gauche du 53_4
                ' Second neighbour: a fixed piece exactly 30 to the left at the same Top, read by
                ' its right-side key with colour value 3 or 4. Its number chiffre3d is paired with
                ' chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then 'si triangle fait partie de la grille (non déplaçable et intouchable)
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle() 'savoir de quelle couleur est ce gros connard de triangle
                                    If triangle53_4.Left - 30 = ctrl2.Left And triangle53_4.Top = ctrl2.Top Then
                                        'on connait le triangle triangle2 et sa couleur : son chiffre de droite est connu
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage() 'chiffred connu
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle53_4.Top = triangle53_1.Top
                                            triangle53_4.Left = triangle53_1.Left
                                            triangle53_4.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg3 = 1 Then 'il y a un triangle au dessus
                ' Third neighbour here is the piece exactly 30 to the right at the same Top, read
                ' by its left-side key, with any colour value from 1 to 4 accepted. Its number
                ' chiffre4g goes into the third row against chiffre1d.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then 'si triangle fait partie de la grille (non déplaçable et intouchable)
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle() 'savoir de quelle couleur est ce triangle
                                    If triangle53_4.Left + 30 = ctrl3.Left And triangle53_4.Top = ctrl3.Top Then 'si triangle est à droite
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage() 'chiffreg connu
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle53_4.Top = triangle53_1.Top
                                            triangle53_4.Left = triangle53_1.Left
                                            triangle53_4.Enabled = True
                                            Return
                                            'triangle pas reconnu fournir raisons qui ne sont pas dues à lutilisateur
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '---------------pour la condition de rétablissement-rééssayer--------------------
            For h = 1 To 61
                ' Same occupied check, against the position below the grid piece.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_4.Top = ctrl4.Top And triangle53_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle53_4" Then
                                    triangle53_4.Enabled = True
                                    triangle53_4.Top = triangle53_1.Top
                                    triangle53_4.Left = triangle53_1.Left
                                    triangle53_4.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '----------------proposition calcul---------------------

            If trg3 = 1 Then 'il y en a un au dessus
                ' In this window the first row pairs chiffre2b, from the piece above, with
                ' chiffre1h. Rows two and three use chiffre3d with chiffre1g and chiffre4g with
                ' chiffre1d.
                Dim hop As New calculseul
                hop.Show()
                If operation = 1 Then
                    hop.chiffre1.Text = chiffre2b
                    hop.chiffre2.Text = chiffre1h
                    hop.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        hop.chiffre1.Text = chiffre2b
                        hop.chiffre2.Text = chiffre1h
                    Else
                        hop.chiffre1.Text = chiffre1h
                        hop.chiffre2.Text = chiffre2b
                    End If
                    hop.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        hop.chiffre1.Text = chiffre2b
                        hop.chiffre2.Text = chiffre1h
                    Else
                        hop.chiffre1.Text = chiffre1h
                        hop.chiffre2.Text = chiffre2b
                    End If
                    hop.signe1.Text = "x"
                ElseIf operation = 4 Then 'division plus grand -> plus petit

                    If chiffre2b > chiffre1h Then
                        hop.chiffre1.Text = chiffre2b
                        hop.chiffre2.Text = chiffre1h
                    Else
                        hop.chiffre1.Text = chiffre1h
                        hop.chiffre2.Text = chiffre2b
                    End If
                    hop.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    'deuxième ope
                    If operation = 1 Then
                        hop.chiffre3.Text = chiffre3d
                        hop.chiffre4.Text = chiffre1g
                        hop.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            hop.chiffre3.Text = chiffre3d
                            hop.chiffre4.Text = chiffre1g
                        Else
                            hop.chiffre3.Text = chiffre1g
                            hop.chiffre4.Text = chiffre3d
                        End If
                        hop.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            hop.chiffre3.Text = chiffre3d
                            hop.chiffre4.Text = chiffre1g
                        Else
                            hop.chiffre3.Text = chiffre1g
                            hop.chiffre4.Text = chiffre3d
                        End If
                        hop.signe2.Text = "x"
                    ElseIf operation = 4 Then 'division plus grand -> plus petit

                        If chiffre3d > chiffre1g Then
                            hop.chiffre3.Text = chiffre3d
                            hop.chiffre4.Text = chiffre1g
                        Else
                            hop.chiffre3.Text = chiffre1g
                            hop.chiffre4.Text = chiffre3d
                        End If
                        hop.signe2.Text = ":"

                    End If

                End If

                ' In this placement trh3 marks the right-hand neighbour found by the last search,
                ' so the third row pairs it with the piece's right-side number.
                If trh3 = 1 Then
                    If operation = 1 Then
                        hop.chiffre5.Text = chiffre4g
                        hop.chiffre6.Text = chiffre1d
                        hop.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            hop.chiffre5.Text = chiffre4g
                            hop.chiffre6.Text = chiffre1d
                        Else
                            hop.chiffre5.Text = chiffre1d
                            hop.chiffre6.Text = chiffre4g
                        End If
                        hop.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            hop.chiffre5.Text = chiffre4g
                            hop.chiffre6.Text = chiffre1d
                        Else
                            hop.chiffre5.Text = chiffre1d
                            hop.chiffre6.Text = chiffre4g
                        End If
                        hop.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            hop.chiffre5.Text = chiffre4g
                            hop.chiffre6.Text = chiffre1d
                        Else
                            hop.chiffre5.Text = chiffre1d
                            hop.chiffre6.Text = chiffre4g
                        End If
                        hop.signe3.Text = ":"
                    End If

                End If
                ' The empty rows and the total box are handled in the same way as in the other two
                ' placements.
                If trd3 = 0 Then
                    hop.chiffre3.Text = "/"
                    hop.chiffre4.Text = "/"
                    hop.resultat2.Text = "/"
                    hop.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    hop.chiffre5.Text = "/"
                    hop.chiffre6.Text = "/"
                    hop.resultat3.Text = "/"
                    hop.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    hop.total.Text = "/"
                    hop.total.Enabled = False
                End If
                ' The multiple prefixes follow the same rule as above.
                If chiffremultiple = 1 Then
                    hop.m1.Text = nombrechiffre & " x"
                    hop.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        hop.m3.Text = nombrechiffre & " x"
                        hop.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        hop.m5.Text = nombrechiffre & " x"
                        hop.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Nothing snapped in any placement, so the piece goes back to triangle53_1's position.
        ' Enabled needs no reset here because only a snap sets it to False.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle53_4.Top = triangle53_1.Top
            triangle53_4.Left = triangle53_1.Left
        End If
        ' A successful placement adds one to compteurtriangle and shows the count in compteur. The
        ' early returns above skip this step, so rejected or occupied drops never count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then 'fin du triangle terminé!!!
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
