' Handles the release of the draggable tile triangle14_4 on Panel1. A right click swaps it for
' triangle14_5; any other release tries to attach it to a disabled, odd-suffixed tile, searching
' first for one on its left, then on its right, then above it. Each accepted anchor is followed by
' exact-position checks for up to two more neighbours, and every touching edge must pass a colour
' test (set couleur1, call couleur_triangle, read couleur) before its number is fetched (set
' chiffre, call chiffrage). The form-level flags trg/trd/trh and the chiffre fields carry these
' results into a new calculseul window whose rows are filled according to operation. A rejected or
' unanchored drop puts the tile back at triangle14_1's position, and an accepted one increments
' compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse button release over the tile. After the right-click branch, each Exit
    ''' Sub moves the tile back to triangle14_1's position and leaves before any calculseul window
    ''' is created, so a rejected drop never opens an exercise or reaches the counter update at the
    ''' end.
    ''' </summary>
    Private Sub triangle14_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle14_4.MouseUpEvent

        ' A right click swaps this tile for triangle14_5 and brings that one to the front. The
        ' placement logic below does not run for triangle14_4.
        If e.button = 2 Then
            triangle14_4.Visible = False
            triangle14_5.Visible = True
            triangle14_5.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown. A release with any other button except 2 still runs all
        ' the placement logic below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are cleared on each release because they are form-level state that steers
        ' the rest of this handler. trg1, trg2 and trg3 record which anchor search succeeded, and
        ' trd and trh record which follow-up neighbour checks matched. Values left over from an
        ' earlier drop would otherwise pick the wrong branch or fill extra exercise rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers of this tile. In the exercises built below, chiffre1g is
        ' paired with a neighbour's d-suffixed number, chiffre1d with a g-suffixed one and
        ' chiffre1h with a b-suffixed one. For example, in the first case an anchor whose d number
        ' is 4 yields the pair 4 and 6.
        chiffre1g = 6
        chiffre1d = 6
        chiffre1h = 9


        '*****************************************************************************************
        '***************************** CASES ^ POSITION BASSE ************************************
        '*****************************************************************************************

        For a = 1 To 61
            ' Odd suffixes 1, 3 and 5 are the candidates in this scan, so triangle14_4, with its
            ' even suffix, is never tested against itself as an anchor. Even-suffixed tiles are
            ' examined separately in the overlap check further down.
            For b = 1 To 5 Step 2
                ' Builds a name such as triangle14_3 for each of the 61 × 3 = 183 combinations and
                ' walks every control in Panel1 looking for it, so the search costs one full pass
                ' over Panel1.Controls per generated name.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a tile already placed on the board. The
                        ' height test stops snapping while the tile sits too close to socle1: with
                        ' socle1.Top at 500 and triangle1_1.Height at 50, a tile at Top 460 fails
                        ' 460 < 450 and is not anchored by this pass.
                        If ctrl.Enabled = False And triangle14_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid(triangle, 9, 12) skips the eight-character prefix triangle and
                            ' keeps the suffix, so triangle14_3 gives coul14_3d. couleur1 must be
                            ' assigned before couleur_triangle is called, and couleur is only read
                            ' after that call, so these two lines must stay in this order.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()


                            ' The drop is accepted within 10 pixels either way of the slot just
                            ' right of the placed tile, at (ctrl.Left + 30, ctrl.Top). For a
                            ' placed tile at Left 200 and Top 100, a drop at Left 236 and Top 95
                            ' gives offsets 6 and -5 and qualifies, while Left 245 gives 15 and
                            ' does not.
                            If triangle14_4.Top - ctrl.Top <= 10 And triangle14_4.Top - ctrl.Top >= -10 And triangle14_4.Left - (ctrl.Left + 30) <= 10 And triangle14_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only codes 3 and 4 accept the tile on this edge. Any other value
                                ' rejects the whole drop at once instead of letting the scan try
                                ' other tiles.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre gets the same name as couleur1 before chiffrage is
                                    ' called. chiffred is read straight after the call and kept in
                                    ' chiffre2d, the first operand of row one in this case.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to the exact slot is what makes the later checks
                                    ' work, because the follow-up neighbour checks and the overlap
                                    ' check compare coordinates with strict equality. Those
                                    ' comparisons hold only once the tile sits precisely at
                                    ' ctrl.Left + 30 and ctrl.Top.
                                    triangle14_4.Top = ctrl.Top
                                    triangle14_4.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the same
                                    ' test the scans apply to other tiles. The loop is not left
                                    ' after a match, so any later tile in the scan that also meets
                                    ' the distance and height tests is evaluated against the new
                                    ' position.
                                    triangle14_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong code on the facing edge sends the tile to
                                    ' triangle14_1's position and ends the handler. The right-side
                                    ' and above searches are then never tried for this drop.
                                    triangle14_4.Top = triangle14_1.Top
                                    triangle14_4.Left = triangle14_1.Left
                                    Exit Sub
                                End If


                            End If
                        End If

                    End If
                Next
            Next
        Next
        '_______________________________AVEC GROUPE DROITE

        If trg1 = 1 Then

            ' This runs only after an anchor on the left was accepted. Now that the tile sits on
            ' the grid, any placed odd-suffixed tile directly to its right must also present a
            ' matching edge.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' For this neighbour the g-suffixed code is tested, with the
                                ' suffix cut out of the name in the same way as for the anchor.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' This is an exact match with no tolerance: the neighbour must sit
                                ' 30 pixels right of the snapped tile on the same row. A tile at
                                ' Left 230 and Top 100 needs a placed tile at Left 260 and Top
                                ' 100.
                                If triangle14_4.Left + 30 = ctrl2.Left And triangle14_4.Top = ctrl2.Top Then
                                    ' Codes 1 and 4 pass. A mismatch sends the tile back and sets
                                    ' Enabled to True, undoing the placement mark set when it
                                    ' snapped so it can be dragged again.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        ' trd1 switches on the second exercise row, which pairs
                                        ' chiffre3g with this tile's chiffre1d.
                                        trd1 = 1
                                    Else
                                        triangle14_4.Top = triangle14_1.Top
                                        triangle14_4.Left = triangle14_1.Left
                                        triangle14_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

        End If

        '_____________________________AVEC GROUPE HAUT

        If trg1 = 1 Then

            ' This is the same follow-up for a placed tile directly above, at the same Left and 53
            ' pixels higher. For example, a tile at Top 100 needs a placed tile at Top 47.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                ' The b-suffixed code of the tile above is tested here, and codes
                                ' 2 and 4 pass.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle14_4.Top - 53 = ctrl3.Top And triangle14_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        ' trh1 switches on the third exercise row, pairing
                                        ' chiffre4b with chiffre1h.
                                        trh1 = 1
                                    Else
                                        triangle14_4.Top = triangle14_1.Top
                                        triangle14_4.Left = triangle14_1.Left
                                        triangle14_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If
                    Next
                Next
            Next
        End If

        '**************TROUVER BLANC***********************

        For h = 1 To 61
            ' This overlap check scans even suffixes 2, 4 and 6 for a placed tile at exactly the
            ' same Top and Left as triangle14_4. It sits outside the trg1 test, so it also runs
            ' when no left anchor was found. In that case, dropping the tile squarely on a placed
            ' even-suffixed tile returns it before the other two anchor searches are tried.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Not applies to the whole comparison, so the last term reads Not
                            ' (ctrl4.Name = "triangle14_4"). This excludes the tile itself, which
                            ' shares its own coordinates and is disabled once snapped.
                            If triangle14_4.Top = ctrl4.Top And triangle14_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle14_4" = True Then
                                ' Re-enabling removes the placement mark so the tile can be picked
                                ' up again. The handler then exits before any exercise window
                                ' exists or the counter changes.
                                triangle14_4.Enabled = True
                                triangle14_4.Top = triangle14_1.Top
                                triangle14_4.Left = triangle14_1.Left
                                triangle14_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' An exercise window is built only after all checks for the left anchor have passed. A new
        ' calculseul instance is created for each accepted drop and shown before its fields are
        ' filled.
        If trg1 = 1 Then
            Dim multiplication As New calculseul
            multiplication.Show()

            ' operation sets the exercise type shared by all three rows. Value 1 fills the pair in
            ' a fixed order with a plus sign, 2 and 4 put the larger number first, and 3 picks the
            ' order at random.
            If operation = 1 Then 'addition
                multiplication.chiffre1.Text = chiffre2d
                multiplication.chiffre2.Text = chiffre1g
                multiplication.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger value goes first. With chiffre2d at 4 and chiffre1g at 6, chiffre1
                ' shows 6 and chiffre2 shows 4. On equal values the Else branch runs, which
                ' displays the same two numbers either way.
                If chiffre2d > chiffre1g Then
                    multiplication.chiffre1.Text = chiffre2d
                    multiplication.chiffre2.Text = chiffre1g
                Else
                    multiplication.chiffre1.Text = chiffre1g
                    multiplication.chiffre2.Text = chiffre2d
                End If
                multiplication.signe1.Text = "-"


            ElseIf operation = 3 Then

                ' Randomize reseeds Rnd from the system timer, and Rnd returns a value in [0, 1),
                ' so Int(2 * Rnd() + 1) is 1 or 2 with equal odds. For Rnd = 0.73 it gives
                ' Int(2.46) = 2, which puts chiffre1g first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    multiplication.chiffre1.Text = chiffre2d
                    multiplication.chiffre2.Text = chiffre1g
                Else
                    multiplication.chiffre1.Text = chiffre1g
                    multiplication.chiffre2.Text = chiffre2d
                End If

                multiplication.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction; only the sign text
                ' differs.
                If chiffre2d > chiffre1g Then
                    multiplication.chiffre1.Text = chiffre2d
                    multiplication.chiffre2.Text = chiffre1g
                Else
                    multiplication.chiffre1.Text = chiffre1g
                    multiplication.chiffre2.Text = chiffre2d
                End If
                multiplication.signe1.Text = ":"
            End If
            '_______________________CHIFFRE 2___________________________

            If trd1 = 1 Then
                ' Row two follows the same per-operation rules as row one, with chiffre3g from the
                ' right-hand neighbour against this tile's chiffre1d.
                If operation = 1 Then 'addition
                    multiplication.chiffre3.Text = chiffre3g
                    multiplication.chiffre4.Text = chiffre1d
                    multiplication.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        multiplication.chiffre3.Text = chiffre3g
                        multiplication.chiffre4.Text = chiffre1d
                    Else
                        multiplication.chiffre3.Text = chiffre1d
                        multiplication.chiffre4.Text = chiffre3g
                    End If
                    multiplication.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        multiplication.chiffre3.Text = chiffre3g
                        multiplication.chiffre4.Text = chiffre1d
                    Else
                        multiplication.chiffre3.Text = chiffre1d
                        multiplication.chiffre4.Text = chiffre3g
                    End If

                    multiplication.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        multiplication.chiffre3.Text = chiffre3g
                        multiplication.chiffre4.Text = chiffre1d
                    Else
                        multiplication.chiffre3.Text = chiffre1d
                        multiplication.chiffre4.Text = chiffre3g
                    End If
                    multiplication.signe2.Text = ":"
                End If
            End If
            '_______________________________________CHIFFRE 3__________________________________________

            If trh1 = 1 Then
                ' Row three pairs chiffre4b from the tile above with chiffre1h, ordered the same
                ' way.
                If operation = 1 Then 'addition
                    multiplication.chiffre5.Text = chiffre4b
                    multiplication.chiffre6.Text = chiffre1h
                    multiplication.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        multiplication.chiffre5.Text = chiffre4b
                        multiplication.chiffre6.Text = chiffre1h
                    Else
                        multiplication.chiffre5.Text = chiffre1h
                        multiplication.chiffre6.Text = chiffre4b
                    End If
                    multiplication.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        multiplication.chiffre5.Text = chiffre4b
                        multiplication.chiffre6.Text = chiffre1h
                    Else
                        multiplication.chiffre5.Text = chiffre1h
                        multiplication.chiffre6.Text = chiffre4b
                    End If

                    multiplication.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        multiplication.chiffre5.Text = chiffre4b
                        multiplication.chiffre6.Text = chiffre1h
                    Else
                        multiplication.chiffre5.Text = chiffre1h
                        multiplication.chiffre6.Text = chiffre4b
                    End If
                    multiplication.signe3.Text = ":"
                End If
            End If


            ' Rows without a matched neighbour are filled with / and their result boxes disabled
            ' so they cannot be answered. When both rows are missing, the total box is disabled as
            ' well, leaving row one as the whole exercise.
            If trd1 = 0 Then

                multiplication.chiffre3.Text = "/"
                multiplication.chiffre4.Text = "/"
                multiplication.resultat2.Text = "/"
                multiplication.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                multiplication.chiffre5.Text = "/"
                multiplication.chiffre6.Text = "/"
                multiplication.resultat3.Text = "/"
                multiplication.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                multiplication.total.Text = "/"
                multiplication.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x". With nombrechiffre at 3, m1 reads "3 x". Labels of blanked rows
            ' are left untouched.
            If chiffremultiple = 1 Then
                multiplication.m1.Text = nombrechiffre & " x"
                multiplication.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    multiplication.m3.Text = nombrechiffre & " x"
                    multiplication.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    multiplication.m5.Text = nombrechiffre & " x"
                    multiplication.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        '********************************SI ABSENCE BON VERT DROITE
        If trg1 = 0 Then
            '***********************AVEC GROUPE GAUCHE
            For a = 1 To 61
                ' This second search runs only when no left anchor was accepted. The tile now
                ' looks for a placed tile on its right, using the same name scan and height test
                ' as before.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle14_4.Top < socle1.Top - triangle1_1.Height Then

                                ' Here the anchor's g-suffixed code is tested, since the anchor
                                ' lies to the tile's right.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target slot is 30 pixels left of the placed tile, at
                                ' (ctrl.Left - 30, ctrl.Top), with the same ±10 tolerance. A
                                ' placed tile at Left 200 and Top 100 catches drops with Left 160
                                ' to 180 and Top 90 to 110.
                                If triangle14_4.Top - ctrl.Top <= 10 And triangle14_4.Top - ctrl.Top >= -10 And triangle14_4.Left - (ctrl.Left - 30) <= 10 And triangle14_4.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Codes 1 and 4 accept this edge. The number from chiffreg is
                                    ' stored in chiffre2g, the first operand of row one for this
                                    ' case.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle14_4.Top = ctrl.Top
                                        triangle14_4.Left = ctrl.Left - 30
                                        triangle14_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 on this path alone; the other two
                                        ' anchor searches leave it unchanged.
                                        gauche = 1
                                    Else
                                        triangle14_4.Top = triangle14_1.Top
                                        triangle14_4.Left = triangle14_1.Left
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This follow-up looks for a placed tile exactly 30 pixels to the tile's left. Its
            ' d-suffixed code must be 3 or 4, and its number goes into chiffre3d for row two.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle14_4.Left - 30 = ctrl2.Left And triangle14_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle14_4.Top = triangle14_1.Top
                                            triangle14_4.Left = triangle14_1.Left
                                            triangle14_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next

            End If

            '***********************AVEC GROUPE HAUT

            If trg2 = 1 Then

                ' This follow-up looks for a tile exactly 53 pixels above, as in the first case.
                ' Its b-suffixed code must be 2 or 4, and its number goes into chiffre4b for row
                ' three.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle14_4.Top - 53 = ctrl3.Top And triangle14_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle14_4.Top = triangle14_1.Top
                                            triangle14_4.Left = triangle14_1.Left
                                            triangle14_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If


                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated because this branch may have snapped the tile to a new
            ' position. It runs even when trg2 is 0.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle14_4.Top = ctrl4.Top And triangle14_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle14_4" = True Then
                                    triangle14_4.Enabled = True
                                    triangle14_4.Top = triangle14_1.Top
                                    triangle14_4.Left = triangle14_1.Left
                                    triangle14_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' For the right-side anchor, row one pairs chiffre2g with chiffre1d, row two chiffre3d
            ' with chiffre1g, and row three chiffre4b with chiffre1h. The per-operation ordering
            ' matches the first window.
            If trg2 = 1 Then
                Dim multiplication2 As New calculseul
                multiplication2.Show()

                If operation = 1 Then 'addition
                    multiplication2.chiffre1.Text = chiffre2g
                    multiplication2.chiffre2.Text = chiffre1d
                    multiplication2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2g at 7 and chiffre1d at 6, the larger 7 goes into chiffre1 and
                    ' 6 into chiffre2.
                    If chiffre2g > chiffre1d Then
                        multiplication2.chiffre1.Text = chiffre2g
                        multiplication2.chiffre2.Text = chiffre1d
                    Else
                        multiplication2.chiffre1.Text = chiffre1d
                        multiplication2.chiffre2.Text = chiffre2g
                    End If
                    multiplication2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        multiplication2.chiffre1.Text = chiffre2g
                        multiplication2.chiffre2.Text = chiffre1d
                    Else
                        multiplication2.chiffre1.Text = chiffre1d
                        multiplication2.chiffre2.Text = chiffre2g
                    End If

                    multiplication2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        multiplication2.chiffre1.Text = chiffre2g
                        multiplication2.chiffre2.Text = chiffre1d
                    Else
                        multiplication2.chiffre1.Text = chiffre1d
                        multiplication2.chiffre2.Text = chiffre2g
                    End If
                    multiplication2.signe1.Text = ":"
                End If

                '_______________________CHIFFRE 2___________________________

                If trd2 = 1 Then
                    If operation = 1 Then 'addition
                        multiplication2.chiffre3.Text = chiffre3d
                        multiplication2.chiffre4.Text = chiffre1g
                        multiplication2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            multiplication2.chiffre3.Text = chiffre3d
                            multiplication2.chiffre4.Text = chiffre1g
                        Else
                            multiplication2.chiffre3.Text = chiffre1g
                            multiplication2.chiffre4.Text = chiffre3d
                        End If

                        multiplication2.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            multiplication2.chiffre3.Text = chiffre3d
                            multiplication2.chiffre4.Text = chiffre1g
                        Else
                            multiplication2.chiffre3.Text = chiffre1g
                            multiplication2.chiffre4.Text = chiffre3d
                        End If

                        multiplication2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            multiplication2.chiffre3.Text = chiffre3d
                            multiplication2.chiffre4.Text = chiffre1g
                        Else
                            multiplication2.chiffre3.Text = chiffre1g
                            multiplication2.chiffre4.Text = chiffre3d
                        End If

                        multiplication2.signe2.Text = ":"
                    End If
                End If

                '_______________________________________CHIFFRE 3__________________________________________

                If trh2 = 1 Then
                    If operation = 1 Then 'addition
                        multiplication2.chiffre5.Text = chiffre4b
                        multiplication2.chiffre6.Text = chiffre1h
                        multiplication2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            multiplication2.chiffre5.Text = chiffre4b
                            multiplication2.chiffre6.Text = chiffre1h
                        Else
                            multiplication2.chiffre5.Text = chiffre1h
                            multiplication2.chiffre6.Text = chiffre4b
                        End If

                        multiplication2.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            multiplication2.chiffre5.Text = chiffre4b
                            multiplication2.chiffre6.Text = chiffre1h
                        Else
                            multiplication2.chiffre5.Text = chiffre1h
                            multiplication2.chiffre6.Text = chiffre4b
                        End If

                        multiplication2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            multiplication2.chiffre5.Text = chiffre4b
                            multiplication2.chiffre6.Text = chiffre1h
                        Else
                            multiplication2.chiffre5.Text = chiffre1h
                            multiplication2.chiffre6.Text = chiffre4b
                        End If
                        multiplication2.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked and disabled as in the first window, based on trd2 and
                ' trh2.
                If trd2 = 0 Then

                    multiplication2.chiffre3.Text = "/"
                    multiplication2.chiffre4.Text = "/"
                    multiplication2.resultat2.Text = "/"
                    multiplication2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    multiplication2.chiffre5.Text = "/"
                    multiplication2.chiffre6.Text = "/"
                    multiplication2.resultat3.Text = "/"
                    multiplication2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    multiplication2.total.Text = "/"
                    multiplication2.total.Enabled = False
                End If

                ' The " x" prefixes follow the same rule as before, limited to the rows this
                ' anchor filled.
                If chiffremultiple = 1 Then
                    multiplication2.m1.Text = nombrechiffre & " x"
                    multiplication2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        multiplication2.m3.Text = nombrechiffre & " x"
                        multiplication2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        multiplication2.m5.Text = nombrechiffre & " x"
                        multiplication2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If


        '*******************************************SI ABSENCE DE BON ROUGE GAUCHE

        If trg1 = 0 And trg2 = 0 Then
            '*************************************************HAUT GAUCHE
            For a = 1 To 61
                ' This third search runs only when neither side anchor was found. The tile now
                ' looks for a placed tile directly above it.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle14_4.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor's b-suffixed code is tested, since the anchor lies
                                ' above the tile.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Subtracting 53 compares the tile with the slot under the anchor,
                                ' at (ctrl.Left, ctrl.Top + 53), within 10 pixels. An anchor at
                                ' Top 100 and Left 200 accepts a drop at Top 158 and Left 195,
                                ' since 158 - 100 - 53 = 5 and 195 - 200 = -5.
                                If triangle14_4.Top - ctrl.Top - 53 <= 10 And triangle14_4.Top - ctrl.Top - 53 >= -10 And triangle14_4.Left - ctrl.Left <= 10 And triangle14_4.Left - ctrl.Left >= -10 Then

                                    ' Codes 2 and 4 accept this edge, and the number is stored in
                                    ' chiffre2b for row one.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        ' The tile is set exactly 53 pixels under the anchor so
                                        ' the exact-position neighbour checks below can match.
                                        triangle14_4.Top = ctrl.Top + 53
                                        triangle14_4.Left = ctrl.Left
                                        triangle14_4.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle14_4.Top = triangle14_1.Top
                                        triangle14_4.Left = triangle14_1.Left
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next
                Next
            Next

            '***********************AVEC GROUPE HAUT GAUCHE


            If trg3 = 1 Then
                ' In this case the follow-ups look sideways rather than upward. The first is a
                ' tile 30 pixels to the left whose d-suffixed code must be 3 or 4; its number goes
                ' into chiffre3d and sets trd3 for row two.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle14_4.Left - 30 = ctrl2.Left And triangle14_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle14_4.Top = triangle14_1.Top
                                            triangle14_4.Left = triangle14_1.Left
                                            triangle14_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The second is a tile 30 pixels to the right whose g-suffixed code must be 1 or 4.
            ' Its number goes into chiffre4g and sets trh3, so here row three holds a side
            ' neighbour rather than one above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle14_4.Left + 30 = ctrl3.Left And triangle14_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle14_4.Top = triangle14_1.Top
                                            triangle14_4.Left = triangle14_1.Left
                                            triangle14_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '************************************TROUVER BLANC**********************

            For h = 1 To 61
                ' The overlap check is repeated for the position set by this third search.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle14_4.Top = ctrl4.Top And triangle14_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle14_4" = True Then
                                    triangle14_4.Enabled = True
                                    triangle14_4.Top = triangle14_1.Top
                                    triangle14_4.Left = triangle14_1.Left
                                    triangle14_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row one pairs chiffre2b with chiffre1h, row two chiffre3d with chiffre1g, and row
            ' three chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim multiplication As New calculseul
                multiplication.Show()

                If operation = 1 Then 'addition
                    multiplication.chiffre1.Text = chiffre2b
                    multiplication.chiffre2.Text = chiffre1h
                    multiplication.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        multiplication.chiffre1.Text = chiffre2b
                        multiplication.chiffre2.Text = chiffre1h
                    Else
                        multiplication.chiffre1.Text = chiffre1h
                        multiplication.chiffre2.Text = chiffre2b
                    End If

                    multiplication.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        multiplication.chiffre1.Text = chiffre2b
                        multiplication.chiffre2.Text = chiffre1h
                    Else
                        multiplication.chiffre1.Text = chiffre1h
                        multiplication.chiffre2.Text = chiffre2b
                    End If

                    multiplication.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        multiplication.chiffre1.Text = chiffre2b
                        multiplication.chiffre2.Text = chiffre1h
                    Else
                        multiplication.chiffre1.Text = chiffre1h
                        multiplication.chiffre2.Text = chiffre2b
                    End If
                    multiplication.signe1.Text = ":"
                End If

                '_______________________CHIFFRE 2___________________________

                If trd3 = 1 Then
                    ' Row two uses chiffre3d from the left-hand neighbour against this tile's
                    ' chiffre1g.
                    If operation = 1 Then 'addition
                        multiplication.chiffre3.Text = chiffre3d
                        multiplication.chiffre4.Text = chiffre1g
                        multiplication.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            multiplication.chiffre3.Text = chiffre3d
                            multiplication.chiffre4.Text = chiffre1g
                        Else
                            multiplication.chiffre3.Text = chiffre1g
                            multiplication.chiffre4.Text = chiffre3d
                        End If
                        multiplication.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            multiplication.chiffre3.Text = chiffre3d
                            multiplication.chiffre4.Text = chiffre1g

                        Else
                            multiplication.chiffre3.Text = chiffre1g
                            multiplication.chiffre4.Text = chiffre3d
                        End If

                        multiplication.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            multiplication.chiffre3.Text = chiffre3d
                            multiplication.chiffre4.Text = chiffre1g
                        Else
                            multiplication.chiffre3.Text = chiffre1g
                            multiplication.chiffre4.Text = chiffre3d
                        End If
                        multiplication.signe2.Text = ":"
                    End If
                End If
                '_______________________________________CHIFFRE 3__________________________________________

                If trh3 = 1 Then
                    ' Row three uses chiffre4g from the right-hand neighbour against chiffre1d,
                    ' unlike the other two windows where it comes from a tile above.
                    If operation = 1 Then 'addition
                        multiplication.chiffre5.Text = chiffre4g
                        multiplication.chiffre6.Text = chiffre1d
                        multiplication.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            multiplication.chiffre5.Text = chiffre4g
                            multiplication.chiffre6.Text = chiffre1d
                        Else
                            multiplication.chiffre5.Text = chiffre1d
                            multiplication.chiffre6.Text = chiffre4g
                        End If
                        multiplication.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            multiplication.chiffre5.Text = chiffre4g
                            multiplication.chiffre6.Text = chiffre1d

                        Else
                            multiplication.chiffre5.Text = chiffre1d
                            multiplication.chiffre6.Text = chiffre4g
                        End If

                        multiplication.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            multiplication.chiffre5.Text = chiffre4g
                            multiplication.chiffre6.Text = chiffre1d
                        Else
                            multiplication.chiffre5.Text = chiffre1d
                            multiplication.chiffre6.Text = chiffre4g
                        End If
                        multiplication.signe3.Text = ":"
                    End If
                End If


                ' Missing rows are blanked and disabled based on trd3 and trh3, and the total box
                ' is disabled too when both are missing.
                If trd3 = 0 Then
                    multiplication.chiffre3.Text = "/"
                    multiplication.chiffre4.Text = "/"
                    multiplication.resultat2.Text = "/"
                    multiplication.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    multiplication.chiffre5.Text = "/"
                    multiplication.chiffre6.Text = "/"
                    multiplication.resultat3.Text = "/"
                    multiplication.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    multiplication.total.Text = "/"
                    multiplication.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    multiplication.m1.Text = nombrechiffre & " x"
                    multiplication.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        multiplication.m3.Text = nombrechiffre & " x"
                        multiplication.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        multiplication.m5.Text = nombrechiffre & " x"
                        multiplication.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' No search accepted an anchor, so the tile returns to triangle14_1's position. Enabled is
        ' not changed here, because no search in this call set it to False.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle14_4.Top = triangle14_1.Top
            triangle14_4.Left = triangle14_1.Left
        End If
        ' Every rejection left the handler through Exit Sub, so only a drop whose anchor passed
        ' the neighbour and overlap checks gets here. compteurtriangle therefore counts accepted
        ' placements, and compteur displays the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
