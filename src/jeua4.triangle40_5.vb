' Handles the release of the draggable triangle piece triangle40_5 on Panel1: a right click swaps
' it for triangle40_6, while other releases try to snap it against a piece already placed. Three
' placement cases are tried in turn: 30 px right of a placed piece, 30 px left of one, or 53 px
' above one. Whichever snaps first sets trg1, trg2 or trg3 and then probes the piece's other sides
' for further placed neighbours. Each side is accepted only if couleur_triangle, fed a name
' through couleur1, leaves couleur at an allowed value, and chiffrage, fed a name through chiffre,
' yields that neighbour's digit. On success a calculseul form opens with one operation row per
' touching side and the placement counter goes up; any colour mismatch or overlap sends the piece
' back to triangle40_2's position and ends the handler early.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' The work runs in a fixed order: right-click swap, then the three placement cases, each with
    ''' its neighbour probes, overlap check and calcul form, then the counter update. Every
    ''' rejection uses Exit Sub, so the counter at the end is reached only by a release that either
    ''' snapped and passed every check or snapped nowhere.
    ''' </summary>
    Private Sub triangle40_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle40_5.MouseUpEvent


        ' Button 2 is the right button. The piece is swapped for triangle40_6, and the handler
        ' returns, so the snap logic below does not run for triangle40_5.
        If e.button = 2 Then

            ' Only one of the two variants is visible after the swap. BringToFront puts
            ' triangle40_6 above the other pieces in Panel1's z-order so it is not drawn under
            ' anything.
            triangle40_5.Visible = False
            triangle40_6.Visible = True
            triangle40_6.BringToFront()
            Exit Sub

        End If


        ' Only button 1 clears _mouseDown. Any other button value that is not 2 still falls
        ' through to the snap logic below, with _mouseDown left unchanged.
        If e.button = 1 Then
            _mouseDown = False     'le bouton gauche est relaché
        End If


        ' All nine flags are cleared on every release so results from an earlier drop never leak
        ' into this one. In each case N, trgN marks the snap itself, trdN marks a side neighbour,
        ' and trhN marks the neighbour below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed digits this piece carries: 7 for the g side and 8 for both the d and
        ' b sides. Each one becomes the second operand paired with a neighbour's digit in the
        ' calcul rows, for example chiffre2d against chiffre1g = 7.
        chiffre1g = 7
        chiffre1d = 8
        chiffre1b = 8

        ' Names are built as triangle1_2 up to triangle61_6, using only the even suffixes 2, 4 and
        ' 6. For each name, every control in Panel1 is compared against it, so the scan is the
        ' number of names times the panel's control count. The scan has no Exit For, so if a later
        ' control also matches, it is tested against the already snapped position.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only controls that are disabled, meaning pieces already placed, and
                        ' whose Top is above socle1.Top minus one triangle height can act as a
                        ' snap target. A piece resting lower than that line is ignored.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "12_4" and couleur1 becomes "coul12_4d".
                            ' couleur_triangle reads couleur1 and sets couleur, so couleur1 must
                            ' be assigned before every call.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' Snap tolerance is ±10 px inclusive on both axes around the point
                            ' (ctrl.Top, ctrl.Left + 30). Example: ctrl at Left 200 and Top 100,
                            ' with the piece dropped at Left 236 and Top 95, gives 236 - 230 = 6
                            ' and 95 - 100 = -5. Both offsets are in range, so the piece is moved
                            ' to Left 230, Top 100.
                            If triangle40_5.Top - ctrl.Top <= 10 And triangle40_5.Top - ctrl.Top >= -10 And (triangle40_5.Left - (ctrl.Left + 30)) <= 10 And (triangle40_5.Left - (ctrl.Left + 30)) >= -10 Then
                                ' The d side of the placed piece accepts couleur 3 or 4. Across
                                ' this handler, 4 is the one value accepted by all three side
                                ' tests (d: 3 or 4, g: 2 or 4, h: 1 or 4).
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre gets the same "coul…d" name as couleur1. chiffrage
                                    ' then sets chiffred, which is copied at once because the next
                                    ' chiffrage call would overwrite it.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters because the neighbour
                                    ' probes that follow use strict equality (+30 and +53), not
                                    ' the ±10 tolerance.
                                    triangle40_5.Top = ctrl.Top
                                    triangle40_5.Left = ctrl.Left + 30

                                    ' Disabling the piece is how it counts as placed: every scan
                                    ' in this handler, and the next drop of any other piece,
                                    ' recognises placed pieces by Enabled = False.
                                    triangle40_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour on the target side rejects the drop. The
                                    ' piece goes back to where triangle40_2 sits and the handler
                                    ' ends, so no calcul form opens and the counter does not move.
                                    triangle40_5.Top = triangle40_2.Top
                                    triangle40_5.Left = triangle40_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next

            Next

        Next
        'chiffre suivant à gauche du premier triangle
        If trg1 = 1 Then
            ' Right-neighbour probe: the only piece that counts is a placed one sitting exactly 30
            ' px to the right on the same Top, which is where the snap above would leave an
            ' adjacent piece. Unlike the first scan, there is no height filter against socle1
            ' here.
            For c = 1 To 61

                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g-side data of the right neighbour is read because its digit
                                ' is later paired with this piece's d digit, chiffre1d, in the
                                ' second calcul row.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If (triangle40_5.Left + 30 = ctrl2.Left And triangle40_5.Top = ctrl2.Top) Then

                                    If (couleur = 2 Or couleur = 4) Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                        chiffrage()

                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' The snap above had disabled the piece, so a rejection
                                        ' here must re-enable it as well as move it back.
                                        ' Otherwise it would stay flagged as placed at
                                        ' triangle40_2's position.
                                        triangle40_5.Top = triangle40_2.Top
                                        triangle40_5.Left = triangle40_2.Left
                                        triangle40_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next

                Next

            Next
        End If
        'CHIFFRE SUIVANT AU DESSUS du premier triangle gauche quand son chiffre est celui de gauche
        If trg1 = 1 Then
            ' Lower-neighbour probe: the vertical step between rows is 53 px, against 30 px
            ' horizontally, so only a placed piece at exactly Top + 53 with the same Left is
            ' tested. Its h data is paired with chiffre1b.
            For f = 1 To 61

                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If (triangle40_5.Top + 53 = ctrl3.Top And triangle40_5.Left = ctrl3.Left) Then
                                    If (couleur = 1 Or couleur = 4) Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"

                                        chiffrage()

                                        chiffre4h = chiffreh

                                        trh1 = 1

                                    Else
                                        triangle40_5.Top = triangle40_2.Top
                                        triangle40_5.Left = triangle40_2.Left
                                        triangle40_5.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        'chiffre suivant à droite
        For h = 1 To 61
            ' Overlap check over the odd-suffix names 1, 3 and 5. If any placed piece occupies
            ' exactly the same Top and Left, the drop is undone. This runs even when nothing
            ' snapped, so an unsnapped drop that lands exactly on a placed piece is also sent
            ' back.
            For i = 1 To 5 Step 2

                triangle4 = "triangle" + h.ToString + "_" + i.ToString

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' The name test is required because triangle40_5 itself matches the
                            ' pattern (h = 40, i = 5). After snapping it is disabled at its own
                            ' position, so without the exclusion every successful snap would
                            ' reject itself.
                            If triangle40_5.Top = ctrl4.Top And triangle40_5.Left = ctrl4.Left And (ctrl4.Name <> "triangle40_5") Then
                                triangle40_5.Enabled = True
                                triangle40_5.Top = triangle40_2.Top
                                triangle40_5.Left = triangle40_2.Left
                                triangle40_5.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If

                Next
            Next
        Next

        'CHIFFRE SUIVANT AUTRE TRIANGLE DE DROITE PUIS CALCUL

        If trg1 = 1 Then
            ' A new calculseul window is created for each accepted placement, and its labels are
            ' filled after Show.
            Dim calcul As calculseul = New calculseul
            calcul.Show()

            ' The first row always exists once trg1 is set. It pairs the left piece's d digit,
            ' chiffre2d, with this piece's g digit, 7.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first, so with chiffre2d = 3 the row reads 7 -
                ' 3. When the two values are equal, chiffre1g goes first, which gives the same
                ' result.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. Multiplication is commutative, so the coin flip only swaps which operand
                ' is shown first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction. With chiffre2d = 14 the
                ' row reads 14 : 7, not 7 : 14.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = ":"
            End If

            ' The second row comes from the right neighbour, pairing its g digit chiffre3g with
            ' chiffre1d = 8, and is filled only if that probe matched.
            If trd1 = 1 Then

                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = ":"
                End If

            End If

            ' The third row pairs the lower neighbour's h digit, chiffre4h, with chiffre1b = 8.
            If trh1 = 1 Then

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
                    mul = Int((2 * Rnd()) + 1)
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


            ' Rows with no neighbour show "/" in place of operands, and their result box is
            ' disabled so nothing can be entered for them.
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

            ' The total box is disabled only when the first row is the sole row present, since
            ' there is then nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label present gets the nombrechiffre prefix,
            ' for example "3 x" when nombrechiffre is 3. m1 and m2 are always set, while m3 to m6
            ' are set only for rows that exist.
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

        End If

        ' The second case is tried only when the first did not snap. Here the piece is placed 30
        ' px to the left of a placed piece and tested against that piece's g side.
        If trg1 = 0 Then 'triangle droit

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The target point is (ctrl.Top, ctrl.Left - 30) with the same ±10
                                ' px window. Example: ctrl at Left 200 makes the target Left 170,
                                ' so a drop at Left 163 (offset -7) snaps.
                                If (triangle40_5.Top - ctrl.Top <= 10 And triangle40_5.Top - ctrl.Top >= -10 And triangle40_5.Left - (ctrl.Left - 30) <= 10 And triangle40_5.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle40_5.Top = ctrl.Top
                                        triangle40_5.Left = ctrl.Left - 30

                                        triangle40_5.Enabled = False
                                        trg2 = 1

                                        ' gauche is set to 1 only in this case, never in the other
                                        ' two. It is a form-level value that this handler does not
                                        ' read.
                                        gauche = 1

                                    Else
                                        triangle40_5.Top = triangle40_2.Top
                                        triangle40_5.Left = triangle40_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next

            'CHIFFRE SUIVANT
            If trg2 = 1 Then
                ' Left-neighbour probe: a placed piece at exactly Left - 30 on the same Top is
                ' tested on its d side (couleur 3 or 4), and its digit chiffre3d is later paired
                ' with chiffre1g.
                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle40_5.Left - 30 = ctrl2.Left And triangle40_5.Top = ctrl2.Top) Then

                                        If (couleur = 3 Or couleur = 4) Then


                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle40_5.Top = triangle40_2.Top
                                            triangle40_5.Left = triangle40_2.Left
                                            triangle40_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next

                    Next

                Next
            End If

            ' This probe is the same as the lower-neighbour probe of the first case but sets trh2,
            ' so its digit still lands in chiffre4h.
            If trg2 = 1 Then
                'chiffre suivant ou precedent à droite
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If (triangle40_5.Top + 53 = ctrl3.Top And triangle40_5.Left = ctrl3.Left) Then

                                        If (couleur = 1 Or couleur = 4) Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"

                                            chiffrage()

                                            chiffre4h = chiffreh

                                            trh2 = 1


                                        Else
                                            triangle40_5.Top = triangle40_2.Top
                                            triangle40_5.Left = triangle40_2.Left
                                            triangle40_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'chiffre suivant à droite
            For h = 1 To 61
                ' This is the same overlap check as before and has the same reason for excluding
                ' triangle40_5 by name.
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle40_5.Top = ctrl4.Top And triangle40_5.Left = ctrl4.Left And (ctrl4.Name <> "triangle40_5") Then
                                    triangle40_5.Enabled = True
                                    triangle40_5.Top = triangle40_2.Top
                                    triangle40_5.Left = triangle40_2.Left
                                    triangle40_5.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next
                Next
            Next

            ' Rows for this case pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4h with chiffre1b. Each row follows the same operator and ordering rules as
            ' in the first case.
            If trg2 = 1 Then

                Dim calcul As calculseul = New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If

                If trd2 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)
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

                If trh2 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)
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

                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If


                End If

            End If

        End If

        ' The third case runs only when neither side case snapped. It places the piece 53 px above
        ' a placed piece, tested against that piece's h side.
        If trg1 = 0 And trg2 = 0 Then 'Triangle du haut

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()

                                ' Adding 53 makes the test piece.Top ≈ ctrl.Top - 53 within ±10.
                                ' Example: ctrl.Top 300 gives a target of 247, so a drop at Top
                                ' 250 gives 3 and snaps, while a drop at Top 260 gives 13 and does
                                ' not.
                                If (triangle40_5.Top - ctrl.Top + 53 <= 10 And triangle40_5.Top - ctrl.Top + 53 >= -10 And triangle40_5.Left - ctrl.Left <= 10 And triangle40_5.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The exact placement ctrl.Top - 53 mirrors the +53 step
                                        ' used by the lower-neighbour probes.
                                        triangle40_5.Top = ctrl.Top - 53
                                        triangle40_5.Left = ctrl.Left

                                        triangle40_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle40_5.Top = triangle40_2.Top
                                        triangle40_5.Left = triangle40_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
            ' chiffre suivant à gauche
            If trg3 = 1 Then
                ' Left-neighbour probe for the third case: a placed piece at exactly Left - 30 is
                ' checked on its d side and sets chiffre3d and trd3.
                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle40_5.Left - 30 = ctrl2.Left And triangle40_5.Top = ctrl2.Top) Then

                                        If (couleur = 3 Or couleur = 4) Then


                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1


                                        Else
                                            triangle40_5.Top = triangle40_2.Top
                                            triangle40_5.Left = triangle40_2.Left
                                            triangle40_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next

                    Next

                Next
            End If

            ' Right-neighbour probe for the third case: a placed piece at exactly Left + 30 is
            ' checked on its g side (couleur 2 or 4), and a mismatch rejects the drop like every
            ' other side check.
            If trg3 = 1 Then
                'chiffre suivant à droite
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If (triangle40_5.Left + 30 = ctrl3.Left And triangle40_5.Top = ctrl3.Top) Then

                                        If (couleur = 2 Or couleur = 4) Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                            chiffrage()

                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else
                                            triangle40_5.Top = triangle40_2.Top
                                            triangle40_5.Left = triangle40_2.Left
                                            triangle40_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap check, run again after the third case's probes.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle40_5.Top = ctrl4.Top And triangle40_5.Left = ctrl4.Left And (ctrl4.Name <> "triangle40_5") Then
                                    triangle40_5.Enabled = True
                                    triangle40_5.Top = triangle40_2.Top
                                    triangle40_5.Left = triangle40_2.Left
                                    triangle40_5.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next
                Next
            Next

            ' The first row pairs the lower piece's h digit, chiffre2h, with this piece's b digit,
            ' 8. The second row uses chiffre3d with chiffre1g when trd3 is 1.
            If trg3 = 1 Then

                Dim calcul As calculseul = New calculseul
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
                    mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' The third row is filled only when trh3 is 1. Otherwise it is blanked with "/"
                ' and disabled by the block below.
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
                        mul = Int((2 * Rnd()) + 1)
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

        ' Every rejection leaves through Exit Sub, so reaching this point with a case flag set
        ' means one accepted placement, and the counter rises by exactly one, for example from 4
        ' to 5 shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' Nothing snapped, so the piece returns to triangle40_2's position. Enabled is left as it
        ' is, since no snap disabled it on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle40_5.Top = triangle40_2.Top
            triangle40_5.Left = triangle40_2.Left
        End If

    End Sub

End Class
