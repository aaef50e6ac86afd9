' Handles the drop of the tile triangle5_1 on Panel1. It looks for an already placed tile (a
' disabled control whose name ends in an even suffix) near the drop point, snaps triangle5_1
' beside it and checks that the touching colours match. It then opens a calculseul window whose
' arithmetic rows are built from this tile's numbers and its neighbours' numbers. Colour codes and
' neighbour numbers come from couleur_triangle and chiffrage, which share form-level fields with
' this code: couleur1 or chiffre must be set before each call, and couleur or
' chiffreg/chiffred/chiffreh are read after it. Three placements are tried in turn, each with up
' to two follow-up neighbours found at exact offsets of 30 pixels sideways and 53 pixels
' vertically, and each successful placement raises the compteurtriangle count shown in compteur.
Partial Public Class jeua2
    Inherits Form


    ''' <summary>
    ''' Runs on every button release over triangle5_1, left or right. The right-click swap leaves
    ''' the method, so the matching below does not run after a right release. Three placements are
    ''' tried in a fixed order, each only if the earlier ones attached nothing, so at most one
    ''' calculseul window opens per release. Any colour mismatch or overlap sends the tile back to
    ''' the position of triangle5_2 and leaves with no window and no count.
    ''' </summary>
    Private Sub triangle5_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle5_1.MouseUpEvent


        ' A right release only swaps which of the two tile controls is visible and brings
        ' triangle5_2 on top. No placement, window or count follows, and triangle5_1 keeps
        ' whatever position it had.
        If e.button = 2 Then 'si clic droit
            triangle5_1.Visible = False
            triangle5_2.Visible = True
            triangle5_2.BringToFront()
            Exit Sub


        End If
        ' Only a left release clears _mouseDown. A release whose button code is neither 1 nor 2
        ' still runs all the matching below and leaves _mouseDown untouched.
        If e.button = 1 Then _mouseDown = False 'quand on relâche le clic

        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' chiffre1g, chiffre1d and chiffre1b are this tile's own three numbers, set to 8, 6 and 7
        ' on every release. Each one is paired with one neighbour number when a calculseul row is
        ' filled.
        chiffre1g = 8
        chiffre1d = 6
        chiffre1b = 7


        'verification si triangle en relation

        ' verif haut

        For a = 1 To 61
            ' The scan builds every even-suffix name from triangle1_2 to triangle61_6, 183 names
            ' in all, and walks the whole of Panel1.Controls for each one. The cost therefore
            ' grows with names times controls, and a name with no matching control is simply
            ' skipped.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b


                ' The inner loop does not stop at the first match, so the whole collection is
                ' walked for every name even after a snap has happened.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only disabled tiles count as placed, and only those whose Top is above
                        ' socle1.Top minus triangle1_1.Height. With socle1.Top 500 and a height of
                        ' 53, a tile at Top 447 or lower is ignored here, while the follow-up
                        ' checks further down apply no such limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid(triangle, 9, 12) drops the eight characters of "triangle" and
                            ' keeps the suffix, so triangle12_4 gives the key coul12_4d. The key
                            ' must be in couleur1 before couleur_triangle runs, because the test
                            ' below reads couleur right after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' This is the snap window: the drop must land within 10 pixels on both
                            ' axes of the slot 30 pixels to the right of ctrl. With ctrl at Left
                            ' 100, Top 50 and the tile dropped at Left 137, Top 45, the
                            ' differences are 7 and -5, so the tile snaps to Left 130, Top 50. At
                            ' Left 141 the difference is 11 and nothing happens.
                            If (triangle5_1.Top - ctrl.Top <= 10) And (triangle5_1.Top - ctrl.Top >= -10) And (triangle5_1.Left - (ctrl.Left + 30) <= 10) And (triangle5_1.Left - (ctrl.Left + 30) >= -10) Then

                                'contact
                                If couleur = 2 Or couleur = 4 Then 'Si la condition est vrai 
                                    ' The same key goes through chiffre to chiffrage, whose result
                                    ' is read from chiffred. It is stored in chiffre2d at once
                                    ' because the later checks call chiffrage again and write the
                                    ' shared result fields.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle5_1.Top = ctrl.Top
                                    triangle5_1.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the same
                                    ' mark the scans use to recognise placed neighbours. Every
                                    ' later failure path of this placement re-enables it before
                                    ' leaving.
                                    triangle5_1.Enabled = False
                                    trg1 = 1


                                Else ' si elle est fausse
                                    ' This mismatch path leaves Enabled as it is. Leaving here
                                    ' skips every later step, including the window and the
                                    ' counter.
                                    triangle5_1.Top = triangle5_2.Top 'retourn à la position initiale
                                    triangle5_1.Left = triangle5_2.Left
                                    Exit Sub
                                End If



                            End If

                        End If 'fin du test


                    End If
                Next
            Next
        Next ' fin du test de tous le gaut

        ' verif droite
        'si trouvé côté gauche 

        If trg1 = 1 Then

            ' The second neighbour is checked only after the snap has fixed the tile's position: a
            ' placed tile must sit exactly 30 pixels to the right at the same Top. Exact equality
            ' works because the tile's coordinates were just copied from a neighbour, and a tile
            ' that is off by one pixel is not treated as a neighbour.
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then


                            If ctrl2.Enabled = False Then

                                ' The key now ends in g (triangle7_2 gives coul7_2g), and the
                                ' accepted colour codes are 3 or 4 instead of the 2 or 4 used for
                                ' the first neighbour.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                If (triangle5_1.Left + 30) = (ctrl2.Left) And (triangle5_1.Top = ctrl2.Top) Then

                                    'contact
                                    If couleur = 3 Or couleur = 4 Then 'Si la condition est vrai 
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg is stored in chiffre3g, which fills row 2 of
                                        ' the window together with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1 'contact

                                    Else ' si elle est fausse
                                        ' The snap disabled the tile, so it is re-enabled along
                                        ' with the move back. Without this it would stay marked as
                                        ' placed at its start position.
                                        triangle5_1.Top = triangle5_2.Top 'retourn à la position initiale
                                        triangle5_1.Left = triangle5_2.Left
                                        triangle5_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If 'test

                            End If
                        End If
                    Next
                Next
            Next

        End If 'contact?

        ' verif en bas
        'si trouvé côté gauche 

        If trg1 = 1 Then

            ' The third neighbour must be a placed tile exactly 53 pixels below at the same Left:
            ' a tile at Top 120 needs a neighbour at Top 173. Its key ends in h and the accepted
            ' colour codes are 1 or 4.
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then


                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()


                                If (triangle5_1.Top + 53) = (ctrl3.Top) And (triangle5_1.Left = ctrl3.Left) Then

                                    'contact
                                    If couleur = 1 Or couleur = 4 Then 'Si la condition est vrai 
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds row 3 of the window together with
                                        ' chiffre1b. The second and third neighbour checks are
                                        ' independent, so either row, both rows or neither can be
                                        ' filled.
                                        chiffre4h = chiffreh
                                        trh1 = 1 'contact

                                    Else ' si elle est fausse
                                        ' This is the same rollback as for the second neighbour:
                                        ' the tile returns to triangle5_2's position and Enabled
                                        ' is restored before leaving.
                                        triangle5_1.Top = triangle5_2.Top 'retourn à la position initiale
                                        triangle5_1.Left = triangle5_2.Left
                                        triangle5_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If 'test

                            End If
                        End If
                    Next
                Next
            Next

        End If 'contact?

        'contact entre les triangle de la branche direct à droite?
        For h = 1 To 61
            ' The overlap test covers the odd-suffix names from triangle1_1 to triangle61_5. It
            ' runs after the placement attempt whether or not anything attached, so a snap that
            ' lands exactly on a placed odd-suffix tile is undone before any window opens.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Both coordinates must be equal, so a partial overlap of a few pixels
                            ' is not caught. The tile is excluded by its own name because, once
                            ' disabled by a snap, it always matches its own position.
                            If triangle5_1.Top = ctrl4.Top And triangle5_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle5_1" Then 'peret algorytme
                                triangle5_1.Enabled = True
                                triangle5_1.Top = triangle5_2.Top 'retourn à la position initiale
                                triangle5_1.Left = triangle5_2.Left
                                triangle5_1.Enabled = True
                                Exit Sub
                            End If 'test


                        End If 'Fin test si la case est occupée

                    End If
                Next
            Next
        Next

        'ttoujpurs contact , verif d3la
        If trg1 = 1 Then 'si trouvé


            ' A new calculseul window is created and shown for each successful placement, and its
            ' labels are filled after Show. This method keeps no reference to the window after it
            ' returns.
            Dim calculseul1 As New calculseul
            calculseul1.Show()

            ' Row 1 pairs the first neighbour's number with chiffre1g, and operation selects the
            ' sign. For an operation value outside 1 to 4, none of the branches runs and this
            ' method writes nothing to row 1's labels.
            If operation = 1 Then ' si oprération addition
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then ' si oprération soustraction
                ' For subtraction the larger value goes first, so with numeric values the
                ' difference shown is not negative. chiffre2d 3 with chiffre1g 8 shows 8 - 3, and
                ' a tie takes the Else branch, which gives the same pair.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then ' si oprération multiplication
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so 2 *
                ' Rnd() + 1 lies in [1, 3) and Int gives 1 or 2 with equal chance; Rnd 0.73 gives
                ' Int(2.46) = 2. Only the order of the factors is random, not their values.
                Randomize()
                mul = Int((2 * Rnd()) + 1) 'donne un nombre au hasard entre 1 et 2
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then ' si oprération division
                ' Division uses the same larger-first rule as subtraction. chiffre2d 2 with
                ' chiffre1g 8 takes the Else branch and shows 8 : 2.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            'deuxième signe

            If trd1 = 1 Then ' si contact entre 2 tuiles

                ' Row 2 is filled only when the second neighbour was found. It pairs chiffre3g
                ' with chiffre1d under the same four sign rules as row 1.
                If operation = 1 Then ' si oprération addition
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then ' si oprération soustraction
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then ' si oprération multiplication
                    ' A fresh seed is drawn before each random choice, so the rows of one window
                    ' can come out in different orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) 'donne un nombre au hasard entre 1 et 2
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then ' si oprération division
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If

            End If


            ' Row 3 pairs chiffre4h with chiffre1b and is filled only when the third neighbour was
            ' found.
            If trh1 = 1 Then ' si contact entre 3 tuiles

                If operation = 1 Then ' si oprération addition
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then ' si oprération soustraction
                    ' chiffre4h 9 against chiffre1b 7 shows 9 - 7, while 4 against 7 shows 7 - 4.
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then ' si oprération multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) 'donne un nombre au hasard entre 1 et 2
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then ' si oprération division
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = ":"
                End If

            End If

            ' An unused row is blanked with "/" and its answer box is disabled, so only rows that
            ' hold a calculation stay enabled.
            If trd1 = 0 Then 'si pas de contact
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then 'si pas de contact
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If

            ' total is disabled only when both extra rows are empty, so a placement with just the
            ' first neighbour gets no total. With any second or third neighbour, total stays
            ' enabled.
            If trd1 = 0 And trh1 = 0 Then 'si pas de contact
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            'multiple

            If chiffremultiple = 1 Then

                ' Each filled number gets a prefix built from nombrechiffre; nombrechiffre 3 gives
                ' "3 x". The m3/m4 and m5/m6 pairs are written only for rows that were filled,
                ' which matches the blanking above.
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If

            End If


        End If


        'test d'abord à gaut

        If trg1 = 0 Then

            'verif gauche
            For a = 1 To 61
                ' The second placement looks for a slot 30 pixels to the left of a placed tile,
                ' with the same 10-pixel window. With ctrl at Left 200, Top 80 and the tile at
                ' Left 165, Top 84, the differences are -5 and 4, so the tile snaps to Left 170,
                ' Top 80.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' This uses the neighbour's g key with accepted codes 3 or 4, the
                                ' mirror of the first placement's d key with 2 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                If (triangle5_1.Top - ctrl.Top <= 10) And (triangle5_1.Top - ctrl.Top >= -10) And (triangle5_1.Left - (ctrl.Left - 30) <= 10) And (triangle5_1.Left - (ctrl.Left - 30) >= -10) Then

                                    'contact
                                    If couleur = 3 Or couleur = 4 Then 'Si la condition est vrai 
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg is stored in chiffre2g for row 1, where it is
                                        ' paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle5_1.Top = ctrl.Top
                                        triangle5_1.Left = ctrl.Left - 30
                                        triangle5_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this placement and is not
                                        ' cleared anywhere in this method, so it keeps that value
                                        ' across later releases.
                                        gauche = 1

                                    Else ' si elle est fausse
                                        ' As with the first placement's first-neighbour mismatch,
                                        ' Enabled is not changed before leaving.
                                        triangle5_1.Top = triangle5_2.Top 'retourn à la position initiale
                                        triangle5_1.Left = triangle5_2.Left
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If
                    Next
                Next
            Next ' fin du test de tous le gaut

            'verif haut

            If trg2 = 1 Then

                ' The follow-ups of this placement look for a tile exactly 30 pixels further left
                ' with key d (codes 2 or 4), then for one exactly 53 pixels below with key h
                ' (codes 1 or 4).
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If (triangle5_1.Left - 30) = (ctrl2.Left) And (triangle5_1.Top = ctrl2.Top) Then
                                        'contact
                                        If couleur = 2 Or couleur = 4 Then 'Si la condition est vrai 
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d fills row 2 together with chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else ' si elle est fausse
                                            ' The snap disabled the tile, so the rollback also
                                            ' re-enables it.
                                            triangle5_1.Top = triangle5_2.Top 'retourn à la position initiale
                                            triangle5_1.Left = triangle5_2.Left
                                            triangle5_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If 'test

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'verif en bas

            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()


                                    ' If the tile snapped to Top 80, this needs a placed tile at
                                    ' Top 133 with the same Left.
                                    If (triangle5_1.Top + 53) = (ctrl3.Top) And (triangle5_1.Left = ctrl3.Left) Then

                                        'contact
                                        If couleur = 1 Or couleur = 4 Then 'Si la condition est vrai 
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            ' chiffre4h is also written by the first placement,
                                            ' but that block runs only when trg1 is 1 and this one
                                            ' only when trg1 is 0, so the two never write it in
                                            ' the same call.
                                            chiffre4h = chiffreh
                                            trh2 = 1 'contact

                                        Else ' si elle est fausse
                                            triangle5_1.Top = triangle5_2.Top 'retourn à la position initiale
                                            triangle5_1.Left = triangle5_2.Left
                                            triangle5_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If 'test

                                End If
                            End If
                        Next
                    Next
                Next

            End If 'contact?

            'contact entre les triangle de la branche direct à droite?
            For h = 1 To 61
                ' The overlap test repeats after this placement, so a snap to the left onto an
                ' occupied odd-suffix slot is undone before calculseul2 opens.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle5_1.Top = ctrl4.Top And triangle5_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle5_1" Then 'peret algorytme
                                    triangle5_1.Enabled = True
                                    triangle5_1.Top = triangle5_2.Top 'retourn à la position initiale
                                    triangle5_1.Left = triangle5_2.Left
                                    triangle5_1.Enabled = True
                                    Exit Sub
                                End If 'test


                            End If 'Fin test si la case est occupée

                        End If
                    Next
                Next
            Next


            'ttoujpurs contact , verif d3la
            If trg2 = 1 Then 'si trouvé


                ' calculseul2 follows calculseul1 with different pairs: row 1 uses chiffre2g with
                ' chiffre1d, row 2 uses chiffre3d with chiffre1g, and row 3 uses chiffre4h with
                ' chiffre1b.
                Dim calculseul2 As New calculseul
                calculseul2.Show()

                If operation = 1 Then ' si oprération addition
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then ' si oprération soustraction
                    ' chiffre2g 5 against chiffre1d 6 takes the Else branch and shows 6 - 5.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then ' si oprération multiplication
                    Randomize()
                    ' Rnd 0.2 gives Int(1.4) = 1, so chiffre2g is written first. Rnd 0.6 gives
                    ' Int(2.2) = 2, so chiffre1d comes first.
                    mul = Int((2 * Rnd()) + 1) 'donne un nombre au hasard entre 1 et 2
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then ' si oprération division
                    ' chiffre2g 2 against chiffre1d 6 shows 6 : 2.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If

                'deuxième signe

                If trd2 = 1 Then ' si contact entre 2 tuiles

                    ' Row 2 of calculseul2 is built only when trd2 is 1.
                    If operation = 1 Then ' si oprération addition
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then ' si oprération soustraction
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then ' si oprération multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1) 'donne un nombre au hasard entre 1 et 2
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then ' si oprération division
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


                ' Row 3 of calculseul2 is built only when trh2 is 1.
                If trh2 = 1 Then ' si contact entre 3 tuiles

                    If operation = 1 Then ' si oprération addition
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then ' si oprération soustraction
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then ' si oprération multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1) 'donne un nombre au hasard entre 1 et 2
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then ' si oprération division
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = ":"
                    End If

                End If

                ' Blanking follows the same rule as for calculseul1: an unfilled row shows "/"
                ' three times and its answer box is disabled.
                If trd2 = 0 Then 'si pas de contact
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then 'si pas de contact
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If

                ' Here too, total is disabled only when neither follow-up neighbour was found.
                If trd2 = 0 And trh2 = 0 Then 'si pas de contact
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If

                'multiple

                If chiffremultiple = 1 Then

                    ' Prefixes are written for filled rows only, with the same scheme as for
                    ' calculseul1.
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

                End If ' FIN SI

            End If 'contact?



        End If


        'test d'abord en haut

        If trg1 = 0 And trg2 = 0 Then


            'verif gauche
            For a = 1 To 61
                ' The third placement is tried only when neither side placement attached. Its slot
                ' is 53 pixels above a placed tile at the same Left, within 10 pixels on each
                ' axis. With ctrl at Top 200, Left 60 and the tile at Top 150, Left 64, the checks
                ' give 150 - 200 + 53 = 3 and 4, so the tile snaps to Top 147, Left 60.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The key ends in h with accepted codes 1 or 4, the same rule as
                                ' the below-neighbour checks of the other placements.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                If (triangle5_1.Top - ctrl.Top + 53 <= 10) And (triangle5_1.Top - ctrl.Top + 53 >= -10) And (triangle5_1.Left - ctrl.Left <= 10) And (triangle5_1.Left - ctrl.Left >= -10) Then

                                    'contact
                                    If couleur = 1 Or couleur = 4 Then 'Si la condition est vrai 
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h fills row 1 together with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle5_1.Top = ctrl.Top - 53
                                        triangle5_1.Left = ctrl.Left
                                        triangle5_1.Enabled = False
                                        trg3 = 1
                                    Else ' si elle est fausse
                                        triangle5_1.Top = triangle5_2.Top 'retourn à la position initiale
                                        triangle5_1.Left = triangle5_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next
                Next
            Next ' fin du test de tous le gaut

            'verif droite

            If trg3 = 1 Then

                ' After this snap, the first follow-up looks for a placed tile exactly 30 pixels
                ' to the left with key d, accepting codes 2 or 4.
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If (triangle5_1.Left - 30) = (ctrl2.Left) And (triangle5_1.Top = ctrl2.Top) Then
                                        'contact
                                        If couleur = 2 Or couleur = 4 Then 'Si la condition est vrai 
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' The value lands in chiffre3d, which row 2 of
                                            ' calculseul3 reads together with chiffre1g.
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else ' si elle est fausse
                                            triangle5_1.Top = triangle5_2.Top 'retourn à la position initiale
                                            triangle5_1.Left = triangle5_2.Left
                                            triangle5_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If 'test

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'verif en bas

            If trg3 = 1 Then

                ' The second follow-up for this placement looks exactly 30 pixels to the right at
                ' the same Top, with key g and codes 3 or 4.
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()


                                    If (triangle5_1.Left + 30) = (ctrl3.Left) And (triangle5_1.Top = ctrl3.Top) Then

                                        'contact
                                        If couleur = 3 Or couleur = 4 Then 'Si la condition est vrai 
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1 'contact
                                        Else ' si elle est fausse
                                            ' A mismatch here rolls back and re-enables the tile,
                                            ' just as in the follow-up above.
                                            triangle5_1.Top = triangle5_2.Top 'retourn à la position initiale
                                            triangle5_1.Left = triangle5_2.Left
                                            triangle5_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If 'test

                                End If
                            End If
                        Next
                    Next
                Next

            End If 'contact?

            'contact entre les triangle de la branche direct à droite?
            For h = 1 To 61
                ' The overlap rollback runs once more before calculseul3 opens.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle5_1.Top = ctrl4.Top And triangle5_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle5_1" Then 'peret algorytme
                                    triangle5_1.Enabled = True
                                    triangle5_1.Top = triangle5_2.Top 'retourn à la position initiale
                                    triangle5_1.Left = triangle5_2.Left
                                    triangle5_1.Enabled = True
                                    Exit Sub
                                End If 'test


                            End If 'Fin test si la case est occupée

                        End If
                    Next
                Next
            Next


            'ttoujpurs contact , verif d3la
            If trg3 = 1 Then 'si trouvé


                ' Row 1 pairs chiffre2h with chiffre1b. Row 2, when trd3 is 1, pairs chiffre3d
                ' with chiffre1g.
                Dim calculseul3 As New calculseul
                calculseul3.Show()

                If operation = 1 Then ' si oprération addition
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then ' si oprération soustraction
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then ' si oprération multiplication
                    Randomize()
                    ' Rnd 0.49 gives Int(1.98) = 1 and keeps chiffre2h first. Rnd 0.5 gives
                    ' Int(2.0) = 2 and swaps the order.
                    mul = Int((2 * Rnd()) + 1) 'donne un nombre au hasard entre 1 et 2
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then ' si oprération division
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = ":"
                End If

                'deuxième signe

                If trd3 = 1 Then ' si contact entre 2 tuiles

                    If operation = 1 Then ' si oprération addition
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then ' si oprération soustraction
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then ' si oprération multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1) 'donne un nombre au hasard entre 1 et 2
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then ' si oprération division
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


                If trh3 = 1 Then ' si contact entre 3 tuiles

                    If operation = 1 Then ' si oprération addition
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then ' si oprération soustraction
                        ' chiffre4h 7 against chiffre1b 7 is a tie, so the Else branch shows 7 -
                        ' 7.
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then ' si oprération multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1) 'donne un nombre au hasard entre 1 et 2
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then ' si oprération division
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = ":"
                    End If

                End If

                ' Empty rows are blanked as for the other two windows.
                If trd3 = 0 Then 'si pas de contact
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then 'si pas de contact
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then 'si pas de contact
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If

                'multiple

                If chiffremultiple = 1 Then

                    ' Prefixes for the filled rows use the same scheme as for the other two
                    ' windows.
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

                End If ' FIN SI

            End If 'contact?

        End If


        'pas de contaxct

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' When no placement attached, the tile goes back to triangle5_2's position without an
            ' early exit, and the counter below is skipped because all three trg flags are 0.
            ' Enabled is not changed on this path.
            triangle5_1.Top = triangle5_2.Top 'retourn à la position initiale
            triangle5_1.Left = triangle5_2.Left


        End If

        'triangle en relation? ou pas luissants
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter grows by exactly one per release that attached, because each placement
            ' runs only when the earlier ones left their trg flag at 0. compteur shows the running
            ' total, and nothing in this method lowers it.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub 'fin du triangle


End Class
