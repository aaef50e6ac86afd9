' Handles the drop of one draggable triangle tile: a right-click swaps it for triangle47_4, while
' any other release tries to snap it against a tile already placed in Panel1. Three placement
' attempts run in order: beside a tile on its left, beside a tile on its right, then above a tile.
' Each later attempt runs only when the earlier ones did not snap. Each attempt reads digits from
' the touching edges through couleur_triangle and chiffrage, which share the couleur1, couleur,
' chiffre and chiffred/chiffreg/chiffreh fields with this handler, then fills a new calculseul
' form with up to three digit pairs joined by the sign that operation selects. Every rejection
' moves the tile back to triangle47_2's position and leaves early, so no exercise opens and the
' counter is untouched.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' This runs on every mouse release on triangle47_3, whatever the button, but the placement
    ''' checks below do not run after a right-click swap. A drop is either rejected, which sends the
    ''' tile back to triangle47_2's position, or accepted, which snaps the tile beside a placed
    ''' tile, opens a calculseul exercise and adds one to the tile count.
    ''' </summary>
    Private Sub triangle47_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle47_3.MouseUpEvent

        ' triangle47_4 is shown wherever it already sits, because its position is not set here,
        ' and this tile keeps its current position while hidden. The early exit means a swap never
        ' counts as a placement and never opens an exercise.
        If e.button = 2 Then
            triangle47_3.Visible = 0
            triangle47_4.Visible = 1
            triangle47_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; a release with any other button reaches the
        ' placement checks below with the flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Each attempt has three flags: 1 after snapping to the right of a tile, 2 after snapping
        ' to its left, 3 after snapping above it. For each, trg marks the anchor, trd a side
        ' neighbour and trh a tile below. All must start at 0 because later branches, the slash
        ' filling and the final counter test read them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this tile's own edge digits, each paired with the digit of a placed tile
        ' touching that edge: chiffre1g with a tile 30 pixels to its left, chiffre1d with one 30
        ' pixels to its right, and chiffre1b with one 53 pixels below.
        chiffre1g = 7
        chiffre1d = 2
        chiffre1b = 3

        'on recupere le chiffre de droite du triangle configuration calcul ou chiffre multiple
        For a = 1 To 61
            ' Only the even suffixes 2, 4 and 6 are scanned as anchors, so this tile (suffix 3)
            ' can never match itself. That is 183 candidate names, each compared against every
            ' control in Panel1.
            For b = 2 To 6 Step 2
                ' The name is rebuilt from the loop counters, so a tile takes part in snapping
                ' only if its name follows the triangle<number>_<suffix> pattern.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled tile counts as already placed. The Top test keeps only
                        ' anchors lying more than one triangle1_1 height above socle1's top, so
                        ' tiles lower than that never act as anchors.
                        If (ctrl.Enabled = 0) And (ctrl.Top < (socle1.Top - triangle1_1.Height)) Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives the key coul12_4d. couleur_triangle is called
                            ' with couleur1 set, and couleur is tested right after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            Call couleur_triangle()

                            ' The tile's top must be within 10 pixels of the anchor's top, and its
                            ' left within 10 pixels of the anchor's left plus 30. Example: an
                            ' anchor at Left 200, Top 100 and a tile dropped at Left 236, Top 95
                            ' give offsets 6 and -5, so the tile snaps to Left 230, Top 100.
                            If (triangle47_3.Top - ctrl.Top <= 10) And (triangle47_3.Top - ctrl.Top >= -10) And (triangle47_3.Left - (ctrl.Left + 30) <= 10) And (triangle47_3.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only couleur 1 or 4 lets a tile sit to the right of this anchor;
                                ' any other value rejects the whole drop.
                                If (couleur = 1) Or (couleur = 4) Then


                                    ' chiffrage works from the key in chiffre and leaves the
                                    ' anchor's digit in chiffred. It is copied into chiffre2d at
                                    ' once because later chiffrage calls reuse the shared result
                                    ' fields.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred

                                    ' The tile snaps exactly onto the grid. The later neighbour
                                    ' and overlap checks use exact equality, so they depend on
                                    ' this snap.
                                    triangle47_3.Top = ctrl.Top
                                    triangle47_3.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed. Every later rejection
                                    ' path in this branch sets Enabled back to 1.
                                    triangle47_3.Enabled = 0

                                    trg1 = 1

                                Else
                                    ' No earlier snap disabled the tile on this path, so only its
                                    ' position is reset before leaving.
                                    triangle47_3.Top = triangle47_2.Top
                                    triangle47_3.Left = triangle47_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' This search runs only after a right-side snap. The neighbour must sit exactly 30 pixels
        ' further right at the same top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor scan, no socle1 height limit applies to
                            ' neighbours.
                            If (ctrl2.Enabled = 0) Then

                                ' The neighbour's g key is looked up, because that tile touches
                                ' this tile's right digit chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                Call couleur_triangle()

                                If (triangle47_3.Left + 30 = ctrl2.Left) And (triangle47_3.Top = ctrl2.Top) Then

                                    ' Any couleur from 1 to 4 accepts this neighbour; any other
                                    ' value rejects the drop even though the anchor already
                                    ' matched.
                                    If (couleur = 1) Or (couleur = 2) Or (couleur = 3) Or (couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()

                                        ' chiffre3g becomes the first operand of the exercise's
                                        ' second row, and trd1 makes that row appear.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        ' The snap had disabled the tile, so a rejection here must
                                        ' re-enable it as well as move it back.
                                        triangle47_3.Top = triangle47_2.Top
                                        triangle47_3.Left = triangle47_2.Left
                                        triangle47_3.Enabled = 1
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This search looks for a placed tile exactly 53 pixels lower at the same left, read
        ' through its h key.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If (ctrl3.Enabled = 0) Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                Call couleur_triangle()

                                If (triangle47_3.Top + 53 = ctrl3.Top) And (triangle47_3.Left = ctrl3.Left) Then
                                    ' Only couleur 2 or 4 accepts a tile below. Its digit goes
                                    ' into chiffre4h, the operand of the third row.
                                    If (couleur = 2) Or (couleur = 4) Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle47_3.Top = triangle47_2.Top
                                        triangle47_3.Left = triangle47_2.Left
                                        triangle47_3.Enabled = 1
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '   Cas du calcul simple sans recouvrement
        For h = 1 To 61
            ' The overlap check covers the odd suffixes 1, 3 and 5, which include this tile
            ' itself, so its own name is excluded. Any other placed odd-suffix tile at exactly the
            ' same Top and Left rejects the drop before an exercise opens. It also runs when no
            ' right-side snap happened, using the unmoved drop position.
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If (ctrl4.Enabled = 0) Then

                            If (triangle47_3.Top = ctrl4.Top) And (triangle47_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle47_3") Then
                                ' The tile leaves movable and back at triangle47_2's position, so
                                ' the snap made above is undone.
                                triangle47_3.Enabled = 1
                                triangle47_3.Top = triangle47_2.Top
                                triangle47_3.Left = triangle47_2.Left
                                triangle47_3.Enabled = 1
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '---------------------------chiffre mobile passé a droite--------------------------------------------
        'On chiffre le triangle mobile
        'si trg = 1 alors le triangle a été modifier et donc on doit recuperer trois chiffres car c'est un cas de recouvrement
        If trg1 = 1 Then
            ' Each accepted placement creates and shows its own calculseul form. Timer2 is started
            ' and valide is set to 1 every time an exercise opens this way.
            Dim calcul1 As New calculseul()
            calcul1.Show()
            Timer2.Enabled = 1
            valide.Text = "1"
            'avec recouvrement sur les unités
            'etape1:reconnaissance du type d'opération

            'calcul des unités si les unités ont été changées
            If operation = 1 Then
                ' operation picks the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. For
                ' addition the anchor's digit comes first, followed by this tile's left digit.
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' Subtraction puts the larger digit first, so 4 and 7 become 7 - 4. When the
                    ' digits are equal, the else branch runs and this tile's digit is written
                    ' first.
                    If chiffre2d > chiffre1g Then
                        calcul1.chiffre1.Text = chiffre2d
                        calcul1.chiffre2.Text = chiffre1g
                    Else
                        calcul1.chiffre1.Text = chiffre1g
                        calcul1.chiffre2.Text = chiffre2d

                    End If
                    calcul1.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1),
                        ' so Int(2 * Rnd() + 1) is 1 or 2; a 1 puts the anchor's digit first and a
                        ' 2 puts this tile's digit first.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul1.chiffre1.Text = chiffre2d
                            calcul1.chiffre2.Text = chiffre1g
                        Else
                            calcul1.chiffre1.Text = chiffre1g
                            calcul1.chiffre2.Text = chiffre2d
                        End If

                        calcul1.signe1.Text = "x"

                    Else

                        ' Division uses the same larger-first rule as subtraction. If operation
                        ' holds any value other than 1 to 4, this row gets no operands and no
                        ' sign.
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                calcul1.chiffre1.Text = chiffre2d
                                calcul1.chiffre2.Text = chiffre1g
                            Else
                                calcul1.chiffre1.Text = chiffre1g
                                calcul1.chiffre2.Text = chiffre2d
                            End If
                            calcul1.signe1.Text = ":"
                        End If
                    End If

                End If
            End If

            'calcul des dizaines
            If trd1 = 1 Then
                ' The second row is filled only when a neighbour was found beyond this tile's
                ' right edge. It pairs that neighbour's chiffre3g with this tile's chiffre1d under
                ' the same sign rules.
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calcul1.chiffre3.Text = chiffre3g
                            calcul1.chiffre4.Text = chiffre1d
                        Else
                            calcul1.chiffre3.Text = chiffre1d
                            calcul1.chiffre4.Text = chiffre3g

                        End If
                        calcul1.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul1.chiffre3.Text = chiffre3g
                                calcul1.chiffre4.Text = chiffre1d
                            Else
                                calcul1.chiffre3.Text = chiffre1d
                                calcul1.chiffre4.Text = chiffre3g
                            End If

                            calcul1.signe2.Text = "x"
                        Else

                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calcul1.chiffre3.Text = chiffre3g
                                    calcul1.chiffre4.Text = chiffre1d
                                Else
                                    calcul1.chiffre3.Text = chiffre1d
                                    calcul1.chiffre4.Text = chiffre3g
                                End If
                                calcul1.signe2.Text = ":"
                            End If
                        End If

                    End If
                End If

            End If

            'calcul des centaines
            If trh1 = 1 Then
                ' The third row pairs the lower tile's chiffre4h with this tile's bottom digit
                ' chiffre1b.
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h

                        End If
                        calcul1.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul1.chiffre5.Text = chiffre4h
                                calcul1.chiffre6.Text = chiffre1b
                            Else
                                calcul1.chiffre5.Text = chiffre1b
                                calcul1.chiffre6.Text = chiffre4h
                            End If

                            calcul1.signe3.Text = "x"
                        Else

                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    calcul1.chiffre5.Text = chiffre4h
                                    calcul1.chiffre6.Text = chiffre1b
                                Else
                                    calcul1.chiffre5.Text = chiffre1b
                                    calcul1.chiffre6.Text = chiffre4h
                                End If
                                calcul1.signe3.Text = ":"
                            End If
                        End If

                    End If
                End If

            End If

            'dans le cas ou il ny a pas de recouvrement
            If trd1 = 0 Then
                ' A row without a neighbour shows / in both operands and in its result, and its
                ' result box is disabled so nothing can be typed there.
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = 0

            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = 0

            End If
            ' When only the first row exists, the total box is blanked with / and disabled as
            ' well.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = 0
            End If

            ' With chiffremultiple set to 1, each used operand label gets nombrechiffre followed
            ' by x. The m3/m4 and m5/m6 labels are written only for rows that exist.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        '----------------------------------------------- partie gauche -----------------------------------------------------------
        '------recuperation des chiffres de gauche et de droite du triangle configuration de calcul si le triangle mobile n'a pas été modifié
        If trg1 = 0 Then
            ' The left-side attempt runs only when no right-side snap happened. The anchor must
            ' lie about 30 pixels to the right of the tile, and its g key is read because it
            ' touches this tile's right digit.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = 0) And (ctrl.Top < (socle1.Top - triangle1_1.Height)) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                Call couleur_triangle()

                                ' Example: an anchor at Left 200, Top 100 and a tile at Left 165,
                                ' Top 108 give offsets -5 and 8, so the tile snaps to Left 170,
                                ' Top 100.
                                If (triangle47_3.Top - ctrl.Top <= 10) And (triangle47_3.Top - ctrl.Top >= -10) And (triangle47_3.Left - (ctrl.Left - 30) <= 10) And (triangle47_3.Left - (ctrl.Left - 30) >= -10) Then
                                    ' Any couleur from 1 to 4 accepts the anchor on this side.
                                    ' Inside the snap zone, any other value sends the tile back.
                                    If (couleur = 1) Or (couleur = 2) Or (couleur = 3) Or (couleur = 4) Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre2g holds the anchor's digit and becomes the first
                                        ' operand of calcul2's first row.
                                        chiffre2g = chiffreg

                                        triangle47_3.Top = ctrl.Top
                                        triangle47_3.Left = ctrl.Left - 30
                                        triangle47_3.Enabled = 0

                                        trg2 = 1

                                        ' gauche is set only on this path, recording a left-side
                                        ' placement. It is not reset at the start of this handler,
                                        ' so it keeps its value across later drops.
                                        gauche = 1

                                    Else
                                        triangle47_3.Top = triangle47_2.Top
                                        triangle47_3.Left = triangle47_2.Left
                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'dans la partie gauche,il y a du recouvrement
            'si trg = 1 alors le triangle mobile a été modifie donc on on doit recuperer 3 chiffres et il y a du recouvrement
            If trg2 = 1 Then
                ' After a left snap, a tile exactly 30 pixels further left, at the same top,
                ' supplies its d key digit for the second row.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If (ctrl2.Enabled = 0) Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    If (triangle47_3.Left - 30 = ctrl2.Left) And (triangle47_3.Top = ctrl2.Top) Then

                                        ' Only couleur 1 or 4 accepts this left neighbour, the
                                        ' same set used for every d key in this handler.
                                        If (couleur = 1) Or (couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle47_3.Top = triangle47_2.Top
                                            triangle47_3.Left = triangle47_2.Left
                                            triangle47_3.Enabled = 1

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The lower neighbour check repeats the right-side rule: exactly 53 pixels below, same
            ' left, couleur 2 or 4, with the digit stored in chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If (ctrl3.Enabled = 0) Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    Call couleur_triangle()

                                    If (triangle47_3.Top + 53 = ctrl3.Top) And (triangle47_3.Left = ctrl3.Left) Then
                                        If (couleur = 2) Or (couleur = 4) Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle47_3.Top = triangle47_2.Top
                                            triangle47_3.Left = triangle47_2.Left
                                            triangle47_3.Enabled = 1

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '---------------------------chiffre mobile passé a gauche--------------------------------------------
            'On chiffre le triangle mobile
            'si trg = 1 alors le triangle a été modifier et donc on doit recuperer trois chiffres car c'est un cas de recouvrement

            '   Cas du calcul simple sans recouvrement
            For h = 1 To 61
                ' The overlap check runs again, this time at the left-snapped position. The
                ' earlier check saw only the unsnapped drop position, so this one catches a snap
                ' onto an occupied spot.
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If (ctrl4.Enabled = 0) Then

                                If (triangle47_3.Top = ctrl4.Top) And (triangle47_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle47_3") Then
                                    triangle47_3.Enabled = 1
                                    triangle47_3.Top = triangle47_2.Top
                                    triangle47_3.Left = triangle47_2.Left
                                    triangle47_3.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' calcul2 mirrors calcul1 with the sides swapped: the first row pairs the anchor's
            ' chiffre2g with this tile's right digit chiffre1d.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul()
                calcul2.Show()
                Timer2.Enabled = 1
                valide.Text = "1"
                'avec recouvrement sur les unités
                'etape1:reconnaissance du type d'opération
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' The larger digit goes first for subtraction, so 3 and 5 become 5 - 3;
                        ' equal digits take the else branch.
                        If chiffre2g > chiffre1d Then
                            calcul2.chiffre1.Text = chiffre2g
                            calcul2.chiffre2.Text = chiffre1d
                        Else
                            calcul2.chiffre1.Text = chiffre1d
                            calcul2.chiffre2.Text = chiffre2g

                        End If
                        calcul2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            ' The draw gives 1 or 2 with about equal chance; a 1 puts the anchor's
                            ' digit first.
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul2.chiffre1.Text = chiffre2g
                                calcul2.chiffre2.Text = chiffre1d
                            Else
                                calcul2.chiffre1.Text = chiffre1d
                                calcul2.chiffre2.Text = chiffre2g
                            End If

                            calcul2.signe1.Text = "x"

                        Else

                            ' Division follows the same larger-first order; an operation outside 1
                            ' to 4 leaves the row empty.
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calcul2.chiffre1.Text = chiffre2g
                                    calcul2.chiffre2.Text = chiffre1d

                                Else
                                    calcul2.chiffre1.Text = chiffre1d
                                    calcul2.chiffre2.Text = chiffre2g

                                End If
                                calcul2.signe1.Text = ":"
                            End If
                        End If

                    End If
                End If

                'calcul des dizaines
                If trd2 = 1 Then
                    ' This row exists only when the far-left neighbour matched. It pairs that
                    ' neighbour's chiffre3d with this tile's left digit chiffre1g.
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul2.chiffre3.Text = chiffre3d
                                calcul2.chiffre4.Text = chiffre1g
                            Else
                                calcul2.chiffre3.Text = chiffre1g
                                calcul2.chiffre4.Text = chiffre3d

                            End If
                            calcul2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul2.chiffre3.Text = chiffre3d
                                    calcul2.chiffre4.Text = chiffre1g
                                Else
                                    calcul2.chiffre3.Text = chiffre1g
                                    calcul2.chiffre4.Text = chiffre3d
                                End If

                                calcul2.signe2.Text = "x"
                            Else

                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calcul2.chiffre3.Text = chiffre3d
                                        calcul2.chiffre4.Text = chiffre1g
                                    Else
                                        calcul2.chiffre3.Text = chiffre1g
                                        calcul2.chiffre4.Text = chiffre3d
                                    End If
                                    calcul2.signe2.Text = ":"
                                End If
                            End If

                        End If
                    End If

                End If

                'calcul des centaines
                If trh2 = 1 Then
                    ' The third row pairs the lower tile's chiffre4h with chiffre1b, as on the
                    ' right side.
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul2.chiffre5.Text = chiffre4h
                                calcul2.chiffre6.Text = chiffre1b
                            Else
                                calcul2.chiffre5.Text = chiffre1b
                                calcul2.chiffre6.Text = chiffre4h

                            End If
                            calcul2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul2.chiffre5.Text = chiffre4h
                                    calcul2.chiffre6.Text = chiffre1b
                                Else
                                    calcul2.chiffre5.Text = chiffre1b
                                    calcul2.chiffre6.Text = chiffre4h
                                End If

                                calcul2.signe3.Text = "x"
                            Else

                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calcul2.chiffre5.Text = chiffre4h
                                        calcul2.chiffre6.Text = chiffre1b
                                    Else
                                        calcul2.chiffre5.Text = chiffre1b
                                        calcul2.chiffre6.Text = chiffre4h
                                    End If
                                    calcul2.signe3.Text = ":"
                                End If
                            End If

                        End If
                    End If
                End If

                'dans le cas ou il ny a pas de recouvrement
                If trd2 = 0 Then
                    ' Missing rows get / in both operands and the result, with the result box
                    ' disabled.
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = 0

                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = 0

                End If
                ' The total is blanked only when both the second and third rows are missing.
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = 0
                End If

                ' nombrechiffre labels are added only for rows that were filled.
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
            End If

        End If

        ' The third attempt, placing the tile above an anchor, runs only when neither side
        ' snapped. The anchor's h key is read because it touches this tile's bottom digit.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = 0) And (ctrl.Top < (socle1.Top - triangle1_1.Height)) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                Call couleur_triangle()

                                ' Adding 53 makes the test pass when the tile's top is 43 to 63
                                ' pixels above the anchor's top and the lefts differ by at most
                                ' 10. Example: an anchor at Top 300, Left 120 and a tile at Top
                                ' 250, Left 125 give 3 and 5, so the tile snaps to Top 247, Left
                                ' 120.
                                If (triangle47_3.Top - ctrl.Top + 53 <= 10) And (triangle47_3.Top - ctrl.Top + 53 >= -10) And (triangle47_3.Left - ctrl.Left <= 10) And (triangle47_3.Left - ctrl.Left >= -10) Then
                                    ' Only couleur 2 or 4 accepts an anchor below, the same set
                                    ' used for every h key.
                                    If (couleur = 2) Or (couleur = 4) Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        ' chiffre2h becomes calcul3's first operand, paired with
                                        ' the bottom digit chiffre1b.
                                        chiffre2h = chiffreh

                                        triangle47_3.Top = ctrl.Top - 53
                                        triangle47_3.Left = ctrl.Left
                                        triangle47_3.Enabled = 0

                                        trg3 = 1

                                    Else
                                        ' Inside the snap zone with a rejecting couleur, the tile
                                        ' goes back to triangle47_2's position before any snap has
                                        ' disabled it.
                                        triangle47_3.Top = triangle47_2.Top
                                        triangle47_3.Left = triangle47_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'si trg = 1 alors le triangle mobile a été modifie donc on on doit recuperer 3 chiffres et il y a du recouvrement
            If trg3 = 1 Then
                ' After snapping above, a tile exactly 30 pixels to the left at the same top
                ' supplies its d key digit, accepted only for couleur 1 or 4.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If (ctrl2.Enabled = 0) Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    If (triangle47_3.Left - 30 = ctrl2.Left) And (triangle47_3.Top = ctrl2.Top) Then

                                        If (couleur = 1) Or (couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle47_3.Top = triangle47_2.Top
                                            triangle47_3.Left = triangle47_2.Left
                                            triangle47_3.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A tile exactly 30 pixels to the right supplies its g key digit, accepted for couleur
            ' 1 to 4. Either side match sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If (ctrl3.Enabled = 0) Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    Call couleur_triangle()

                                    If (triangle47_3.Left + 30 = ctrl3.Left) And (triangle47_3.Top = ctrl3.Top) Then
                                        If (couleur = 1) Or (couleur = 2) Or (couleur = 3) Or (couleur = 4) Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else
                                            triangle47_3.Top = triangle47_2.Top
                                            triangle47_3.Left = triangle47_2.Left
                                            triangle47_3.Enabled = 1

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '   Cas du calcul simple sans recouvrement
            For h = 1 To 61
                ' This overlap check uses the position reached by the upward snap.
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If (ctrl4.Enabled = 0) Then

                                If (triangle47_3.Top = ctrl4.Top) And (triangle47_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle47_3") Then
                                    triangle47_3.Enabled = 1
                                    triangle47_3.Top = triangle47_2.Top
                                    triangle47_3.Left = triangle47_2.Left
                                    triangle47_3.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' calcul3's first row pairs the lower anchor's chiffre2h with this tile's bottom digit
            ' chiffre1b.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul()
                calcul3.Show()
                Timer2.Enabled = 1
                valide.Text = "1"
                'avec recouvrement sur les unités

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' The larger digit goes first, so 2 and 9 become 9 - 2.
                        If chiffre2h > chiffre1b Then
                            calcul3.chiffre1.Text = chiffre2h
                            calcul3.chiffre2.Text = chiffre1b
                        Else
                            calcul3.chiffre1.Text = chiffre1b
                            calcul3.chiffre2.Text = chiffre2h

                        End If
                        calcul3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            ' The draw gives 1 or 2; a 1 puts the anchor's digit first.
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul3.chiffre1.Text = chiffre2h
                                calcul3.chiffre2.Text = chiffre1b
                            Else
                                calcul3.chiffre1.Text = chiffre1b
                                calcul3.chiffre2.Text = chiffre2h
                            End If

                            calcul3.signe1.Text = "x"

                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    calcul3.chiffre1.Text = chiffre2h
                                    calcul3.chiffre2.Text = chiffre1b
                                Else
                                    calcul3.chiffre1.Text = chiffre1b
                                    calcul3.chiffre2.Text = chiffre2h

                                End If
                                calcul3.signe1.Text = ":"
                            End If
                        End If

                    End If
                End If

                'calcul des dizaines
                If trd3 = 1 Then
                    ' The second row pairs chiffre3d with this tile's left digit chiffre1g under
                    ' the same sign rules.
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul3.chiffre3.Text = chiffre3d
                                calcul3.chiffre4.Text = chiffre1g
                            Else
                                calcul3.chiffre3.Text = chiffre1g
                                calcul3.chiffre4.Text = chiffre3d

                            End If
                            calcul3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else

                                If operation = 4 Then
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
                        End If
                    End If
                End If

                'calcul des centaines
                If trh3 = 1 Then
                    ' The third row is filled only when trh3 is 1; otherwise the slash block below
                    ' blanks it.
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul3.chiffre5.Text = chiffre4h
                                calcul3.chiffre6.Text = chiffre1b

                            Else
                                calcul3.chiffre5.Text = chiffre1b
                                calcul3.chiffre6.Text = chiffre4h

                            End If
                            calcul3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul3.chiffre5.Text = chiffre4h
                                    calcul3.chiffre6.Text = chiffre1b
                                Else
                                    calcul3.chiffre5.Text = chiffre1b
                                    calcul3.chiffre6.Text = chiffre4h
                                End If

                                calcul3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calcul3.chiffre5.Text = chiffre4h
                                        calcul3.chiffre6.Text = chiffre1b

                                    Else
                                        calcul3.chiffre5.Text = chiffre1b
                                        calcul3.chiffre6.Text = chiffre4h

                                    End If
                                    calcul3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                'dans le cas ou il ny a pas de recouvrement

                If trd3 = 0 Then
                    ' Rows without a neighbour are blanked with / and their result boxes are
                    ' disabled, as in the other two branches.
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = 0
                End If

                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = 0

                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = 0
                End If

                ' Operand labels are prefixed with nombrechiffre only for rows that were filled.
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

        '-----------------------------------------------calcul seul---------------------------------------------------------

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Every rejection exits early, so a set trg flag here always means an accepted
            ' placement. compteur shows the running count, one per accepted drop.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' A release that matched no anchor in any direction also returns the tile to
        ' triangle47_2's position, but without the early exit used by the rejection paths.
        If (trg1 = 0) And (trg2 = 0) And trg3 = 0 Then

            triangle47_3.Top = triangle47_2.Top
            triangle47_3.Left = triangle47_2.Left
        End If

    End Sub
End Class
