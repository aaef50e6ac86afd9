' Handles the release of a dragged triangle3_3 tile on Panel1. It tries to snap the tile beside a
' tile already placed, checks the tile's other sides against tiles already there, and opens a
' calculseul window with one calculation row per matched side. Three placements are tried in a
' fixed order, each only when the earlier ones found nothing: the found tile 30 px to the left,
' then 30 px to the right, then 53 px below. Every candidate is found by building a name
' "triangle" & n & "_" & k and scanning Panel1.Controls. A side matches on the couleur value read
' after couleur_triangle runs on a "coul" key, and the number shown comes from chiffrage; a colour
' mismatch sends the tile back to triangle3_2's position and ends the handler. All flags, numbers
' and keys are form-level fields shared with those helpers, so the reset at the start of each
' release matters.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Button 2 hides this tile and brings triangle3_4 to the front in its place. The handler
    ''' leaves here, so the placement checks below do not run for triangle3_3.
    ''' </summary>
    Private Sub triangle3_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle3_3.MouseUpEvent
        If e.button = 2 Then
            triangle3_3.Visible = False
            triangle3_4.Visible = True
            triangle3_4.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. Any other button except 2 still runs all the placement
        ' checks below and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' trg1, trg2 and trg3 record which of the three placements succeeded. The trd and trh
        ' flags record extra matching sides for that placement. They are form-level and read after
        ' the scans to build the calculation window, so a value left from an earlier release would
        ' add rows or skip whole placement attempts.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this tile's three sides: 1, 7 and 6. Each calculation row
        ' pairs one of them with the number chiffrage gives for the matching side of a neighbour.
        ' In the first placement, for example, chiffre1g meets the left tile's chiffre2d.
        chiffre1g = 1
        chiffre1d = 7
        chiffre1b = 6

        ' Builds 61 × 3 candidate names with suffixes 2, 4 and 6 only, and walks every control of
        ' Panel1 for each name. That is 183 full passes over the control list on every release.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' For a = 12 and b = 4, this builds "triangle12_4", which is compared with each
                ' control's Name below.
                triangle = "triangle" & a & "_" & b

                'triangle vers la gauche
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a tile already placed, because this handler
                        ' disables triangle3_3 itself when it snaps. Only tiles whose Top is more
                        ' than one triangle1_1 height above socle1's Top can serve as the anchor
                        ' for this first placement.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the 8 letters of "triangle", and a length
                            ' of 12 takes the rest of the name. "triangle12_4" gives "12_4", so
                            ' couleur1 becomes "coul12_4d". The trailing letter picks which side's
                            ' colour is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, once couleur1 has been set
                            ' for the candidate.
                            couleur_triangle()

                            ' Accepts a drop within 10 px on both axes of the spot 30 px right of
                            ' the candidate. With the candidate at Left 100, Top 200, a drop at
                            ' Left 135, Top 195 gives differences of 5 and -5, so the tile is
                            ' accepted.
                            If triangle3_3.Top - ctrl.Top <= 10 And triangle3_3.Top - ctrl.Top >= -10 And triangle3_3.Left - (ctrl.Left + 30) <= 10 And triangle3_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' On the "d" key, colours 1 and 4 are accepted. The other scans
                                ' accept 3 or 4 on "g" keys and 2 or 4 on "h" keys, so colour 4
                                ' fits any side.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre uses the same key as couleur1. chiffred is read
                                    ' right after chiffrage returns and kept in chiffre2d for the
                                    ' first calculation row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters because the later side
                                    ' checks test equality at +30 and +53 px, not a tolerance. An
                                    ' unsnapped tile would never match them.
                                    triangle3_3.Top = ctrl.Top
                                    triangle3_3.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, so other tiles' scans
                                    ' can use it as a neighbour. For the same reason, the
                                    ' occupancy scan below has to exclude it by name.
                                    triangle3_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' When the colour does not fit, the tile goes back to
                                    ' triangle3_2's position and the handler ends at once. The
                                    ' calculation window and the counter are skipped.
                                    triangle3_3.Top = triangle3_2.Top
                                    triangle3_3.Left = triangle3_2.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a


        'triangle vers la droite
        If trg1 = 1 Then
            ' Runs only after a snap, so the tile's coordinates are exact and the test below can
            ' use plain equality.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor search, this check has no socle1 height limit, so
                            ' any placed tile can match.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Looks for a placed tile exactly 30 px to the right at the same
                                ' Top. Its "g" colour must then be 3 or 4.
                                If triangle3_3.Left + 30 = ctrl2.Left And triangle3_3.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg is read after chiffrage with the "g" key.
                                        ' chiffre3g is later paired with chiffre1d in the second
                                        ' calculation row.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' A side mismatch undoes the snap: the tile returns to
                                        ' triangle3_2's spot and is enabled again, since the snap
                                        ' had disabled it. Then the handler ends.
                                        triangle3_3.Top = triangle3_2.Top
                                        triangle3_3.Left = triangle3_2.Left
                                        triangle3_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If


        'triangle vers le bas
        If trg1 = 1 Then
            ' Same name scan as above, now looking for a placed tile directly below this one.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The tile below must have the same Left and a Top exactly 53 px
                                ' greater. Its "h" colour must then be 2 or 4.
                                If triangle3_3.Top + 53 = ctrl3.Top And triangle3_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is later paired with chiffre1b in the third
                                        ' calculation row.
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        ' Undoes the snap as in the right-side check and ends the
                                        ' handler before any window opens.
                                        triangle3_3.Top = triangle3_2.Top
                                        triangle3_3.Left = triangle3_2.Left
                                        triangle3_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f

        End If

        ' Scans suffixes 1, 3 and 5, the same set as this tile's own name. It runs whether or not
        ' a snap happened and looks for a placed tile sitting at exactly the same Top and Left.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                'triangle vide
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle3_3 is itself in the scanned
                            ' set and is disabled after a snap. Without it, the tile would always
                            ' find itself and bounce back.
                            If triangle3_3.Top = ctrl4.Top And triangle3_3.Left = ctrl4.Left And ctrl4.Name <> "triangle3_3" Then
                                ' Another placed tile already holds this spot, so the tile returns
                                ' to triangle3_2's position, stays enabled and the handler ends.
                                triangle3_3.Enabled = True
                                triangle3_3.Top = triangle3_2.Top
                                triangle3_3.Left = triangle3_2.Left
                                triangle3_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        'compter les points
        If trg1 = 1 Then
            ' Each successful placement opens a new calculseul window. Show does not block, so the
            ' handler goes on filling the window's fields after it appears.
            Dim calcul1 As New calculseul

            calcul1.Show()

            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other
            ' value leaves the first row's numbers and sign unset.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-", the larger number goes first. chiffre2d = 3 with chiffre1g = 1 gives "3
                ' - 1". On a tie the Else branch runs, which shows the same two values.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize with no argument reseeds from the system timer. Rnd returns a value in
                ' [0, 1), so Int(2 * Rnd + 1) is 1 or 2, and for "x" either number may come first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' For ":", the larger number goes first. chiffre2d = 2 with chiffre1g = 6 gives "6
                ' : 2".
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            ' The second row is filled only when the right-side check matched. It pairs the
            ' neighbour's chiffre3g with this tile's chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    ' The larger of chiffre3g and chiffre1d goes first, so the subtraction shown
                    ' is never negative.
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d

                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g

                    End If
                    calcul1.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' Same random 1-or-2 choice of order as in the first row, drawn again for this
                    ' row.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"


                ElseIf operation = 4 Then
                    ' Division shows the larger number first, in the same way as subtraction.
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

            ' The third row is filled only when the tile below matched. It pairs chiffre4h with
            ' this tile's chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger value first for subtraction, as in the other rows.
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b

                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h

                    End If
                    calcul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    ' Order for "x" is chosen at random again for this row.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    ' Larger value first for division.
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

            ' A side with no match gets "/" in its fields, and its result box is disabled so it
            ' cannot take an answer.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If

            ' The same "/" marking and disabling applies to the third row when nothing matched
            ' below.
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If

            ' total is disabled only when both extra rows are missing. With one extra row, total
            ' stays active alongside the first row.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" in
            ' its m labels. Rows marked "/" are left without it.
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


        'triangle vers la gauche
        If trg1 = 0 Then
            ' Second placement, tried only when the first found no anchor. The tile is placed 30
            ' px left of a placed tile and checked against that tile's "g" colour.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same socle1 height limit as the first anchor search applies
                            ' here.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Tolerance of 10 px around the spot 30 px left of the candidate.
                                ' With the candidate at Left 200, a drop at Left 165 gives 165 -
                                ' 170 = -5, which is accepted.
                                If triangle3_3.Top - ctrl.Top <= 10 And triangle3_3.Top - ctrl.Top >= -10 And triangle3_3.Left - (ctrl.Left - 30) <= 10 And triangle3_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' On the "g" key, colours 3 and 4 are accepted. The number
                                    ' comes from chiffreg and is stored in chiffre2g for the first
                                    ' row of calcul2.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle3_3.Top = ctrl.Top
                                        triangle3_3.Left = ctrl.Left - 30
                                        triangle3_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler.
                                        gauche = 1

                                    Else
                                        triangle3_3.Top = triangle3_2.Top
                                        triangle3_3.Left = triangle3_2.Left
                                        ' A colour mismatch sends the tile back and ends the
                                        ' handler. Enabled is not touched here, because no snap
                                        ' has happened yet.
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            'triangle vers la droite
            If trg2 = 1 Then
                ' Runs only after the second placement snapped the tile.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        ' The name expression continues on the next line after the & operator.
                        triangle2 = "triangle" & c &
                            "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Looks for a placed tile exactly 30 px to the left at the
                                    ' same Top, opposite the anchor found above. Its "d" colour
                                    ' must be 1 or 4, and its number goes to chiffre3d.
                                    If triangle3_3.Left - 30 = ctrl2.Left And triangle3_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            ' trd2 makes calcul2 fill its second row with
                                            ' chiffre3d and chiffre1g.
                                            trd2 = 1
                                        Else
                                            ' Undoes the snap and re-enables the tile before
                                            ' ending, as in the first placement.
                                            triangle3_3.Top = triangle3_2.Top
                                            triangle3_3.Left = triangle3_2.Left
                                            triangle3_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            'triangle vers le bas
            If trg2 = 1 Then
                ' Below check for the second placement, with the same geometry as before: same
                ' Left, Top exactly 53 px greater, and colour 2 or 4.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle3_3.Top + 53 = ctrl3.Top And triangle3_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            ' A mismatch below undoes the snap and ends the
                                            ' handler.
                                            triangle3_3.Top = triangle3_2.Top
                                            triangle3_3.Left = triangle3_2.Left
                                            triangle3_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' Occupancy check again for this path. It rejects the spot when another placed tile
            ' with suffix 1, 3 or 5, other than triangle3_3, sits exactly there.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    'triangle vide
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_3.Top = ctrl4.Top And triangle3_3.Left = ctrl4.Left And ctrl4.Name <> "triangle3_3" Then
                                    triangle3_3.Enabled = True
                                    triangle3_3.Top = triangle3_2.Top
                                    triangle3_3.Left = triangle3_2.Left
                                    triangle3_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            'compter les points
            If trg2 = 1 Then
                ' calcul2 pairs chiffre2g with chiffre1d in its first row, chiffre3d with
                ' chiffre1g in its second and chiffre4h with chiffre1b in its third.
                Dim calcul2 As New calculseul

                calcul2.Show()

                ' The sign and ordering rules are the same as in the first window: "+" keeps the
                ' order, "-" and ":" put the larger number first, and "x" picks a random order.
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2g = 5 and chiffre1d = 7, the Else branch shows "7 - 5".
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Int(2 * Rnd + 1) gives 1 or 2 and decides which number comes first for "x".
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If

                ' The second row appears only if the left-side check matched on this path.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        ' Larger value first, so chiffre3d = 2 with chiffre1g = 1 shows "2 - 1".
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g

                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        ' A new random order is drawn for this row.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        ' Division also shows the larger number first.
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

                ' The third row appears only when the tile below matched on this path.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        ' A random order is drawn for this row as well.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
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

                ' A missing side shows "/" and disables its result box, as in the first window.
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

                ' total is disabled only when neither extra row is present.
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' nombrechiffre labels are added only for rows that hold numbers.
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
        'si aucun triangle n'a été trouvé
        If trg1 = 0 And trg2 = 0 Then
            'triangle en haut
            For a = 1 To 61
                ' Third placement, tried only when neither side placement found an anchor. The
                ' tile is placed 53 px above a placed tile and checked against that tile's "h"
                ' colour.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same socle1 height limit applies to the anchor.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Accepts a drop whose Top is within 10 px of 53 px above the
                                ' candidate, and whose Left is within 10 px of the candidate's.
                                ' With the candidate at Top 300 and a drop at Top 250, 250 - 300 +
                                ' 53 = 3, which is accepted.
                                If triangle3_3.Top - ctrl.Top + 53 <= 10 And triangle3_3.Top - ctrl.Top + 53 >= -10 And triangle3_3.Left - ctrl.Left <= 10 And triangle3_3.Left - ctrl.Left >= -10 Then
                                    ' On the "h" key, colours 2 and 4 are accepted. The number
                                    ' goes to chiffre2h for the first row of calcul3.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' Snaps exactly 53 px above the anchor so the side checks
                                        ' below can use equality.
                                        triangle3_3.Top = ctrl.Top - 53
                                        triangle3_3.Left = ctrl.Left
                                        triangle3_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A colour mismatch returns the tile to triangle3_2's spot
                                        ' and ends the handler.
                                        triangle3_3.Top = triangle3_2.Top
                                        triangle3_3.Left = triangle3_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a


            'triangle vers la droite
            If trg3 = 1 Then
                ' Runs only after the third placement snapped the tile.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c &
                            "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Looks for a placed tile exactly 30 px to the left at the
                                    ' same Top. Its "d" colour must be 1 or 4, and its number goes
                                    ' to chiffre3d.
                                    If triangle3_3.Left - 30 = ctrl2.Left And triangle3_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            ' trd3 makes calcul3 fill its second row with
                                            ' chiffre3d and chiffre1g.
                                            trd3 = 1
                                        Else
                                            ' A mismatch undoes the snap, re-enables the tile and
                                            ' ends the handler.
                                            triangle3_3.Top = triangle3_2.Top
                                            triangle3_3.Left = triangle3_2.Left
                                            triangle3_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If


            'triangle vers la droite
            If trg3 = 1 Then
                ' A second side check on this path looks for a placed tile exactly 30 px to the
                ' right, using its "g" colour.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' The right-hand tile must share Top and sit at Left + 30. Its
                                    ' colour must then be 3 or 4.
                                    If triangle3_3.Left + 30 = ctrl3.Left And triangle3_3.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else
                                            ' A mismatch on this side also undoes the snap and
                                            ' ends the handler.
                                            triangle3_3.Top = triangle3_2.Top
                                            triangle3_3.Left = triangle3_2.Left
                                            triangle3_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' Occupancy check for the third placement, with the same rule and self-exclusion as
            ' before.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    'triangle vide
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_3.Top = ctrl4.Top And triangle3_3.Left = ctrl4.Left And ctrl4.Name <> "triangle3_3" Then
                                    triangle3_3.Enabled = True
                                    triangle3_3.Top = triangle3_2.Top
                                    triangle3_3.Left = triangle3_2.Left
                                    triangle3_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            'compter les points
            If trg3 = 1 Then
                ' calcul3 pairs chiffre2h with chiffre1b in its first row and chiffre3d with
                ' chiffre1g in its second.
                Dim calcul3 As New calculseul

                calcul3.Show()

                ' The sign and ordering rules are the same as in the other windows.
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2h = 4 and chiffre1b = 6, the Else branch shows "6 - 4".
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Picks 1 or 2 to order the numbers for "x".
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    ' Larger value first for division.
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If


                ' The second row is shown when either side check on this path matched, since both
                ' set trd3.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        ' Larger of chiffre3d and chiffre1g goes first.
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g

                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        ' A new random order is drawn for this row.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        ' Division orders the numbers the same way as subtraction.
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

                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"

                    ElseIf operation = 4 Then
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

                ' A missing side gets "/" and a disabled result box.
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

                ' total is disabled when both extra rows are missing.
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ' The nombrechiffre prefix is applied to the first row and to any extra row that
                ' holds numbers.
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

        'si aucun triangle
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No placement took place, so the tile goes back to triangle3_2's position. Its
            ' Enabled state is left unchanged.
            triangle3_3.Top = triangle3_2.Top
            triangle3_3.Left = triangle3_2.Left

        End If

        ' compteur triangle

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter grows by one for each successful placement and is shown in compteur. The
            ' Exit Sub paths on a mismatch or an occupied spot never reach this point.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
