' Handles the release of the draggable tile triangle31_6 on Panel1: a right-click swaps it for
' triangle31_1, and a left release tries to snap it next to a disabled tile, which it then becomes
' itself. Three placements are tried in order, and each runs only if the ones before it did not
' snap: right of a tile, left of a tile, then below a tile. After a snap, the other sides are
' probed for neighbours whose colour code fits. A colour mismatch or an overlap sends the tile
' back to triangle31_1's position. A snap opens a calculseul form with one operation per matched
' edge pair and raises the placed-tile counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' All working values live in form-level fields shared with couleur_triangle and chiffrage.
    ''' trg1, trg2 and trg3 record which of the three placements snapped. trdN and trhN record
    ''' whether that placement found its second and third neighbour, and each one adds a row to the
    ''' calculation form. The chiffre* fields carry the neighbours' edge numbers into those rows.
    ''' </summary>
    Private Sub triangle31_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle31_6.MouseUpEvent

        ' A right-click hides this tile and shows triangle31_1 in its place. The rest of the handler
        ' does not run for a right-click.
        If e.button = 2 Then
            triangle31_6.Visible = False
            triangle31_1.Visible = True
            triangle31_1.BringToFront()
            Exit Sub


        End If

        If e.button = 1 Then
            ' Only a left release clears _mouseDown. Any other button, except the right one
            ' handled above, skips this step but still runs the placement logic below.
            _mouseDown = False

        End If
        ' Every flag is reset on each release. Because they are shared fields, values left over
        ' from the previous drop would otherwise pick the wrong placement branch or add rows that
        ' do not exist.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own edge numbers: 2 on the g side, 8 on the d side and 2 on the h
        ' side. Every neighbour number found below is paired with one of them. For example, a tile
        ' lying to the left is paired with chiffre1g = 2.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1h = 2
        ' This loop walks every name triangle{a}_{b} with a from 1 to 61 and b in 1, 3 and 5,
        ' which is 183 names. Each name is compared against all controls in Panel1, and names with
        ' no control are simply skipped.
        For a = 1 To 61
            ' Only odd suffixes are anchors here. triangle31_6 itself ends in 6, so it can never
            ' match this search.
            For b = 1 To 5 Step 2


                ' For example, a = 12 and b = 3 give "triangle12_3".
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Me.Panel1.Controls

                    ' The loop does not stop after a match. If a second anchor is also within
                    ' range, it is processed too and can overwrite chiffre2d.
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as anchors. The drop must also sit high
                        ' enough: with socle1.Top = 500 and triangle1_1.Height = 53, this tile's
                        ' Top must be below 447. The neighbour probes further down do not apply
                        ' this height test.
                        If ctrl.Enabled = False And triangle31_6.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from position 9 drops the 8-letter "triangle" prefix, so
                            ' "triangle12_3" gives "12_3" and couleur1 becomes "coul12_3d". The d
                            ' suffix is used because this tile would sit to the anchor's right,
                            ' and it matches chiffred, which is read below.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"


                            ' couleur1 must be set before this call, and couleur is tested right
                            ' after it, so the two statements must stay in this order.
                            couleur_triangle()

                            'contrôle haut et droite uniquement
                            If triangle31_6.Top - ctrl.Top <= 10 And triangle31_6.Top - ctrl.Top >= -10 And triangle31_6.Left - (ctrl.Left + 30) <= 10 And triangle31_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' The test above accepts a drop within 10 px of the spot
                                ' (ctrl.Top, ctrl.Left + 30). For an anchor at Top 100 and Left
                                ' 200, a drop at (106, 223) gives 6 and −7, both in range. Only
                                ' colour codes 2 and 4 are accepted on this side.
                                If couleur = 2 Or couleur = 4 Then

                                    'chiffrage droit
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre must hold the anchor's edge name before chiffrage
                                    ' runs. The value is then read from chiffred and kept in
                                    ' chiffre2d, which becomes the first operand of row 1.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The tile snaps exactly onto the grid, for example from (106,
                                    ' 223) to (100, 230). The neighbour probes below use exact
                                    ' equality, so they rely on this snap.
                                    triangle31_6.Top = ctrl.Top
                                    triangle31_6.Left = ctrl.Left + 30


                                    ' Disabling the tile makes it an anchor for later drops and a
                                    ' target of the overlap checks. Those checks skip it by name.
                                    triangle31_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch, the tile goes back to triangle31_1's
                                    ' position and the handler stops. Nothing was disabled yet, so
                                    ' Enabled stays unchanged and nothing is counted.
                                    triangle31_6.Top = triangle31_1.Top
                                    triangle31_6.Left = triangle31_1.Left
                                    Exit Sub

                                End If

                            End If

                        End If
                    End If


                Next ctrl
            Next b

        Next a

        'calcul à droite

        If trg1 = 1 Then
            ' This probes for a disabled odd tile sitting exactly 30 px to the right on the same
            ' Top. After a snap to (100, 230), that means a tile at Left 260.
            For c = 1 To 61
                For d = 1 To 5 Step 2


                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then


                                ' The g suffix reads the neighbour's side that faces this tile.
                                ' Its number is later paired with chiffre1d = 8.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"


                                couleur_triangle()

                                'contrôle haut et droite uniquement

                                If triangle31_6.Left + 30 = ctrl2.Left And triangle31_6.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' This value becomes the first operand of row 2, and trd1
                                        ' turns that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle31_6.Top = triangle31_1.Top
                                        triangle31_6.Left = triangle31_1.Left
                                        triangle31_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next ctrl2
                Next d

            Next c


        End If

        'calcul en haut
        If trg1 = 1 Then


            ' This probes for a disabled odd tile exactly 53 px higher at the same Left. A tile
            ' snapped at Top 100 looks for one at Top 47.
            For f = 1 To 61
                For g = 1 To 5 Step 2


                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The b suffix pairs the upper tile's number with chiffre1h = 2 in
                                ' row 3.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()

                                'contrôle haut et droite uniquement

                                If triangle31_6.Top - 53 = ctrl3.Top And triangle31_6.Left = ctrl3.Left Then

                                    ' Codes 3 and 4 are accepted. A mismatch reverts the snap in
                                    ' the same way as the right-hand probe.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle31_6.Top = triangle31_1.Top
                                        triangle31_6.Left = triangle31_1.Left
                                        triangle31_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next ctrl3
                Next g

            Next f


        End If

        ' This scans the even-suffixed tiles (2, 4 and 6). If a disabled one already sits at
        ' exactly this tile's position, the drop is rejected. It runs even when trg1 is 0, so it
        ' also checks an unsnapped drop. The name test keeps triangle31_6 from matching itself
        ' once it has been disabled.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            'contrôle haut et droite uniquement

                            If triangle31_6.Top = ctrl4.Top And triangle31_6.Left = ctrl4.Left And ctrl4.Name <> "triangle31_6" Then
                                ' On an overlap, the tile is re-enabled, returned to
                                ' triangle31_1's spot, and the handler exits before any form is
                                ' shown.
                                triangle31_6.Enabled = True
                                triangle31_6.Top = triangle31_1.Top
                                triangle31_6.Left = triangle31_1.Left

                                triangle31_6.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If

                Next ctrl4


            Next i
        Next h


        'affichage calculs

        If trg1 = 1 Then 'Then calcul faisable

            ' Show opens calculseul without blocking, so the fields below are filled after the
            ' form is already visible.
            Dim calcul1 = New calculseul()
            calcul1.Show()

            ' Row 1 pairs the anchor's d number (chiffre2d) with this tile's chiffre1g. operation
            ' chooses the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other value fills
            ' neither operand nor sign.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"


            Else
                If operation = 2 Then
                    ' For subtraction, the operand that compares greater is shown first. With
                    ' chiffre2d = 5 and chiffre1g = 2 the row reads 5 - 2. With equal values the
                    ' else branch is taken, which shows the same numbers.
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
                        Randomize() ' Initialize the random-number generator.
                        ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int
                        ' gives 1 or 2. For example, Rnd = 0.73 gives 2.46 and then 2, which puts
                        ' chiffre1g first.
                        mul = CInt(Int((2 * Rnd()) + 1)) ' Generate random value between 1 and 2.
                        If mul = 1 Then
                            calcul1.chiffre1.Text = chiffre2d
                            calcul1.chiffre2.Text = chiffre1g
                        Else
                            calcul1.chiffre1.Text = chiffre1g
                            calcul1.chiffre2.Text = chiffre2d
                        End If

                        calcul1.signe1.Text = "x"

                    Else

                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                calcul1.chiffre1.Text = chiffre2d
                                calcul1.chiffre2.Text = chiffre1g
                            Else
                                calcul1.chiffre1.Text = chiffre1g
                                calcul1.chiffre2.Text = chiffre2d
                            End If
                            ' Division uses the same greater-first rule, so 8 and 2 show as 8 : 2.
                            calcul1.signe1.Text = ":"
                        End If

                    End If
                End If
            End If


            ' Row 2 pairs the right neighbour's g number (chiffre3g) with this tile's chiffre1d =
            ' 8. For subtraction with chiffre3g = 3, the comparison 3 > 8 fails, so the row shows
            ' 8 - 3.
            If trd1 = 1 Then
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
                            Randomize() ' Initialize the random-number generator.
                            mul = CInt(Int((2 * Rnd()) + 1)) ' Generate random value between 1 and 2.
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

            ' Row 3 pairs the upper tile's b number (chiffre4b) with chiffre1h = 2, using the same
            ' operation rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"


                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul1.chiffre5.Text = chiffre4b
                            calcul1.chiffre6.Text = chiffre1h
                        Else
                            calcul1.chiffre5.Text = chiffre1h
                            calcul1.chiffre6.Text = chiffre4b
                        End If
                        calcul1.signe3.Text = "-"

                    Else
                        If operation = 3 Then
                            Randomize() ' Initialize the random-number generator.
                            mul = CInt(Int((2 * Rnd()) + 1)) ' Generate random value between 1 and 2.
                            If mul = 1 Then
                                calcul1.chiffre5.Text = chiffre4b
                                calcul1.chiffre6.Text = chiffre1h
                            Else
                                calcul1.chiffre5.Text = chiffre1h
                                calcul1.chiffre6.Text = chiffre4b
                            End If

                            calcul1.signe3.Text = "x"

                        Else

                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    calcul1.chiffre5.Text = chiffre4b
                                    calcul1.chiffre6.Text = chiffre1h
                                Else
                                    calcul1.chiffre5.Text = chiffre1h
                                    calcul1.chiffre6.Text = chiffre4b
                                End If
                                calcul1.signe3.Text = ":"
                            End If

                        End If
                    End If
                End If


            End If

            ' When no right neighbour was found, row 2's operands and result show "/" and its
            ' result box is disabled.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled() = False
            End If

            ' The same applies to row 3 when no tile was found above.
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled() = False
            End If

            ' With only row 1 present, the total box is also marked "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled() = False
            End If

            ' When chiffremultiple is 1, each operand label gets a prefix such as "3 x" for
            ' nombrechiffre = 3. m1 and m2 always get it, and the other labels get it only for
            ' rows that are present.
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

        'calcul à gauche
        If trg1 = 0 Then
            ' The second placement runs only when the first did not snap. It tests for a drop
            ' within 10 px of (ctrl.Top, ctrl.Left − 30), which is the left side of an anchor. An
            ' anchor at (100, 200) with a drop at (95, 178) gives −5 and 8, so the tile snaps to
            ' (100, 170).
            For a = 1 To 61
                For b = 1 To 5 Step 2


                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle31_6.Top < socle1.Top - triangle1_1.Height Then


                                ' The g suffix is used because this tile sits on the anchor's
                                ' left. Codes 1 and 4 are accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"


                                couleur_triangle()

                                'contrôle haut et droite uniquement
                                If triangle31_6.Top - ctrl.Top <= 10 And triangle31_6.Top - ctrl.Top >= -10 And triangle31_6.Left - (ctrl.Left - 30) <= 10 And triangle31_6.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then

                                        'chiffrage gauche
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g becomes the first operand of row 1 and is
                                        ' paired with chiffre1d = 8.
                                        chiffre2g = chiffreg

                                        triangle31_6.Top = ctrl.Top
                                        triangle31_6.Left = ctrl.Left - 30


                                        triangle31_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only here. This handler never reads
                                        ' it or resets it.
                                        gauche = 1
                                    Else
                                        triangle31_6.Top = triangle31_1.Top
                                        triangle31_6.Left = triangle31_1.Left
                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If


                    Next ctrl
                Next b

            Next a

            'calcul à droite

            If trg2 = 1 Then
                ' In this placement, the second probe looks exactly 30 px to the left on the same
                ' Top. It reads that tile's d number into chiffre3d, which is paired with
                ' chiffre1g = 2.
                For c = 1 To 61
                    For d = 1 To 5 Step 2


                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"


                                    couleur_triangle()

                                    'contrôle haut et droite uniquement

                                    If triangle31_6.Left - 30 = ctrl2.Left And triangle31_6.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle31_6.Top = triangle31_1.Top
                                            triangle31_6.Left = triangle31_1.Left
                                            triangle31_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next ctrl2
                    Next d

                Next c


            End If

            'calcul en haut
            If trg2 = 1 Then


                ' The upper probe is the same as in the first placement: 53 px higher at the same
                ' Left, b number into chiffre4b and flag trh2.
                For f = 1 To 61
                    For g = 1 To 5 Step 2


                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()

                                    'contrôle haut et droite uniquement

                                    If triangle31_6.Top - 53 = ctrl3.Top And triangle31_6.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle31_6.Top = triangle31_1.Top
                                            triangle31_6.Left = triangle31_1.Left
                                            triangle31_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next ctrl3
                    Next g

                Next f


            End If

            ' The overlap check is repeated for the second placement's snapped position, with the
            ' same rejection on an exact match.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                'contrôle haut et droite uniquement

                                If triangle31_6.Top = ctrl4.Top And triangle31_6.Left = ctrl4.Left And ctrl4.Name <> "triangle31_6" Then
                                    triangle31_6.Enabled = True
                                    triangle31_6.Top = triangle31_1.Top
                                    triangle31_6.Left = triangle31_1.Left

                                    triangle31_6.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next ctrl4


                Next i
            Next h


            If trg2 = 1 Then 'Then calcul faisable

                ' The rows are built as follows: row 1 is chiffre2g with chiffre1d, row 2 is
                ' chiffre3d with chiffre1g, and row 3 is chiffre4b with chiffre1h. The sign and
                ' ordering rules are the same as for the first form.
                Dim calcul2 = New calculseul()
                calcul2.Show()

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"


                Else
                    If operation = 2 Then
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
                            Randomize() ' Initialize the random-number generator.
                            ' As before, the result is 1 or 2. Rnd = 0.2 gives 1.4 and then 1,
                            ' which keeps chiffre2g first.
                            mul = CInt(Int((2 * Rnd()) + 1)) ' Generate random value between 1 and 2.
                            If mul = 1 Then
                                calcul2.chiffre1.Text = chiffre2g
                                calcul2.chiffre2.Text = chiffre1d
                            Else
                                calcul2.chiffre1.Text = chiffre1d
                                calcul2.chiffre2.Text = chiffre2g
                            End If

                            calcul2.signe1.Text = "x"

                        Else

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


                ' Row 2 is filled only when trd2 is 1. Otherwise the "/" block below marks it
                ' unused.
                If trd2 = 1 Then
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
                                Randomize() ' Initialize the random-number generator.
                                mul = CInt(Int((2 * Rnd()) + 1)) ' Generate random value between 1 and 2.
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

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"


                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calcul2.chiffre5.Text = chiffre4b
                                calcul2.chiffre6.Text = chiffre1h
                            Else
                                calcul2.chiffre5.Text = chiffre1h
                                calcul2.chiffre6.Text = chiffre4b
                            End If
                            calcul2.signe3.Text = "-"

                        Else
                            If operation = 3 Then
                                Randomize() ' Initialize the random-number generator.
                                mul = CInt(Int((2 * Rnd()) + 1)) ' Generate random value between 1 and 2.
                                If mul = 1 Then
                                    calcul2.chiffre5.Text = chiffre4b
                                    calcul2.chiffre6.Text = chiffre1h
                                Else
                                    calcul2.chiffre5.Text = chiffre1h
                                    calcul2.chiffre6.Text = chiffre4b
                                End If

                                calcul2.signe3.Text = "x"

                            Else

                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        calcul2.chiffre5.Text = chiffre4b
                                        calcul2.chiffre6.Text = chiffre1h
                                    Else
                                        calcul2.chiffre5.Text = chiffre1h
                                        calcul2.chiffre6.Text = chiffre4b
                                    End If
                                    calcul2.signe3.Text = ":"
                                End If

                            End If
                        End If
                    End If


                End If

                ' Each unused row shows "/" and has its result box disabled, and the total is
                ' disabled when rows 2 and 3 are both absent.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled() = False
                End If

                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled() = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled() = False
                End If

                ' The multiplier prefixes follow the same rule: m1 and m2 always, the rest only
                ' for rows that are present.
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

        ' The third placement runs only when neither earlier one snapped. It tests for a drop
        ' within 10 px of (ctrl.Top + 53, ctrl.Left), which is directly below an anchor. An anchor
        ' at (100, 200) with a drop at (150, 205) gives 150 − 100 − 53 = −3 and 5, so the tile
        ' snaps to (153, 200).
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2


                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle31_6.Top < socle1.Top - triangle1_1.Height Then


                                ' The b suffix pairs the anchor's number with chiffre1h. Codes 3
                                ' and 4 are accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"


                                couleur_triangle()

                                'contrôle haut et droite uniquement
                                If triangle31_6.Top - ctrl.Top - 53 <= 10 And triangle31_6.Top - ctrl.Top - 53 >= -10 And triangle31_6.Left - ctrl.Left <= 10 And triangle31_6.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then

                                        'chiffrage gauche
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b becomes the first operand of row 1. Its
                                        ' partner is chiffre1h = 2.
                                        chiffre2b = chiffreb

                                        ' Here the tile snaps to exactly 53 px below the anchor
                                        ' instead of beside it.
                                        triangle31_6.Top = ctrl.Top + 53
                                        triangle31_6.Left = ctrl.Left


                                        triangle31_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle31_6.Top = triangle31_1.Top
                                        triangle31_6.Left = triangle31_1.Left
                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If


                    Next ctrl
                Next b

            Next a

            'calcul à droite

            If trg3 = 1 Then
                ' This probe looks exactly 30 px to the left and reads that tile's d number into
                ' chiffre3d, paired with chiffre1g = 2.
                For c = 1 To 61
                    For d = 1 To 5 Step 2


                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"


                                    couleur_triangle()

                                    'contrôle haut et droite uniquement

                                    If triangle31_6.Left - 30 = ctrl2.Left And triangle31_6.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle31_6.Top = triangle31_1.Top
                                            triangle31_6.Left = triangle31_1.Left
                                            triangle31_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next ctrl2
                    Next d

                Next c


            End If

            'calcul en haut
            If trg3 = 1 Then


                ' This probe looks exactly 30 px to the right on the same Top, not above. It reads
                ' the neighbour's g number into chiffre4g, which is paired with chiffre1d = 8 and
                ' drives row 3 through trh3.
                For f = 1 To 61
                    For g = 1 To 5 Step 2


                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    'contrôle haut et droite uniquement

                                    If triangle31_6.Left + 30 = ctrl3.Left And triangle31_6.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle31_6.Top = triangle31_1.Top
                                            triangle31_6.Left = triangle31_1.Left
                                            triangle31_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next ctrl3
                    Next g

                Next f


            End If

            ' The overlap check runs again for the third placement's snapped position.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                'contrôle haut et droite uniquement

                                If triangle31_6.Top = ctrl4.Top And triangle31_6.Left = ctrl4.Left And ctrl4.Name <> "triangle31_6" Then
                                    triangle31_6.Enabled = True
                                    triangle31_6.Top = triangle31_1.Top
                                    triangle31_6.Left = triangle31_1.Left

                                    triangle31_6.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next ctrl4


                Next i
            Next h


            ' The rows are built as follows: row 1 is chiffre2b with chiffre1h, row 2 is chiffre3d
            ' with chiffre1g, and row 3 is chiffre4g with chiffre1d.
            If trg3 = 1 Then 'Then calcul faisable

                Dim calcul3 = New calculseul()
                calcul3.Show()

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"


                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calcul3.chiffre1.Text = chiffre2b
                            calcul3.chiffre2.Text = chiffre1h
                        Else
                            calcul3.chiffre1.Text = chiffre1h
                            calcul3.chiffre2.Text = chiffre2b
                        End If
                        calcul3.signe1.Text = "-"

                    Else
                        If operation = 3 Then
                            Randomize() ' Initialize the random-number generator.
                            mul = CInt(Int((2 * Rnd()) + 1)) ' Generate random value between 1 and 2.
                            If mul = 1 Then
                                calcul3.chiffre1.Text = chiffre2b
                                calcul3.chiffre2.Text = chiffre1h
                            Else
                                calcul3.chiffre1.Text = chiffre1h
                                calcul3.chiffre2.Text = chiffre2b
                            End If

                            calcul3.signe1.Text = "x"

                        Else

                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calcul3.chiffre1.Text = chiffre2b
                                    calcul3.chiffre2.Text = chiffre1h
                                Else
                                    calcul3.chiffre1.Text = chiffre1h
                                    calcul3.chiffre2.Text = chiffre2b
                                End If
                                calcul3.signe1.Text = ":"
                            End If

                        End If
                    End If
                End If


                If trd3 = 1 Then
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
                                Randomize() ' Initialize the random-number generator.
                                mul = CInt(Int((2 * Rnd()) + 1)) ' Generate random value between 1 and 2.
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

                ' Row 3 here comes from the right-hand neighbour found by the probe above. With
                ' chiffre4g = 5 and operation 2, the comparison 5 > 8 fails, so the row shows 8 -
                ' 5.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"


                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calcul3.chiffre5.Text = chiffre4g
                                calcul3.chiffre6.Text = chiffre1d
                            Else
                                calcul3.chiffre5.Text = chiffre1d
                                calcul3.chiffre6.Text = chiffre4g
                            End If
                            calcul3.signe3.Text = "-"

                        Else
                            If operation = 3 Then
                                Randomize() ' Initialize the random-number generator.
                                mul = CInt(Int((2 * Rnd()) + 1)) ' Generate random value between 1 and 2.
                                If mul = 1 Then
                                    calcul3.chiffre5.Text = chiffre4g
                                    calcul3.chiffre6.Text = chiffre1d
                                Else
                                    calcul3.chiffre5.Text = chiffre1d
                                    calcul3.chiffre6.Text = chiffre4g
                                End If

                                calcul3.signe3.Text = "x"

                            Else

                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calcul3.chiffre5.Text = chiffre4g
                                        calcul3.chiffre6.Text = chiffre1d
                                    Else
                                        calcul3.chiffre5.Text = chiffre1d
                                        calcul3.chiffre6.Text = chiffre4g
                                    End If
                                    calcul3.signe3.Text = ":"
                                End If

                            End If
                        End If
                    End If


                End If

                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled() = False
                End If

                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled() = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled() = False
                End If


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

        ' This is reached when no placement snapped and nothing exited earlier. The tile returns
        ' to triangle31_1's spot and stays enabled, because only a snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle31_6.Top = triangle31_1.Top
            triangle31_6.Left = triangle31_1.Left

        End If

        ' At most one trg flag can be 1, because each later placement requires the earlier flags
        ' to be 0. The counter therefore rises by exactly one per accepted drop.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If


    End Sub


End Class
