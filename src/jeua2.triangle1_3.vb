' Handles the release of the draggable tile triangle1_3. It snaps the tile next to an already
' placed tile when the touching sides carry accepted colour codes, then opens a calculseul form
' with one arithmetic row per touching side pair. Placement is tried in a fixed order: to the
' right of an anchor tile, then to its left, then above it, and each attempt runs only if the
' earlier ones found no anchor. Each attempt scans the even-numbered tiles triangleN_2/4/6 for the
' anchor and for further neighbours. It sets couleur1 before calling couleur_triangle and chiffre
' before calling chiffrage to read side colours and numbers, then rejects a spot already taken by
' an odd-numbered tile. The flags, side numbers and compteurtriangle are non-local, so they carry
' each scan's outcome on to the form filling and the move counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets this tile's own side numbers and clears all match flags, then tries up to three snap
    ''' positions. The tile ends either fixed in place (Enabled = False, counter raised by one) or
    ''' back at triangle1_2's position with no form shown.
    ''' </summary>
    Private Sub triangle1_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle1_3.MouseUpEvent

        ' Button 2 hides this tile and shows triangle1_4 in its place. The code below does not run
        ' for this release.
        If e.button = 2 Then
            ' Leaving before the flags are reset means a button-2 release never places or counts
            ' anything. It only swaps which of the two tile controls is visible.
            triangle1_3.Visible = False
            triangle1_4.Visible = True
            ' BringToFront keeps the newly shown tile above any overlapping controls that share
            ' its parent, so it is not hidden behind placed tiles.
            triangle1_4.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. Any other button except 2 still runs all
        ' of the placement logic below without touching that flag.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not local, so values from an earlier drop would otherwise steer which
        ' attempt runs. In each group the first flag marks that an anchor was found and the second
        ' that a horizontal neighbour matched; trh1 and trh2 mark a matching neighbour 53 pixels
        ' below.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed numbers on this tile's left (g), right (d) and bottom (b) sides.
        ' Each one is paired with the number on the neighbouring side it touches when the
        ' calculseul rows are filled.
        chiffre1g = 3
        chiffre1d = 5
        chiffre1b = 6

        ' First attempt: place the tile to the right of an anchor. The names built are
        ' triangle1_2, triangle1_4, triangle1_6 up to triangle61_6, 183 names in all, and each is
        ' compared with every control in Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed tiles (disabled) can act as anchors, and only if their top
                        ' lies more than one triangle1_1 height above socle1's top.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives the key coul12_4d. That key names the anchor side
                            ' that faces the dropped tile's left side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, so the call is relied on to
                            ' refresh couleur for the key just placed in couleur1.
                            couleur_triangle()
                            ' The snap zone is ±10 pixels around the slot 30 pixels right of the
                            ' anchor. Example: an anchor at Left 100, Top 200 and a tile dropped
                            ' at Left 135, Top 195 give 135 - 130 = 5 and 195 - 200 = -5, both
                            ' inside the zone, so the tile snaps to Left 130, Top 200.
                            If triangle1_3.Top - ctrl.Top <= 10 And triangle1_3.Top - ctrl.Top >= -10 And triangle1_3.Left - (ctrl.Left + 30) <= 10 And triangle1_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side codes 1 and 4 are accepted. Code 4 is accepted on
                                ' every side this handler checks (d: 1/4, g: 3/4, h: 2/4), and any
                                ' other code sends the tile back.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with the key in chiffre, and its result
                                    ' is read from chiffred. The value kept in chiffre2d is later
                                    ' paired with this tile's left number, chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Moving the tile exactly onto the slot is what lets the
                                    ' neighbour and overlap scans below use exact equality instead
                                    ' of a tolerance.
                                    triangle1_3.Top = ctrl.Top
                                    triangle1_3.Left = ctrl.Left + 30 ' le triangle se positionne sur la case
                                    ' Disabling marks the tile as placed. Every scan here treats
                                    ' only disabled tiles as fixed, and the reject paths re-enable
                                    ' it.
                                    triangle1_3.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle1_3.Top = triangle1_2.Top ' si le point de référence est sur un emplacement différent de la case on remet le triangle en position init
                                    triangle1_3.Left = triangle1_2.Left
                                    ' Leaving here keeps all flags at 0, so no form opens and the
                                    ' counter does not change.
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second step of the first attempt: find a placed tile exactly 30 pixels further right at
        ' the same Top, which touches this tile's right side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g key of that neighbour names its left side, which faces
                                ' this tile's right number, chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle1_3.Left + 30 = ctrl2.Left And triangle1_3.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired with chiffre1d in the form's second
                                        ' row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle1_3.Top = triangle1_2.Top ' si le point de référence est sur un emplacement différent de la case on remet le triangle en position init
                                        triangle1_3.Left = triangle1_2.Left
                                        ' Re-enabling undoes the placement made by the snap, so
                                        ' the tile can be dragged again from triangle1_2's
                                        ' position.
                                        triangle1_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third step: find a placed tile exactly 53 pixels lower at the same Left. Its h side is
        ' paired with this tile's bottom number, chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle1_3.Top + 53 = ctrl3.Top And triangle1_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is written by this step and by the matching
                                        ' step of the second attempt, and rows three of all form
                                        ' fills read it.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle1_3.Top = triangle1_2.Top ' si le point de référence est sur un emplacement différent de la case on remet le triangle en position init
                                        triangle1_3.Left = triangle1_2.Left
                                        triangle1_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard: the odd-numbered tiles triangleN_1/3/5 are checked for one already placed
        ' at exactly this spot. It runs even when no anchor was found in the first attempt.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle1_3 is itself in the odd set, so the name test stops the
                            ' tile from matching its own position.
                            If triangle1_3.Top = ctrl4.Top And triangle1_3.Left = ctrl4.Left And ctrl4.Name <> "triangle1_3" Then
                                triangle1_3.Enabled = True
                                triangle1_3.Top = triangle1_2.Top ' si le point de référence est sur un emplacement différent de la case on remet le triangle en position init
                                triangle1_3.Left = triangle1_2.Left
                                triangle1_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Form filling is reached only after every reject path has passed. One calculseul is
        ' created and shown for this drop, and its labels are then filled row by row.
        If trg1 = 1 Then
            Dim calc As New calculseul
            calc.Show()
            ' Operation codes 1 to 4 give the signs "+", "-", "x" and ":". For any other value the
            ' first row's numbers and sign are left as the form created them.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first. With chiffre2d 2 and chiffre1g 3 the
                ' row reads 3 - 2.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. A draw of 0.7
                ' gives 2.4 and then 2, which puts the tile's own number first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For division the larger number is also put first, as the dividend.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If

            ' The second row is filled only when the neighbour on the right matched. Otherwise it
            ' is overwritten with "/" further down.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the lower neighbour's number with chiffre1b, and only when trh1
            ' was set.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4h
                    calc.chiffre6.Text = chiffre1b
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = ":"
                End If
            End If
            ' Rows without a matched pair are shown as "/" in both numbers and the result, with
            ' the result box disabled.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            ' When only the first row exists, the total is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the row labels get the nombrechiffre prefix; a
            ' nombrechiffre of 10 shows "10 x". Labels m1/m2 are always set, while m3–m6 are set
            ' only for rows whose pair exists.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, tried only if no right-side anchor was found: place the tile 30 pixels
        ' to the left of an anchor. The anchor filter is the same as in the first attempt.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the anchor's g side faces this tile's right number,
                                ' chiffre1d.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 200, Top 100 and a tile at Left 165,
                                ' Top 108 give 165 - 170 = -5 and 108 - 100 = 8, both inside ±10,
                                ' so the tile snaps to Left 170, Top 100.
                                If triangle1_3.Top - ctrl.Top <= 10 And triangle1_3.Top - ctrl.Top >= -10 And triangle1_3.Left - (ctrl.Left - 30) <= 10 And triangle1_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g becomes the first number of row one, paired
                                        ' with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle1_3.Top = ctrl.Top
                                        triangle1_3.Left = ctrl.Left - 30
                                        triangle1_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle1_3.Top = triangle1_2.Top ' si le point de référence est sur un emplacement différent de la case on remet le triangle en position init
                                        triangle1_3.Left = triangle1_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Find a placed tile exactly 30 pixels further left whose d side meets this tile's
            ' left number, chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle1_3.Left - 30 = ctrl2.Left And triangle1_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is paired with chiffre1g in row two of
                                            ' this attempt's form.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle1_3.Top = triangle1_2.Top ' si le point de référence est sur un emplacement différent de la case on remet le triangle en position init
                                            triangle1_3.Left = triangle1_2.Left
                                            triangle1_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The neighbour below is checked exactly as in the first attempt and is again paired
            ' with chiffre1b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle1_3.Top + 53 = ctrl3.Top And triangle1_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle1_3.Top = triangle1_2.Top ' si le point de référence est sur un emplacement différent de la case on remet le triangle en position init
                                            triangle1_3.Left = triangle1_2.Left
                                            triangle1_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard as before: a placed odd tile at exactly this spot sends the tile
            ' back and re-enables it.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_3.Top = ctrl4.Top And triangle1_3.Left = ctrl4.Left And ctrl4.Name <> "triangle1_3" Then
                                    triangle1_3.Enabled = True
                                    triangle1_3.Top = triangle1_2.Top ' si le point de référence est sur un emplacement différent de la case on remet le triangle en position init
                                    triangle1_3.Left = triangle1_2.Left
                                    triangle1_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Same form layout as the first attempt, but row one pairs the anchor's number
            ' chiffre2g with this tile's right number, chiffre1d.
            If trg2 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger of the two goes first for subtraction, so the difference shown is
                    ' never negative.
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The order of the two factors is drawn at random, one or two as explained in
                    ' the first attempt.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = ":"
                End If

                ' Row two uses the left neighbour's number, chiffre3d, against chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If
                ' Row three is identical to the first attempt's, driven by trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = ":"
                    End If
                End If
                ' Rows without a pair are blanked with "/" and their result boxes are disabled,
                ' the same as in the first attempt.
                If trd2 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Third attempt, only when neither horizontal snap happened: place the tile directly above
        ' an anchor, 53 pixels higher at the same Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: an anchor at Top 300, Left 120 and a tile at Top 250,
                                ' Left 125 give 250 - 300 + 53 = 3 and 125 - 120 = 5, both inside
                                ' ±10, so the tile moves to Top 247, Left 120.
                                If triangle1_3.Top - ctrl.Top + 53 <= 10 And triangle1_3.Top - ctrl.Top + 53 >= -10 And triangle1_3.Left - ctrl.Left <= 10 And triangle1_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The anchor's h number, kept in chiffre2h, is paired with
                                        ' this tile's bottom number, chiffre1b, in row one.
                                        chiffre2h = chiffreh
                                        triangle1_3.Top = ctrl.Top - 53
                                        triangle1_3.Left = ctrl.Left
                                        triangle1_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle1_3.Top = triangle1_2.Top ' si le point de référence est sur un emplacement différent de la case on remet le triangle en position init
                                        triangle1_3.Left = triangle1_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Find a placed tile exactly 30 pixels to the left on the same row. Its d side meets
            ' chiffre1g and fills chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle1_3.Left - 30 = ctrl2.Left And triangle1_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle1_3.Top = triangle1_2.Top ' si le point de référence est sur un emplacement différent de la case on remet le triangle en position init
                                            triangle1_3.Left = triangle1_2.Left
                                            triangle1_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A placed tile exactly 30 pixels to the right is checked on its g side. A match also
            ' sets trd3 and writes chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle1_3.Left + 30 = ctrl3.Left And triangle1_3.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle1_3.Top = triangle1_2.Top ' si le point de référence est sur un emplacement différent de la case on remet le triangle en position init
                                            triangle1_3.Left = triangle1_2.Left
                                            triangle1_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap guard for the raised position, with the same self-exclusion by name.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_3.Top = ctrl4.Top And triangle1_3.Left = ctrl4.Left And ctrl4.Name <> "triangle1_3" Then
                                    triangle1_3.Enabled = True
                                    triangle1_3.Top = triangle1_2.Top ' si le point de référence est sur un emplacement différent de la case on remet le triangle en position init
                                    triangle1_3.Left = triangle1_2.Left
                                    triangle1_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row one shows the anchor's number chiffre2h against chiffre1b, with the same
            ' ordering rules per operation as above.
            If trg3 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2h
                    calc.chiffre2.Text = chiffre1b
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If
                    calc.signe1.Text = ":"
                End If

                ' Row two reads chiffre3d and chiffre1g whenever trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If
                ' Row three is filled only when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows and, when both extra rows are missing, the total are blanked and
                ' disabled as in the other attempts.
                If trd3 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' No attempt found an anchor, so the tile returns to triangle1_2's position. It was never
        ' disabled, so it can still be dragged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle1_3.Top = triangle1_2.Top
            triangle1_3.Left = triangle1_2.Left
        End If
        ' Each drop that snapped to an anchor and passed every check raises the shared counter by
        ' one and shows it in compteur. Rejected drops leave early and never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
