' Handles the release of the draggable tile triangle56_5 on Panel1 and decides whether it may be
' locked beside a triangle that is already placed. A right-button release swaps the tile for
' triangle56_6. Any other release tries three anchorings in turn: to the right of a locked
' even-suffix triangle, then to its left, then above it. Each anchoring is gated by colour codes
' from couleur_triangle and reads neighbour numbers through chiffrage. After an anchoring, further
' locked neighbours are looked up, overlaps with locked odd-suffix triangles are rejected, and a
' new calculseul form is filled with operand pairs for the current operation. Results travel
' through shared form fields, so couleur1 must be set before couleur_triangle and chiffre before
' chiffrage, and a tile that finds no anchor goes back to triangle56_2's position.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs on every mouse-up of the tile. When a drop is rejected, the tile is moved back to
    ''' triangle56_2's Top and Left. When a drop succeeds, the tile stays where it snapped with
    ''' Enabled False.
    ''' </summary>
    Private Sub triangle56_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle56_5.MouseUpEvent

        ' Button 2 is the right button in this ActiveX mouse event. It hides this tile and shows
        ' triangle56_6 on top. The handler leaves here, so the placement checks below do not run.
        If e.button = 2 Then
            triangle56_5.Visible = False
            triangle56_6.Visible = True
            triangle56_6.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown. A release with any button other than 2 still runs all
        ' the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        'calculs a partir de haut
        trg1 = 0
        ' These nine flags are fields, so they keep the previous drop's values unless zeroed here.
        ' trg1, trg2 and trg3 record which anchoring succeeded, and the trd and trh flags record
        ' whether partner neighbours were found. Each later block, and the choice of calculseul
        ' rows, reads these flags.
        trd1 = 0
        trh1 = 0
        'calculs a partir de gauche
        trg2 = 0
        trd2 = 0
        trh2 = 0
        'calculs a partir de droite
        trg3 = 0
        trd3 = 0
        trh3 = 0

        'réglage des chiffres par défaut
        chiffre1g = 4
        ' The tile's own numbers are fixed here: chiffre1g is 4, chiffre1d is 2 and chiffre1b is
        ' 3. Each is paired with a neighbour number in one calculseul row, for example chiffre1g
        ' with chiffre2d in the first anchoring.
        chiffre1d = 2
        chiffre1b = 3


        'positionnement dans le sens horaire en commençant par le haut
        For a = 1 To 61
            ' Only the even suffixes 2, 4 and 6 are tried for each of the 61 prefixes, so
            ' candidate anchors have names such as triangle7_4. Odd-suffix triangles are examined
            ' only in the overlap check further down.
            For b = 2 To 6 Step 2
                ' A name is built for each search instead of holding control references, so every
                ' name costs a full pass over Panel1.Controls.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A candidate must be locked (Enabled False) and sit higher than socle1's
                        ' top minus one triangle1_1 height. This keeps triangles resting near
                        ' socle1 from serving as anchors.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives "12_4" and couleur1 becomes "coul12_4d". The
                            ' length of 12 simply takes the rest of the name.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur is read right after this call as the code for the edge named
                            ' in couleur1, so couleur1 must be assigned first.
                            couleur_triangle()
                            ' This accepts a drop within a 10-pixel window around the slot 30
                            ' pixels right of the candidate. With the candidate at Left 100 and
                            ' Top 200, a tile dropped at Left 135 and Top 205 gives offsets of 5
                            ' and 5 and is accepted.
                            If ((triangle56_5.Top) - (ctrl.Top) <= 10) And ((triangle56_5.Top) - (ctrl.Top) >= -10) And (triangle56_5.Left - (ctrl.Left + 30) <= 10) And (triangle56_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' On this side only edge codes 3 and 4 accept the tile. Any other
                                ' code for an in-range candidate sends the tile back and ends the
                                ' handler.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is called after chiffre is set, and chiffred is
                                    ' read right after it. The value is copied into chiffre2d
                                    ' before the next chiffrage call can overwrite it.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    'bloque le triangle posé
                                    triangle56_5.Top = ctrl.Top
                                    ' The tile moves to the exact slot: the candidate's Top, and
                                    ' its Left plus 30. The exact-equality neighbour searches that
                                    ' follow depend on this precise position.
                                    triangle56_5.Left = (ctrl.Left + 30)
                                    ' Disabling the tile marks it as locked, the same state the
                                    ' scans use to recognise placed triangles.
                                    triangle56_5.Enabled = False

                                    ' The loop keeps running after a snap. Later candidates are
                                    ' compared with the tile's new position, and a later in-range
                                    ' candidate with a wrong colour can still send the tile back.
                                    trg1 = 1


                                Else
                                    'renvoi du triangle 56_5 au sac de depart
                                    triangle56_5.Top = triangle56_2.Top
                                    ' The tile returns to triangle56_2's position, and Exit Sub
                                    ' skips the counter and every calculation form.
                                    triangle56_5.Left = triangle56_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next

            Next

        Next

        'calculs des triangles a droite
        If trg1 = 1 Then
            ' This runs only after the first anchoring succeeded. It looks for a locked
            ' even-suffix triangle exactly 30 pixels to the right at the same Top. No tolerance is
            ' needed because the tile has already been snapped.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's g edge is checked, accepting codes 2 and 4.
                                ' Its number goes into chiffre3g for the second row.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' The match must be exact: with the tile snapped at Left 130 and
                                ' Top 200, only a locked triangle at Left 160 and Top 200
                                ' qualifies.
                                If (triangle56_5.Left + 30) = ctrl2.Left And triangle56_5.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 tells the form code below to fill the second row
                                        ' instead of blanking it.
                                        trd1 = 1

                                    Else
                                        ' A mismatching right neighbour undoes the anchoring: the
                                        ' tile is re-enabled and sent back, so no form opens and
                                        ' nothing is counted.
                                        triangle56_5.Top = triangle56_2.Top
                                        triangle56_5.Left = triangle56_2.Left
                                        triangle56_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'calculs des triangles en bas
        If trg1 = 1 Then
            ' The same search is made below: a locked even-suffix triangle 53 pixels lower at the
            ' same Left, whose h edge is read.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' The match must be exact: a tile at Top 200 and Left 130 pairs
                                ' only with a locked triangle at Top 253 and Left 130.
                                If (triangle56_5.Top + 53) = ctrl3.Top And triangle56_5.Left = ctrl3.Left Then
                                    ' Any code from 1 to 4 accepts the bottom neighbour. Only a
                                    ' code outside that range rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        ' The chiffreh left by chiffrage becomes chiffre4h, the
                                        ' value paired with chiffre1b in the third row.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle56_5.Top = triangle56_2.Top
                                        triangle56_5.Left = triangle56_2.Left
                                        triangle56_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' This overlap check covers the odd suffixes 1, 3 and 5. A locked odd-suffix triangle at
        ' exactly the same Top and Left as the tile means the slot is already taken.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' The name test stops the tile from matching itself, since it is also
                            ' locked and has an odd suffix. The check runs whether or not a snap
                            ' happened.
                            If triangle56_5.Top = ctrl4.Top And triangle56_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle56_5" Then
                                ' A clash unlocks the tile and sends it back before any form is
                                ' opened or the counter is updated.
                                triangle56_5.Enabled = True
                                triangle56_5.Top = triangle56_2.Top
                                triangle56_5.Left = triangle56_2.Left
                                triangle56_5.Enabled = True
                                Exit Sub

                            End If
                        End If

                    End If
                Next

            Next

        Next

        '###########################################################################
        '############ calcul et positionnement du triangle vert clair ##############
        '###########################################################################
        If trg1 = 1 Then
            ' Each successful drop creates a new calculseul form, so every drop opens another
            ' window.
            Dim calcul_vert_clair As calculseul
            calcul_vert_clair = New calculseul
            ' Show is modeless, so the handler continues and fills the form's labels while the
            ' window is already visible.
            calcul_vert_clair.Show()
            '----calcul pour ligne du haut
            If operation = 1 Then
                ' Addition shows the neighbour's number first: with chiffre2d 7 and chiffre1g 4,
                ' the row reads 7 + 4.
                calcul_vert_clair.chiffre1.Text = chiffre2d
                calcul_vert_clair.chiffre2.Text = chiffre1g
                calcul_vert_clair.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first so the row never asks for a negative
                ' result. With chiffre2d 3 against chiffre1g 4, it shows 4 - 3; on a tie, the
                ' tile's own number comes first.
                If chiffre2d > chiffre1g Then
                    calcul_vert_clair.chiffre1.Text = chiffre2d
                    calcul_vert_clair.chiffre2.Text = chiffre1g
                Else
                    calcul_vert_clair.chiffre1.Text = chiffre1g
                    calcul_vert_clair.chiffre2.Text = chiffre2d
                End If
                calcul_vert_clair.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize with no argument reseeds from the system timer before the draw.
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2 and picks one of the two operand orders.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul_vert_clair.chiffre1.Text = chiffre2d
                    calcul_vert_clair.chiffre2.Text = chiffre1g
                Else
                    calcul_vert_clair.chiffre1.Text = chiffre1g
                    calcul_vert_clair.chiffre2.Text = chiffre2d
                End If

                calcul_vert_clair.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first: with 8 and 4, the row reads 8 : 4. If
                ' operation is outside 1 to 4, the first row's labels are left untouched here.
                If chiffre2d > chiffre1g Then
                    calcul_vert_clair.chiffre1.Text = chiffre2d
                    calcul_vert_clair.chiffre2.Text = chiffre1g
                Else
                    calcul_vert_clair.chiffre1.Text = chiffre1g
                    calcul_vert_clair.chiffre2.Text = chiffre2d
                End If
                calcul_vert_clair.signe1.Text = ":"
            End If
            '-----calcul triangle à droite
            If trd1 = 1 Then
                ' The second row pairs the right neighbour's chiffre3g with the tile's chiffre1d,
                ' using the same ordering rules as the first row.
                If operation = 1 Then
                    calcul_vert_clair.chiffre3.Text = chiffre3g
                    calcul_vert_clair.chiffre4.Text = chiffre1d
                    calcul_vert_clair.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre3g 5 and chiffre1d 2, subtraction shows 5 - 2. With chiffre3g 1,
                    ' it shows 2 - 1.
                    If chiffre3g > chiffre1d Then
                        calcul_vert_clair.chiffre3.Text = chiffre3g
                        calcul_vert_clair.chiffre4.Text = chiffre1d
                    Else
                        calcul_vert_clair.chiffre3.Text = chiffre1d
                        calcul_vert_clair.chiffre4.Text = chiffre3g
                    End If
                    calcul_vert_clair.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_vert_clair.chiffre3.Text = chiffre3g
                        calcul_vert_clair.chiffre4.Text = chiffre1d
                    Else
                        calcul_vert_clair.chiffre3.Text = chiffre1d
                        calcul_vert_clair.chiffre4.Text = chiffre3g
                    End If

                    calcul_vert_clair.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul_vert_clair.chiffre3.Text = chiffre3g
                        calcul_vert_clair.chiffre4.Text = chiffre1d
                    Else
                        calcul_vert_clair.chiffre3.Text = chiffre1d
                        calcul_vert_clair.chiffre4.Text = chiffre3g
                    End If
                    calcul_vert_clair.signe2.Text = ":"
                End If
            End If
            '----calcul triangle en bas
            If trh1 = 1 Then
                ' The third row pairs the bottom neighbour's chiffre4h with the tile's chiffre1b.
                If operation = 1 Then
                    calcul_vert_clair.chiffre5.Text = chiffre4h
                    calcul_vert_clair.chiffre6.Text = chiffre1b
                    calcul_vert_clair.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre4h 9 and chiffre1b 3, the row shows 9 - 3 for subtraction or 9 :
                    ' 3 for division.
                    If chiffre4h > chiffre1b Then
                        calcul_vert_clair.chiffre5.Text = chiffre4h
                        calcul_vert_clair.chiffre6.Text = chiffre1b
                    Else
                        calcul_vert_clair.chiffre5.Text = chiffre1b
                        calcul_vert_clair.chiffre6.Text = chiffre4h
                    End If
                    calcul_vert_clair.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_vert_clair.chiffre5.Text = chiffre4h
                        calcul_vert_clair.chiffre6.Text = chiffre1b
                    Else
                        calcul_vert_clair.chiffre5.Text = chiffre1b
                        calcul_vert_clair.chiffre6.Text = chiffre4h
                    End If
                    calcul_vert_clair.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul_vert_clair.chiffre5.Text = chiffre4h
                        calcul_vert_clair.chiffre6.Text = chiffre1b
                    Else
                        calcul_vert_clair.chiffre5.Text = chiffre1b
                        calcul_vert_clair.chiffre6.Text = chiffre4h
                    End If
                    calcul_vert_clair.signe3.Text = ":"
                End If
            End If

            ' A row without a partner neighbour is filled with "/" and its answer box is disabled,
            ' so only the first row always needs an answer.
            If trd1 = 0 Then
                calcul_vert_clair.chiffre3.Text = "/"
                calcul_vert_clair.chiffre4.Text = "/"
                calcul_vert_clair.resultat2.Text = "/"
                calcul_vert_clair.resultat2.Enabled = False
            End If
            ' The same blanking applies to the bottom row, with resultat3 disabled, when no bottom
            ' neighbour was found.
            If trh1 = 0 Then
                calcul_vert_clair.chiffre5.Text = "/"
                calcul_vert_clair.chiffre6.Text = "/"
                calcul_vert_clair.resultat3.Text = "/"
                calcul_vert_clair.resultat3.Enabled = False
            End If
            ' The total box stays usable only when at least one of the right or bottom rows
            ' exists. With only the first row, it is disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul_vert_clair.total.Text = "/"
                calcul_vert_clair.total.Enabled = False
            End If


            '----affiche les chiffres à multiplier s'il y a chiffres multiple proposé 
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, the m labels of every used row receive nombrechiffre
                ' followed by " x". The labels of unused rows are left untouched.
                calcul_vert_clair.m1.Text = nombrechiffre & " x"
                calcul_vert_clair.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calcul_vert_clair.m3.Text = nombrechiffre & " x"
                    calcul_vert_clair.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calcul_vert_clair.m5.Text = nombrechiffre & " x"
                    calcul_vert_clair.m6.Text = nombrechiffre & " x"

                End If

            End If
        End If
        '###########################################################################
        '############ calcul et positionnement du triangle bleu clair ##############
        '###########################################################################
        '############## si l'utilisateur ne veut pas un calcul vert ################
        '###########################################################################
        If trg1 = 0 Then

            'positionnement dans le sens horaire en commençant par le haut
            For a = 1 To 61
                ' This second anchoring is reached only when the first set no trg1. It uses the
                ' same scan, but the tile goes 30 pixels to the left of the candidate.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The candidate's g edge is tested here, accepting codes 2 and 4,
                                ' and its number is stored in chiffre2g.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The window is 10 pixels around Left minus 30. With a candidate
                                ' at Left 100 and Top 200, a drop at Left 62 and Top 195 gives
                                ' offsets of -8 and -5 and snaps to Left 70, Top 200.
                                If ((triangle56_5.Top - ctrl.Top) <= 10) And ((triangle56_5.Top - ctrl.Top) >= -10) And ((triangle56_5.Left - (ctrl.Left - 30)) <= 10) And ((triangle56_5.Left - (ctrl.Left - 30)) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        'bloque le triangle posé
                                        triangle56_5.Top = ctrl.Top
                                        ' Snapping to exactly the candidate's Left minus 30 and
                                        ' its Top lets the following exact-offset searches line
                                        ' up.
                                        triangle56_5.Left = (ctrl.Left - 30)
                                        triangle56_5.Enabled = False

                                        trg2 = 1
                                        ' gauche is set to 1 only here, and nothing in this
                                        ' handler reads it.
                                        gauche = 1
                                    Else
                                        'renvoi du triangle 56_5 au sac de depart
                                        triangle56_5.Top = triangle56_2.Top
                                        triangle56_5.Left = triangle56_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next

            Next
            'calculs des triangles a droite
            If trg2 = 1 Then
                ' The partner search looks 30 pixels to the left of the snapped tile. It reads the
                ' neighbour's d edge into chiffre3d, accepting codes 3 and 4.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' The match must be exact: a tile snapped at Left 70 and Top
                                    ' 200 pairs only with a locked triangle at Left 40 and Top
                                    ' 200.
                                    If (triangle56_5.Left - 30) = ctrl2.Left And triangle56_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle56_5.Top = triangle56_2.Top
                                            triangle56_5.Left = triangle56_2.Left
                                            triangle56_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'calculs des triangles en bas
            If trg2 = 1 Then
                ' The bottom partner uses the same rule as in the first anchoring: 53 pixels
                ' lower, same Left, any code from 1 to 4, with the number stored in chiffre4h.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If (triangle56_5.Top + 53) = ctrl3.Top And triangle56_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle56_5.Top = triangle56_2.Top
                                            triangle56_5.Left = triangle56_2.Left
                                            triangle56_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This is the same overlap check against locked odd-suffix triangles as above, now for
            ' the left-side position.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle56_5.Top = ctrl4.Top And triangle56_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle56_5" Then
                                    triangle56_5.Enabled = True
                                    triangle56_5.Top = triangle56_2.Top
                                    triangle56_5.Left = triangle56_2.Left
                                    triangle56_5.Enabled = True
                                    Exit Sub

                                End If
                            End If

                        End If
                    Next

                Next

            Next

            '###########################################################################
            '############ calcul et positionnement du triangle bleu clair ##############
            '###########################################################################
            '############## si l'utilisateur ne veut pas un calcul vert ################
            '###########################################################################
            If trg2 = 1 Then
                ' The form for the left-side anchoring pairs chiffre2g with chiffre1d in the first
                ' row and chiffre3d with chiffre1g in the second. This mirrors the first
                ' anchoring.
                Dim calcul_bleu_clair As calculseul
                calcul_bleu_clair = New calculseul
                calcul_bleu_clair.Show()
                '----calcul pour ligne du haut
                If operation = 1 Then
                    ' With operation 1, chiffre2g 6 and chiffre1d 2, the first row reads 6 + 2.
                    calcul_bleu_clair.chiffre1.Text = chiffre2g
                    calcul_bleu_clair.chiffre2.Text = chiffre1d
                    calcul_bleu_clair.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul_bleu_clair.chiffre1.Text = chiffre2g
                        calcul_bleu_clair.chiffre2.Text = chiffre1d
                    Else
                        calcul_bleu_clair.chiffre1.Text = chiffre1d
                        calcul_bleu_clair.chiffre2.Text = chiffre2g
                    End If
                    calcul_bleu_clair.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_bleu_clair.chiffre1.Text = chiffre2g
                        calcul_bleu_clair.chiffre2.Text = chiffre1d
                    Else
                        calcul_bleu_clair.chiffre1.Text = chiffre1d
                        calcul_bleu_clair.chiffre2.Text = chiffre2g
                    End If

                    calcul_bleu_clair.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul_bleu_clair.chiffre1.Text = chiffre2g
                        calcul_bleu_clair.chiffre2.Text = chiffre1d
                    Else
                        calcul_bleu_clair.chiffre1.Text = chiffre1d
                        calcul_bleu_clair.chiffre2.Text = chiffre2g
                    End If
                    calcul_bleu_clair.signe1.Text = ":"
                End If
                '-----calcul triangle à droite
                If trd2 = 1 Then
                    ' The second row is filled only when trd2 is set; otherwise the "/" block
                    ' below blanks it.
                    If operation = 1 Then
                        calcul_bleu_clair.chiffre3.Text = chiffre3d
                        calcul_bleu_clair.chiffre4.Text = chiffre1g
                        calcul_bleu_clair.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_bleu_clair.chiffre3.Text = chiffre3d
                            calcul_bleu_clair.chiffre4.Text = chiffre1g
                        Else
                            calcul_bleu_clair.chiffre3.Text = chiffre1g
                            calcul_bleu_clair.chiffre4.Text = chiffre3d
                        End If
                        calcul_bleu_clair.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_bleu_clair.chiffre3.Text = chiffre3d
                            calcul_bleu_clair.chiffre4.Text = chiffre1g
                        Else
                            calcul_bleu_clair.chiffre3.Text = chiffre1g
                            calcul_bleu_clair.chiffre4.Text = chiffre3d
                        End If

                        calcul_bleu_clair.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_bleu_clair.chiffre3.Text = chiffre3d
                            calcul_bleu_clair.chiffre4.Text = chiffre1g
                        Else
                            calcul_bleu_clair.chiffre3.Text = chiffre1g
                            calcul_bleu_clair.chiffre4.Text = chiffre3d
                        End If
                        calcul_bleu_clair.signe2.Text = ":"
                    End If
                End If
                '----calcul triangle en bas
                If trh2 = 1 Then
                    ' The third row again pairs chiffre4h with chiffre1b, filled here only when
                    ' trh2 is set.
                    If operation = 1 Then
                        calcul_bleu_clair.chiffre5.Text = chiffre4h
                        calcul_bleu_clair.chiffre6.Text = chiffre1b
                        calcul_bleu_clair.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul_bleu_clair.chiffre5.Text = chiffre4h
                            calcul_bleu_clair.chiffre6.Text = chiffre1b
                        Else
                            calcul_bleu_clair.chiffre5.Text = chiffre1b
                            calcul_bleu_clair.chiffre6.Text = chiffre4h
                        End If
                        calcul_bleu_clair.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_bleu_clair.chiffre5.Text = chiffre4h
                            calcul_bleu_clair.chiffre6.Text = chiffre1b
                        Else
                            calcul_bleu_clair.chiffre5.Text = chiffre1b
                            calcul_bleu_clair.chiffre6.Text = chiffre4h
                        End If
                        calcul_bleu_clair.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul_bleu_clair.chiffre5.Text = chiffre4h
                            calcul_bleu_clair.chiffre6.Text = chiffre1b
                        Else
                            calcul_bleu_clair.chiffre5.Text = chiffre1b
                            calcul_bleu_clair.chiffre6.Text = chiffre4h
                        End If
                        calcul_bleu_clair.signe3.Text = ":"
                    End If
                End If

                ' The blanking rules are the same as for the first form, driven by trd2 and trh2.
                If trd2 = 0 Then
                    calcul_bleu_clair.chiffre3.Text = "/"
                    calcul_bleu_clair.chiffre4.Text = "/"
                    calcul_bleu_clair.resultat2.Text = "/"
                    calcul_bleu_clair.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul_bleu_clair.chiffre5.Text = "/"
                    calcul_bleu_clair.chiffre6.Text = "/"
                    calcul_bleu_clair.resultat3.Text = "/"
                    calcul_bleu_clair.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul_bleu_clair.total.Text = "/"
                    calcul_bleu_clair.total.Enabled = False
                End If


                '----affiche les chiffres à multiplier s'il y a chiffres multiple proposé 
                If chiffremultiple = 1 Then
                    ' The multiplier labels follow the same rule as before and are limited to rows
                    ' whose partner was found.
                    calcul_bleu_clair.m1.Text = nombrechiffre & " x"
                    calcul_bleu_clair.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calcul_bleu_clair.m3.Text = nombrechiffre & " x"
                        calcul_bleu_clair.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calcul_bleu_clair.m5.Text = nombrechiffre & " x"
                        calcul_bleu_clair.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If
        End If

        '###########################################################################
        '########## calcul et positionnement du triangle bleu mauve ################
        '###########################################################################
        '######## si l'utilisateur ne veut pas de triangle a gauche ################
        '###########################################################################
        If trg1 = 0 And trg2 = 0 Then

            'positionnement dans le sens horaire en commençant par le haut
            For a = 1 To 61
                ' This third anchoring is tried only when neither side anchoring succeeded. The
                ' tile is placed 53 pixels above a locked even-suffix candidate, sharing its Left.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The candidate's h edge is tested, and any code from 1 to 4 is
                                ' accepted. An in-range candidate therefore refuses the tile only
                                ' when its code is outside that range.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The window is centred on the candidate's Top minus 53. A
                                ' candidate at Top 300 and Left 100 with a drop at Top 250 and
                                ' Left 104 gives 250 - 300 + 53 = 3 and 4, so the tile snaps to
                                ' Top 247, Left 100.
                                If ((triangle56_5.Top - ctrl.Top + 53) <= 10) And ((triangle56_5.Top - ctrl.Top + 53) >= -10) And ((triangle56_5.Left - ctrl.Left) <= 10) And ((triangle56_5.Left - ctrl.Left) >= -10) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        ' The candidate's number goes into chiffre2h, which is
                                        ' paired with chiffre1b in the first row.
                                        chiffre2h = chiffreh
                                        'bloque le triangle posé
                                        triangle56_5.Top = ctrl.Top - 53
                                        triangle56_5.Left = ctrl.Left
                                        triangle56_5.Enabled = False

                                        ' trg3 gates the two partner searches, the calculation
                                        ' form and the counter below.
                                        trg3 = 1

                                    Else
                                        'renvoi du triangle 56_5 au sac de depart
                                        triangle56_5.Top = triangle56_2.Top
                                        triangle56_5.Left = triangle56_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next

            Next
            'calculs des triangles a droite
            If trg3 = 1 Then
                ' This search looks 30 pixels to the left of the raised tile at the same Top. It
                ' reads the d edge into chiffre3d, accepting codes 3 and 4.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle56_5.Left - 30) = ctrl2.Left And triangle56_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle56_5.Top = triangle56_2.Top
                                            triangle56_5.Left = triangle56_2.Left
                                            triangle56_5.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'calculs des triangles en bas
            If trg3 = 1 Then
                ' This search looks 30 pixels to the right, reads the g edge into chiffre3g and
                ' also sets trd3. trh3 is never set in this block, so the third row of this form
                ' is always blanked.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    ' The match must be exact: a tile at Left 100 pairs only with
                                    ' a locked triangle at Left 130 and the same Top.
                                    If (triangle56_5.Left + 30) = ctrl3.Left And triangle56_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle56_5.Top = triangle56_2.Top
                                            triangle56_5.Left = triangle56_2.Left
                                            triangle56_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This overlap check for the raised position is identical to the other two.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle56_5.Top = ctrl4.Top And triangle56_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle56_5" Then
                                    triangle56_5.Enabled = True
                                    triangle56_5.Top = triangle56_2.Top
                                    triangle56_5.Left = triangle56_2.Left
                                    triangle56_5.Enabled = True
                                    Exit Sub

                                End If
                            End If

                        End If
                    Next

                Next

            Next

            '###########################################################################
            '############ calcul et positionnement du triangle mauve ###################
            '###########################################################################
            '######## si l'utilisateur ne veut pas de triangle a gauche ################
            '###########################################################################
            If trg3 = 1 Then
                ' The form for the third anchoring pairs chiffre2h with chiffre1b in the first row
                ' and chiffre3d with chiffre1g in the second.
                Dim calcul_bleu_mauve As calculseul
                calcul_bleu_mauve = New calculseul
                calcul_bleu_mauve.Show()
                '----calcul pour ligne du haut
                If operation = 1 Then
                    calcul_bleu_mauve.chiffre1.Text = chiffre2h
                    calcul_bleu_mauve.chiffre2.Text = chiffre1b
                    calcul_bleu_mauve.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With operation 2, chiffre2h 2 and chiffre1b 3, the first row becomes 3 - 2
                    ' because the larger value goes first.
                    If chiffre2h > chiffre1b Then
                        calcul_bleu_mauve.chiffre1.Text = chiffre2h
                        calcul_bleu_mauve.chiffre2.Text = chiffre1b
                    Else
                        calcul_bleu_mauve.chiffre1.Text = chiffre1b
                        calcul_bleu_mauve.chiffre2.Text = chiffre2h
                    End If
                    calcul_bleu_mauve.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_bleu_mauve.chiffre1.Text = chiffre2h
                        calcul_bleu_mauve.chiffre2.Text = chiffre1b
                    Else
                        calcul_bleu_mauve.chiffre1.Text = chiffre1b
                        calcul_bleu_mauve.chiffre2.Text = chiffre2h
                    End If

                    calcul_bleu_mauve.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul_bleu_mauve.chiffre1.Text = chiffre2h
                        calcul_bleu_mauve.chiffre2.Text = chiffre1b
                    Else
                        calcul_bleu_mauve.chiffre1.Text = chiffre1b
                        calcul_bleu_mauve.chiffre2.Text = chiffre2h
                    End If
                    calcul_bleu_mauve.signe1.Text = ":"
                End If
                '-----calcul triangle à droite
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul_bleu_mauve.chiffre3.Text = chiffre3d
                        calcul_bleu_mauve.chiffre4.Text = chiffre1g
                        calcul_bleu_mauve.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_bleu_mauve.chiffre3.Text = chiffre3d
                            calcul_bleu_mauve.chiffre4.Text = chiffre1g
                        Else
                            calcul_bleu_mauve.chiffre3.Text = chiffre1g
                            calcul_bleu_mauve.chiffre4.Text = chiffre3d
                        End If
                        calcul_bleu_mauve.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_bleu_mauve.chiffre3.Text = chiffre3d
                            calcul_bleu_mauve.chiffre4.Text = chiffre1g
                        Else
                            calcul_bleu_mauve.chiffre3.Text = chiffre1g
                            calcul_bleu_mauve.chiffre4.Text = chiffre3d
                        End If

                        calcul_bleu_mauve.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_bleu_mauve.chiffre3.Text = chiffre3d
                            calcul_bleu_mauve.chiffre4.Text = chiffre1g
                        Else
                            calcul_bleu_mauve.chiffre3.Text = chiffre1g
                            calcul_bleu_mauve.chiffre4.Text = chiffre3d
                        End If
                        calcul_bleu_mauve.signe2.Text = ":"
                    End If
                End If
                '----calcul triangle en bas
                If trh3 = 1 Then
                    ' This third-row code mirrors the other forms but runs only when trh3 is 1.
                    If operation = 1 Then
                        calcul_bleu_mauve.chiffre5.Text = chiffre4h
                        calcul_bleu_mauve.chiffre6.Text = chiffre1b
                        calcul_bleu_mauve.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul_bleu_mauve.chiffre5.Text = chiffre4h
                            calcul_bleu_mauve.chiffre6.Text = chiffre1b
                        Else
                            calcul_bleu_mauve.chiffre5.Text = chiffre1b
                            calcul_bleu_mauve.chiffre6.Text = chiffre4h
                        End If
                        calcul_bleu_mauve.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_bleu_mauve.chiffre5.Text = chiffre4h
                            calcul_bleu_mauve.chiffre6.Text = chiffre1b
                        Else
                            calcul_bleu_mauve.chiffre5.Text = chiffre1b
                            calcul_bleu_mauve.chiffre6.Text = chiffre4h
                        End If
                        calcul_bleu_mauve.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul_bleu_mauve.chiffre5.Text = chiffre4h
                            calcul_bleu_mauve.chiffre6.Text = chiffre1b
                        Else
                            calcul_bleu_mauve.chiffre5.Text = chiffre1b
                            calcul_bleu_mauve.chiffre6.Text = chiffre4h
                        End If
                        calcul_bleu_mauve.signe3.Text = ":"
                    End If
                End If

                ' Blanking follows trd3 and trh3 in the same way as for the other forms.
                If trd3 = 0 Then
                    calcul_bleu_mauve.chiffre3.Text = "/"
                    calcul_bleu_mauve.chiffre4.Text = "/"
                    calcul_bleu_mauve.resultat2.Text = "/"
                    calcul_bleu_mauve.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul_bleu_mauve.chiffre5.Text = "/"
                    calcul_bleu_mauve.chiffre6.Text = "/"
                    calcul_bleu_mauve.resultat3.Text = "/"
                    calcul_bleu_mauve.resultat3.Enabled = False
                End If
                ' The total is disabled only when neither the second nor the third row has a
                ' partner.
                If trd3 = 0 And trh3 = 0 Then
                    calcul_bleu_mauve.total.Text = "/"
                    calcul_bleu_mauve.total.Enabled = False
                End If


                '----affiche les chiffres à multiplier s'il y a chiffres multiple proposé 
                If chiffremultiple = 1 Then
                    calcul_bleu_mauve.m1.Text = nombrechiffre & " x"
                    calcul_bleu_mauve.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calcul_bleu_mauve.m3.Text = nombrechiffre & " x"
                        calcul_bleu_mauve.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calcul_bleu_mauve.m5.Text = nombrechiffre & " x"
                        calcul_bleu_mauve.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If
        End If

        '###########################################################################
        '################ Ajout du compteur de Triangle ############################
        '###########################################################################
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' A tile locked by any of the three anchorings increments compteurtriangle once, since
            ' rejected drops have already left the handler.
            compteurtriangle = compteurtriangle + 1
            ' compteurtriangle is a field, so the count shown accumulates across drops.
            compteur.Text = compteurtriangle
        End If

        '###########################################################################
        '############ renvoi le triangle au sac s'il ne peut pas être posé ############
        '###########################################################################
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' This is reached only when no anchoring succeeded and nothing exited earlier. The
            ' tile goes back to triangle56_2's position, and its Enabled state is not touched
            ' here.
            triangle56_5.Top = triangle56_2.Top
            triangle56_5.Left = triangle56_2.Left
        End If



    End Sub
End Class
