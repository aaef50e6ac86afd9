' Handles the end of a drag of the tile triangle10_5 on Panel1. It snaps the tile beside or above
' a disabled tile whose couleur value accepts that side, then checks the tile's other edges
' against more disabled tiles and opens a calculseul window with one arithmetic pair per matched
' edge. Placement is tried in a fixed order: right of a candidate, then left of one, then above
' one, and each attempt runs only if the earlier ones set no flag. A rejected edge, or an overlap
' with a disabled odd-suffixed tile, sends the tile back to triangle10_2's position and leaves the
' handler. The trg, trd and trh flags, the chiffre values and couleur are class-level state shared
' with couleur_triangle and chiffrage, which receive their key through couleur1 or chiffre.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when the mouse button is released after a drag. A right click only swaps visibility.
    ''' Otherwise the handler ends with the tile either snapped and disabled, or moved back to
    ''' triangle10_2's position.
    ''' </summary>
    Private Sub triangle10_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle10_5.MouseUpEvent
        ' triangle arrière gauche
        ' =======================

        If e.button = 2 Then ' clic droit
            ' A right click swaps this tile for triangle10_6 on screen. The handler leaves here, so
            ' the placement checks below do not run for triangle10_5.
            triangle10_5.Visible = False
            triangle10_6.Visible = True
            ' BringToFront puts triangle10_6 above any overlapping controls in the panel's
            ' z-order, so it is not hidden behind another tile.
            triangle10_6.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then ' clic gauche de la souris
            ' A left click ends the drag. The placement checks below run for any button but the
            ' right one.
            _mouseDown = False
        End If

        'remise compteur a zero car pas de mvts
        trg1 = 0
        ' Each of these flags records a pair found during this drop only. They are cleared before
        ' any scan so that values left from an earlier drop cannot open rows in the calculation
        ' window. trg records the snap itself, trd a side neighbour and trh a neighbour below.
        trd1 = 0
        trh1 = 0

        ' Set 2 belongs to the left-of-candidate attempt, which runs only when set 1 stayed at 0.
        trg2 = 0
        trd2 = 0
        trh2 = 0

        ' Set 3 belongs to the above-candidate attempt, which runs only when neither side snap
        ' happened.
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' remise a "7-2-3" si il n'y a pas de mvt
        chiffre1g = 7
        ' These are the tile's own values, and every pair built below uses one of them. chiffre1g
        ' is paired with a neighbour's d value, chiffre1d with a g value, and chiffre1b with an h
        ' value. They are reassigned on every drop, so changes made to them elsewhere do not carry
        ' over.
        chiffre1d = 2
        chiffre1b = 3

        'On parcourt tous les contrôles du formulaire
        For a = 1 To 61
            ' Only even suffixes 2, 4 and 6 are snap candidates. That gives 61 × 3 = 183 names,
            ' each compared against every control in Panel1. A name with no matching control is
            ' skipped without error.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Only Panel1's own controls are searched, so tiles outside that panel are never
                ' candidates.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate must be disabled and must have its Top more than one tile
                        ' height above socle1's Top. For example, with socle1.Top at 500 and a
                        ' height of 53, a candidate at Top 440 qualifies and one at Top 450 does
                        ' not.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'si la case est marron
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle10_4" gives the key "coul10_4d". The length of 12 is simply
                            ' enough for any suffix. The d ending goes with placing the tile on
                            ' the candidate's right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is read straight after this call, so couleur_triangle has to
                            ' leave it set for the key in couleur1 before the side test.
                            couleur_triangle()

                            ' droite
                            If triangle10_5.Top - ctrl.Top <= 10 And triangle10_5.Top - ctrl.Top >= -10 And triangle10_5.Left - (ctrl.Left + 30) <= 10 And triangle10_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' This side accepts only couleur 3 or 4. The value 4 is accepted
                                ' by all three side tests: 3 or 4 here, 1 or 4 for left, and 2 or
                                ' 4 for the tile below.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage gets its key through chiffre and its result is
                                    ' read from chiffred. Copying that result into chiffre2d keeps
                                    ' it for the first row of the window built further down.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is aligned using the same 30-pixel offset the
                                    ' tolerance test measured against, so the later exact-position
                                    ' checks can rely on whole offsets.
                                    triangle10_5.Top = ctrl.Top
                                    triangle10_5.Left = ctrl.Left + 30
                                    ' Disabling the tile gives it the same state the scans in this
                                    ' handler look for in neighbours. Later scans exclude it from
                                    ' matching itself by name.
                                    triangle10_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A candidate whose side value does not match rejects the
                                    ' drop. The tile returns to triangle10_2's position and the
                                    ' handler ends, so no window opens and the counter does not
                                    ' change.
                                    triangle10_5.Top = triangle10_2.Top
                                    triangle10_5.Left = triangle10_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the tile snapped, its right side is checked against any disabled tile exactly 30
        ' pixels further right at the same Top. Unlike the snap scan, this check has no tolerance
        ' and no socle1 filter, so only exact positions count.
        If trg1 = 1 Then
            'auto collision

            'On parcourt tous les contrôles du formulaire
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then 'si la case est marron
                                'triangle arrière droit
                                ' =======================
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' gauche
                                If triangle10_5.Left + 30 = ctrl2.Left And triangle10_5.Top = ctrl2.Top Then
                                    ' A right-hand neighbour must accept couleur 1 or 4. Any other
                                    ' value undoes the whole placement, including the snap above:
                                    ' the tile is sent back to triangle10_2's position and
                                    ' re-enabled.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the neighbour's number in the second
                                        ' row of the window, where it is paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle10_5.Top = triangle10_2.Top
                                        triangle10_5.Left = triangle10_2.Left
                                        triangle10_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Next the tile's bottom is checked. A disabled tile exactly 53 pixels lower, with the
        ' same Left, must accept couleur 2 or 4 on its h key. Example: a tile at Top 200, Left 130
        ' matches a neighbour at Top 253, Left 130.
        If trg1 = 1 Then
            'auto collision

            'On parcourt tous les contrôles du formulaire
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then 'si la case est marron
                                ' triangle arrière haut
                                ' ======================

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                ' haut
                                If triangle10_5.Top + 53 = ctrl3.Top And triangle10_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds the third row, where it is paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' A mismatched bottom neighbour cancels the snap in the
                                        ' same way as a mismatched side neighbour: the tile goes
                                        ' back and is re-enabled.
                                        triangle10_5.Top = triangle10_2.Top
                                        triangle10_5.Left = triangle10_2.Left
                                        triangle10_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Odd suffixes 1, 3 and 5 are never snap targets, but a disabled one at exactly the tile's
        ' current Top and Left counts as an overlap and sends the tile back. This check also runs
        ' when trg1 is 0, using the position where the tile was dropped. The name test stops the
        ' tile, which was just disabled, from matching itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then 'si la case est marron
                            'triangle arrière droit en collision avec le bon
                            If triangle10_5.Top = ctrl4.Top And triangle10_5.Left = ctrl4.Left And ctrl4.Name <> "triangle10_5" Then
                                ' Re-enabling the tile removes the placed state set by the snap,
                                ' so the scans no longer treat it as a neighbour.
                                triangle10_5.Enabled = True
                                triangle10_5.Top = triangle10_2.Top
                                triangle10_5.Left = triangle10_2.Left
                                triangle10_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Only a snap made by the first attempt opens this window. Because calcul is a new local
        ' instance, every such drop shows a separate calculseul, and its labels are filled after
        ' Show.
        If trg1 = 1 Then

            Dim calcul As New calculseul
            calcul.Show()

            'le sens des calculs
            ' operation=1 addition; operation=2 soustraction; operation=3 multiplication; operation=4 division.
            If operation = 1 Then '++++++++++++++++++++++++++++++ addition ++++++++++++++++++++++++++++++

                ' Addition keeps a fixed order: the candidate's chiffre2d first, then the tile's
                ' chiffre1g.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then ' ----------------------------- soustraction -----------------------------

                ' Subtraction puts the larger value first so the difference is not negative. With
                ' chiffre2d = 3 and chiffre1g = 7 the row reads 7 - 3. With equal values the Else
                ' branch runs, which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then '************************************ multiplication ************************

                ' Randomize reseeds Rnd from the system timer, and Rnd returns a value in [0, 1).
                ' So Int(2 * Rnd() + 1) is 1 or 2 with equal chance, and the factors are shown in
                ' a random order.
                Randomize()
                mul = Int((2 * Rnd()) + 1) ' entier aleatoire de 1 a 2
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then ' §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§ division

                ' Division orders the pair the same way as subtraction, larger value first. For
                ' example, 8 and 2 give 8 : 2 whichever one belongs to the tile.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"

            End If ' fin deuxieme ligne

            '##################################################################

            If trd1 = 1 Then

                ' The second row is filled only when a right-hand neighbour matched. It pairs
                ' chiffre3g with chiffre1d, using the same per-operation ordering rules as the
                ' first row.
                If operation = 1 Then

                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then

                    ' Example: with chiffre3g = 6 and chiffre1d = 2 the row reads 6 - 2. With
                    ' chiffre3g = 1 it reads 2 - 1.
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = "-"

                ElseIf operation = 3 Then ' multiplication 

                    ' Each row draws its own random order, so two multiplication rows in one
                    ' window can show their factors in different orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) ' entier aleatoire de 1 a 2
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = "x"

                ElseIf operation = 4 Then ' division 

                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = ":"

                End If

            End If 'fin 3 eme ligne



            '##################################################################

            If trh1 = 1 Then

                ' The third row is filled only when trh1 was set, and it pairs the lower tile's
                ' chiffre4h with chiffre1b.
                If operation = 1 Then '+++++++++++++++++++++++++++ addition

                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"

                ElseIf operation = 2 Then '--------------------- soustraction 

                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If

                    calcul.signe3.Text = "-"

                ElseIf operation = 3 Then ' ****************************** multiplication 

                    Randomize()
                    mul = Int((2 * Rnd()) + 1) ' entier aleatoire de 1 a 2
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If

                    calcul.signe3.Text = "x"

                ElseIf operation = 4 Then ' §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§ division

                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If

                    calcul.signe3.Text = ":"

                End If
            End If 'fin 4 eme ligne

            ' A row with no matched neighbour shows "/" in both numbers and in its result box, and
            ' that result box is disabled, so only the filled rows stay editable.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If

            ' When neither extra row exists, the total box is also marked "/" and disabled, since
            ' only the first row is left.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If


            ' With chiffremultiple = 1, the labels of each row present get a multiplier prefix;
            ' for example, nombrechiffre 3 gives "3 x". m1 and m2 belong to the first row, which
            ' always exists here. m3–m4 and m5–m6 follow the row flags.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If 'fin chiffre trg1



        ' The left-of-candidate attempt runs only when the first attempt snapped nothing. It
        ' repeats the first scan with the target spot 30 pixels left of the candidate and the g
        ' key, accepting couleur 1 or 4.
        If trg1 = 0 Then
            '1
            'On parcourt tous les contrôles du formulaire
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'si la case est marron
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                'gauche
                                If triangle10_5.Top - ctrl.Top <= 10 And triangle10_5.Top - ctrl.Top >= -10 And triangle10_5.Left - (ctrl.Left - 30) <= 10 And triangle10_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g holds the candidate's value for the first row
                                        ' of the left-snap window, where it is paired with
                                        ' chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle10_5.Top = ctrl.Top
                                        triangle10_5.Left = ctrl.Left - 30
                                        triangle10_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this left snap.
                                        gauche = 1
                                    Else
                                        triangle10_5.Top = triangle10_2.Top
                                        triangle10_5.Left = triangle10_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'auto collision
            If trg2 = 1 Then

                'On parcourt tous les contrôles du formulaire
                For c = 1 To 61
                    ' After a left snap the tile's left side is checked. A disabled tile exactly
                    ' 30 pixels further left at the same Top must accept couleur 3 or 4 on its d
                    ' key, which gives chiffre3d and trd2.
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then 'si la case est marron
                                    'triangle arrière droit
                                    ' =======================

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    ' droite
                                    If triangle10_5.Left - 30 = ctrl2.Left And triangle10_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A mismatched left-hand neighbour cancels the left
                                            ' snap: the tile is sent back and re-enabled.
                                            triangle10_5.Top = triangle10_2.Top
                                            triangle10_5.Left = triangle10_2.Left
                                            triangle10_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If 'auto collision

            ' The tile below is checked exactly as in the first attempt, 53 pixels down at the
            ' same Left, and this sets chiffre4h and trh2.
            If trg2 = 1 Then
                'On parcourt tous les contrôles du formulaire
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then 'si la case est marron
                                    ' triangle arrière haut
                                    ' ======================

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    ' haut
                                    If triangle10_5.Top + 53 = ctrl3.Top And triangle10_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle10_5.Top = triangle10_2.Top
                                            triangle10_5.Left = triangle10_2.Left
                                            triangle10_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap test as after the first attempt. It uses the tile's position after the
            ' left snap, or the dropped position if there was no snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then 'si la case est marron
                                'triangle arrière droit en collision avec le bon
                                If triangle10_5.Top = ctrl4.Top And triangle10_5.Left = ctrl4.Left And ctrl4.Name <> "triangle10_5" Then
                                    triangle10_5.Enabled = True
                                    triangle10_5.Top = triangle10_2.Top
                                    triangle10_5.Left = triangle10_2.Left
                                    triangle10_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The left-snap window pairs chiffre2g with chiffre1d in the first row and chiffre3d
            ' with chiffre1g in the second. The third row and the placeholder, total and
            ' multiplier rules follow the first window.
            If trg2 = 1 Then ' ===============================================================
                Dim calcul2 As New calculseul
                calcul2.Show()

                'le sens des calculs
                ' operation=1 addition; operation=2 soustraction; operation=3 multiplication; operation=4 division.
                If operation = 1 Then ' ############################### addition

                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then ' ~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~ soustraction

                    ' Example: chiffre2g = 5 and chiffre1d = 2 give 5 - 2. With chiffre2g = 1 the
                    ' Else branch gives 2 - 1.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = "-"

                ElseIf operation = 3 Then '############################################# multiplication

                    ' Reseeding before each draw means every multiplication row gets its own fresh
                    ' 1-or-2 choice of order.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) ' entier aleatoire de 1 a 2
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = "x"

                ElseIf operation = 4 Then ' §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§ division


                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = ":"

                End If ' fini 2 eme ligne

                '##############################################################################

                If trd2 = 1 Then

                    ' The second row is present only when trd2 was set by the left-hand neighbour
                    ' check.
                    If operation = 1 Then ' ################################################################ addition

                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then ' ~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~ soustraction

                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If

                        calcul2.signe2.Text = "-"

                    ElseIf operation = 3 Then '#################################################################### multiplication

                        Randomize()
                        mul = Int((2 * Rnd()) + 1) ' entier aleatoire de 1 a 2
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If

                        calcul2.signe2.Text = "x"

                    ElseIf operation = 4 Then ' §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§ division

                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If

                        calcul2.signe2.Text = ":"

                    End If
                End If 'fin 3 eme ligne

                '##############################################################################

                If trh2 = 1 Then

                    If operation = 1 Then ' #############################################################################  addition

                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then '-------------------------------------------------------------------------------- soustraction

                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If

                        calcul2.signe3.Text = "-"

                    ElseIf operation = 3 Then '************************************************************************ multiplication

                        Randomize()
                        mul = Int((2 * Rnd()) + 1) ' entier aleatoire de 1 a 2
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If

                        calcul2.signe3.Text = "x"

                    ElseIf operation = 4 Then ' §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§ division

                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If

                        calcul2.signe3.Text = ":"

                    End If
                End If 'fin 4 eme ligne

                ' Missing rows get the same "/" placeholders and disabled result boxes as in the
                ' first window.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                ' Multiplier labels are written only for the rows that exist in this window.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If  'fin du chiffre trg2
        End If

        ' The above-candidate attempt runs only when neither side snap happened. The target is 53
        ' pixels above the candidate at the same Left, found through the h key, and couleur must
        ' be 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            '2
            'On parcourt tous les contrôles du formulaire
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'si la case est marron
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                'haut
                                If triangle10_5.Top - ctrl.Top + 53 <= 10 And triangle10_5.Top - ctrl.Top + 53 >= -10 And triangle10_5.Left - ctrl.Left <= 10 And triangle10_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is the candidate's value for the first row of
                                        ' this window, where it is paired with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle10_5.Top = ctrl.Top - 53
                                        triangle10_5.Left = ctrl.Left
                                        triangle10_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A rejected candidate returns the tile to triangle10_2's
                                        ' position and ends the handler before any window or
                                        ' counter change.
                                        triangle10_5.Top = triangle10_2.Top
                                        triangle10_5.Left = triangle10_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After snapping above, both side neighbours are checked at exact 30-pixel offsets.
            ' The one on the left is read through its d key and must accept couleur 3 or 4. The
            ' one on the right, in the next scan, is read through its g key and must accept
            ' couleur 1 or 4. Either one sets trd3.
            If trg3 = 1 Then
                'On parcourt tous les contrôles du formulaire
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then 'si la case est marron
                                    'triangle arrière droit
                                    ' =======================

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    ' droite
                                    If triangle10_5.Left - 30 = ctrl2.Left And triangle10_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' A mismatched left-hand neighbour cancels the snap
                                            ' above: the tile goes back and is re-enabled.
                                            triangle10_5.Top = triangle10_2.Top
                                            triangle10_5.Left = triangle10_2.Left
                                            triangle10_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            If trg3 = 1 Then

                'On parcourt tous les contrôles du formulaire()
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then 'si la case est marron
                                    ' triangle arrière haut
                                    ' ======================

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    ' gauche
                                    If triangle10_5.Left + 30 = ctrl3.Left And triangle10_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle10_5.Top = triangle10_2.Top
                                            triangle10_5.Left = triangle10_2.Left
                                            triangle10_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap test is repeated for the position reached by the snap above, or the
            ' dropped position if there was no snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then 'si la case est marron
                                'triangle arrière droit en collision avec le bon
                                If triangle10_5.Top = ctrl4.Top And triangle10_5.Left = ctrl4.Left And ctrl4.Name <> "triangle10_5" Then
                                    triangle10_5.Enabled = True
                                    triangle10_5.Top = triangle10_2.Top
                                    triangle10_5.Left = triangle10_2.Left
                                    triangle10_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The window for the snap above pairs chiffre2h with chiffre1b in the first row and
            ' chiffre3d with chiffre1g in the second. It follows the same ordering, placeholder
            ' and multiplier rules as the other two windows.
            If trg3 = 1 Then

                Dim calcul3 As New calculseul
                calcul3.Show()

                'le sens des calculs
                ' operation=1 addition; operation=2 soustraction; operation=3 multiplication; operation=4 division.
                If operation = 1 Then '-------------------------------------------------------------------------------- addition

                    ' Example for addition: chiffre2h = 4 and chiffre1b = 3 give the row 4 + 3.
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then ' *********************************************************************** soustraction

                    ' Subtraction again puts the larger value first: chiffre2h = 2 and chiffre1b =
                    ' 3 give 3 - 2.
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If

                    calcul3.signe1.Text = "-"

                ElseIf operation = 3 Then ' §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§ multiplication


                    Randomize()
                    mul = Int((2 * Rnd()) + 1) ' entier aleatoire de 1 a 2
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If

                    calcul3.signe1.Text = "x"

                ElseIf operation = 4 Then ' #########################################################################  division

                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If

                    calcul3.signe1.Text = ":"

                End If ' fin deuxieme ligne

                '----------------------------------------------------------------------------
                If trd3 = 1 Then

                    ' The second row is filled only when trd3 was set by either side check.
                    If operation = 1 Then '++++++++++++++++++++++++++++++++++++++++++++ addition

                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"

                    ElseIf operation = 2 Then ' ############################################################################# soustraction

                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If

                        calcul3.signe2.Text = "-"

                    ElseIf operation = 3 Then ' §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§ multiplication

                        Randomize()
                        mul = Int((2 * Rnd()) + 1) ' entier aleatoire de 1 a 2
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If

                        calcul3.signe2.Text = "x"

                    ElseIf operation = 4 Then ' #########################################################################
                        ' division

                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If

                        calcul3.signe2.Text = ":"

                    End If
                End If 'fin 3 eme ligne

                '--------------------------------------------------------------------------------------------------
                If trh3 = 1 Then

                    If operation = 1 Then '#####################################################################################################################################################################addition

                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then ' *********************************************************************** soustraction

                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If

                        calcul3.signe3.Text = "-"

                    ElseIf operation = 3 Then ' §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§ multiplication

                        Randomize()
                        mul = Int((2 * Rnd()) + 1) ' entier aleatoire de 1 a 2
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If

                        calcul3.signe3.Text = "x"

                    ElseIf operation = 4 Then ' §§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§§ division

                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If

                        calcul3.signe3.Text = ":"

                    End If
                End If 'fin 4 eme ligne

                ' Rows with no match get "/" placeholders and a disabled result box, as in the
                ' other windows.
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

                ' As in the other windows, m1 and m2 are always prefixed, and the other multiplier
                ' labels follow the row flags.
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
            End If 'fin du chiffre trg3
        End If


        ' There is one counter step per successful drop. At most one of trg1, trg2 and trg3 can be
        ' 1, because each later attempt runs only while the earlier flags are 0.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' compteur shows the running total of placed tiles. The number is converted to text
            ' when it is assigned.
            compteur.Text = compteurtriangle

        End If
        ' A rejected match has already sent the tile back and left the handler, so this line
        ' covers drops that came near no candidate: the tile returns to triangle10_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then triangle10_5.Top = triangle10_2.Top : triangle10_5.Left = triangle10_2.Left
    End Sub

End Class
