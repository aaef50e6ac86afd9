' Handles the button release on the triangle9_4 piece. A right release swaps it for triangle9_5. A
' left release tries to snap it beside a piece already placed in Panel1 and then checks that
' piece's neighbours. Placement is tried in three phases in a fixed order: anchor to the left,
' anchor to the right, then anchor above. A later phase runs only when the earlier ones set no trg
' flag. Colours and digits come back through the shared couleur1/couleur and chiffre/chiffreX
' fields around calls to couleur_triangle() and chiffrage(). A successful phase opens a calculseul
' window that pairs neighbour values with this piece's chiffre1g, chiffre1d and chiffre1h under
' the current operation, while any failed check sends the piece to triangle9_1's position and
' leaves.
Imports AxTransPicture
Imports System.Drawing.Drawing2D
Imports System.Media

Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs on every button release of triangle9_4. The trg, trd and trh flags and the chiffre
    ''' fields it writes are form fields, so they outlive each call and are shared with whatever
    ''' else on the form reads them.
    ''' </summary>
    Private Sub triangle9_4_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle9_4.MouseUpEvent
        ' A right-button release swaps in triangle9_5. The placement logic below does not run for
        ' triangle9_4 afterwards, because the handler leaves here.
        If e.button = 2 Then
            triangle9_4.Visible = False
            triangle9_5.Visible = True
            ' BringToFront raises triangle9_5 in the z-order, so pieces that overlap its spot do
            ' not cover it after the swap.
            triangle9_5.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only a left release clears the drag flag. A release with any other button value
            ' still falls through to the placement logic, with _mouseDown unchanged.
            _mouseDown = False
        End If

        ' All nine flags are cleared before any search. The phase gates and the calculation
        ' windows below test them, and a 1 left over from an earlier drop would otherwise skip a
        ' phase or fill a row that has no neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' dans socle1
        chiffre1g = 9
        ' These are this piece's own side values: chiffre1g is 9 (set just above), chiffre1d is 4
        ' and chiffre1h is 5. Each calculation row pairs one of them with the touching side of a
        ' neighbour, and which one depends on the phase.
        chiffre1d = 4
        chiffre1h = 5

        ' on verifie quel triangle a la meme position que triangle9_4  par rapp au triangle cache
        For a = 1 To 61

            ' Candidate anchors are the names triangleA_B with A from 1 to 61 and B in 1, 3 or 5.
            ' Names with the even suffixes 2, 4 and 6 are searched only by the overlap check
            ' further down.
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                ' Each candidate name is resolved by scanning every control in Panel1. A name with
                ' no matching control is just never matched, so gaps in the 1..61 range do
                ' nothing.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then


                        'positionnement portrait

                        If Not ctrl.Enabled And triangle9_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Only disabled controls count as placed anchors. The Top test accepts
                            ' a drop only when its top is more than one triangle1_1 height above
                            ' socle1; with socle1.Top 500 and a height of 53 it must be below 447.
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_3" gives "12_3" and couleur1 becomes "coul12_3d".
                            ' couleur is tested right after couleur_triangle(), so the call's
                            ' answer travels through those two fields.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()

                            ' This is a ±10 snap window centred 30 units right of the anchor. With
                            ' an anchor at Left 200, Top 100, a drop at Left 236, Top 95 gives
                            ' 236-230 = 6 and 95-100 = -5, both inside the window, so the piece
                            ' snaps to Left 230, Top 100.
                            If triangle9_4.Top - ctrl.Top <= 10 And triangle9_4.Top - ctrl.Top >= -10 And triangle9_4.Left - (ctrl.Left + 30) <= 10 And triangle9_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' Against the anchor's d side only couleur 3 or 4 is accepted. A
                                ' drop inside the window with any other value takes the branch
                                ' that sends it back.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage() is fed the same coul name through chiffre, and
                                    ' the d-side digit is read back from chiffred.
                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' The snap to the exact offset is required, because the
                                    ' neighbour searches that follow use exact equality on Top and
                                    ' Left rather than the ±10 window.
                                    triangle9_4.Top = ctrl.Top
                                    triangle9_4.Left = ctrl.Left + 30

                                    ' Disabling the piece marks it as placed. Every scan in this
                                    ' handler treats a disabled control as a fixed piece, so from
                                    ' here on triangle9_4 is itself a possible anchor or neighbour
                                    ' for later drops.
                                    triangle9_4.Enabled = False
                                    ' The loops keep running after a match. trg1 is the only thing
                                    ' that tells the socle2 and socle3 blocks and the calculation
                                    ' window that phase one succeeded.
                                    trg1 = 1

                                Else
                                    ' A drop close to an anchor but with the wrong couleur goes
                                    ' back to triangle9_1's position. The piece has not been
                                    ' disabled yet in this path, so Enabled is left alone, and
                                    ' Exit Sub skips both the window and the counter.
                                    triangle9_4.Top = triangle9_1.Top
                                    triangle9_4.Left = triangle9_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                    ' --------------------------------------------------------------------------------
                Next
            Next
        Next

        '  dans socle2

        If trg1 = 1 Then
            ' Second neighbour search for phase one. It is gated on trg1 because it compares
            ' against the snapped position, not the raw drop.
            For c = 1 To 61

                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then


                            'positionnement portrait

                            If Not ctrl2.Enabled Then
                                ' The piece to the right of triangle9_4 touches it with its g
                                ' side, so the g colour of each disabled candidate is looked up.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                ' The candidate must sit exactly 30 units to the right on the same
                                ' Top. With the piece snapped at Left 230, Top 100, only a control
                                ' at Left 260, Top 100 qualifies.
                                If triangle9_4.Left + 30 = ctrl2.Left And triangle9_4.Top = ctrl2.Top Then

                                    ' A g side accepts couleur 2 or 4, which is the same pair
                                    ' every phase uses for g sides.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()

                                        ' chiffre3g is read from chiffreg after chiffrage(). It is
                                        ' later shown against chiffre1d in the second calculation
                                        ' row.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A mismatch here undoes the snap. The piece returns to
                                        ' triangle9_1's position and is re-enabled, because it was
                                        ' disabled when it snapped and would otherwise still count
                                        ' as a placed piece in every scan that tests Not Enabled.
                                        triangle9_4.Top = triangle9_1.Top
                                        triangle9_4.Left = triangle9_1.Left
                                        triangle9_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' ---------------------------------------------------------------------------------------
        '  dans socle3

        If trg1 = 1 Then
            ' Third check for phase one, which looks for a placed piece directly above the snapped
            ' triangle9_4.
            For f = 1 To 61
                'réinitialisation de g
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                ' The piece above touches this one through its b side, so the b
                                ' colour is used.
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()

                                ' The candidate must be exactly 53 units higher on the same Left.
                                ' With a snapped Top of 100 and Left of 230, that is a control at
                                ' Top 47, Left 230.
                                If triangle9_4.Top - 53 = ctrl3.Top And triangle9_4.Left = ctrl3.Left Then

                                    ' A b side accepts couleur 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()

                                        ' chiffre4b holds the above-neighbour digit in phases one
                                        ' and two and is paired with chiffre1h, which is 5.
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        ' The undo is the same as for the right-hand neighbour:
                                        ' the piece is moved back and re-enabled, then the handler
                                        ' leaves before any window opens.
                                        triangle9_4.Top = triangle9_1.Top
                                        triangle9_4.Left = triangle9_1.Left
                                        triangle9_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                        '-----------------------------------------------------------------------------------------

                    Next
                Next
            Next
        End If

        'verification de la position du tri sur le pion
        For h = 1 To 61
            'reinitialisation de i
            For i = 2 To 6 Step 2

                ' Overlap check: the names with even suffixes include triangle9_4 itself, which is
                ' disabled after a snap. That is why the test below excludes its own name.
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If Not ctrl4.Enabled = True Then
                            ' An exact position match with another disabled piece means the spot
                            ' is already taken, so the piece is sent back and re-enabled. This
                            ' runs even when trg1 is 0, and then only an exact coincidence with
                            ' the unsnapped drop can trigger it.
                            If triangle9_4.Top = ctrl4.Top And triangle9_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle9_4" Then
                                triangle9_4.Enabled = True

                                triangle9_4.Top = triangle9_1.Top
                                triangle9_4.Left = triangle9_1.Left
                                triangle9_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next
        '--------------------------------------------------------------------------------------------------

        'ouverture de la forme calcul1
        If trg1 = 1 Then

            ' A new calculseul window is created and shown for each successful phase-one drop. Its
            ' labels are filled from here after Show.
            Dim vbccalc As New calculseul
            vbccalc.Show()
            ' Starting Timer2 and setting valide to "1" happen together whenever any of the three
            ' phases opens a window.
            Timer2.Enabled = True
            valide.Text = "1"

            'selon le calcul

            If operation = 1 Then
                ' Row one pairs the left anchor's d value with this piece's g value, 9. Addition
                ' keeps the anchor's value first.
                vbccalc.chiffre1.Text = chiffre2d
                vbccalc.chiffre2.Text = chiffre1g
                vbccalc.signe1.Text = "+"


            ElseIf operation = 2 Then

                ' Subtraction puts the value that compares greater first, so the row is not
                ' written smaller-minus-larger. With chiffre2d = 3 and chiffre1g = 9 the row reads
                ' 9 - 3.
                If chiffre2d > chiffre1g Then
                    vbccalc.chiffre1.Text = chiffre2d
                    vbccalc.chiffre2.Text = chiffre1g
                Else
                    vbccalc.chiffre1.Text = chiffre1g
                    vbccalc.chiffre2.Text = chiffre2d
                End If
                vbccalc.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2. For example, 0.3 gives 1.6 and so 1, while 0.8 gives 2.6 and so 2. The
                ' result only decides the order of the two factors.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then

                    vbccalc.chiffre1.Text = chiffre2d
                    vbccalc.chiffre2.Text = chiffre1g

                Else
                    vbccalc.chiffre1.Text = chiffre1g
                    vbccalc.chiffre2.Text = chiffre2d

                End If

                vbccalc.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same greater-first order as subtraction. With chiffre2d = 3
                ' the row reads 9 : 3.
                If chiffre2d > chiffre1g Then
                    vbccalc.chiffre1.Text = chiffre2d
                    vbccalc.chiffre2.Text = chiffre1g
                Else
                    vbccalc.chiffre1.Text = chiffre1g
                    vbccalc.chiffre2.Text = chiffre2d
                End If
                vbccalc.signe1.Text = ":"
            End If

            ' Row two is filled only when the right-hand neighbour was found. It pairs chiffre3g
            ' with chiffre1d, which is 4, using the same per-operation ordering as row one.
            If trd1 = 1 Then

                If operation = 1 Then

                    vbccalc.chiffre3.Text = chiffre3g
                    vbccalc.chiffre4.Text = chiffre1d
                    vbccalc.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        vbccalc.chiffre3.Text = chiffre3g
                        vbccalc.chiffre4.Text = chiffre1d
                    Else
                        vbccalc.chiffre3.Text = chiffre1d
                        vbccalc.chiffre4.Text = chiffre3g
                    End If
                    vbccalc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        vbccalc.chiffre3.Text = chiffre3g
                        vbccalc.chiffre4.Text = chiffre1d

                    Else
                        vbccalc.chiffre3.Text = chiffre1d
                        vbccalc.chiffre4.Text = chiffre3g
                    End If

                    vbccalc.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        vbccalc.chiffre3.Text = chiffre3g
                        vbccalc.chiffre4.Text = chiffre1d
                    Else
                        vbccalc.chiffre3.Text = chiffre1d
                        vbccalc.chiffre4.Text = chiffre3g
                    End If
                    vbccalc.signe2.Text = ":"
                End If
            End If


            ' Row three is filled only when a piece above was found. It pairs chiffre4b with
            ' chiffre1h, which is 5.
            If trh1 = 1 Then
                If operation = 1 Then
                    vbccalc.chiffre5.Text = chiffre4b
                    vbccalc.chiffre6.Text = chiffre1h
                    vbccalc.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        vbccalc.chiffre5.Text = chiffre4b
                        vbccalc.chiffre6.Text = chiffre1h
                    Else
                        vbccalc.chiffre5.Text = chiffre1h
                        vbccalc.chiffre6.Text = chiffre4b
                    End If
                    vbccalc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        vbccalc.chiffre5.Text = chiffre4b
                        vbccalc.chiffre6.Text = chiffre1h

                    Else
                        vbccalc.chiffre5.Text = chiffre1h
                        vbccalc.chiffre6.Text = chiffre4b
                    End If

                    vbccalc.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        vbccalc.chiffre5.Text = chiffre4b
                        vbccalc.chiffre6.Text = chiffre1h
                    Else
                        vbccalc.chiffre5.Text = chiffre1h
                        vbccalc.chiffre6.Text = chiffre4b
                    End If
                    vbccalc.signe3.Text = ":"
                End If

            End If
            ' A row without a neighbour shows "/" in both operands and its result, and its result
            ' box is disabled. The window therefore still opens when only row one holds values.
            If trd1 = 0 Then
                vbccalc.chiffre3.Text = "/"
                vbccalc.chiffre4.Text = "/"
                vbccalc.resultat2.Text = "/"
                vbccalc.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                vbccalc.chiffre5.Text = "/"
                vbccalc.chiffre6.Text = "/"
                vbccalc.resultat3.Text = "/"
                vbccalc.resultat3.Enabled = False
            End If

            ' total is disabled only when both optional rows are empty, leaving row one alone.
            If trd1 = 0 And trh1 = 0 Then
                vbccalc.total.Text = "/"
                vbccalc.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" on
            ' its two m labels. Rows marked "/" keep their m labels untouched.
            If chiffremultiple = 1 Then
                vbccalc.m1.Text = nombrechiffre & " x"
                vbccalc.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    vbccalc.m3.Text = nombrechiffre & " x"
                    vbccalc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    vbccalc.m5.Text = nombrechiffre & " x"
                    vbccalc.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' ----------------------------------------------------------------------------------------------------------
        '      2em phase gauche
        ' ------------------------------------------------------------------------------------------------------------

        If trg1 = 0 Then

            ' on verifie quel triangle a la meme position que triangle9_4  par rapp au triangle cache
            For a = 1 To 61

                ' Phase two runs only when phase one found no anchor. It looks for a placed piece
                ' to the right of the drop, using the same candidate names.
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            'positionnement portrait

                            If Not ctrl.Enabled And triangle9_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor here lies 30 units to the right, so it touches
                                ' triangle9_4 through its g side.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()

                                ' The ±10 window is centred on the anchor's Left - 30. With an
                                ' anchor at Left 200, Top 100, a drop at Left 165, Top 104 gives 5
                                ' and 4, so the piece snaps to Left 170, Top 100.
                                If triangle9_4.Top - ctrl.Top <= 10 And triangle9_4.Top - ctrl.Top >= -10 And triangle9_4.Left - (ctrl.Left - 30) <= 10 And triangle9_4.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()

                                        chiffre2g = chiffreg
                                        triangle9_4.Top = ctrl.Top
                                        triangle9_4.Left = ctrl.Left - 30

                                        triangle9_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this phase, and the flag reset at
                                        ' the top of the handler does not touch it.
                                        gauche = 1

                                    Else
                                        ' As in phase one, a near drop with the wrong couleur
                                        ' returns to triangle9_1's position. Enabled is left as
                                        ' is, because the piece has not been disabled on this
                                        ' path.
                                        triangle9_4.Top = triangle9_1.Top
                                        triangle9_4.Left = triangle9_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                        ' --------------------------------------------------------------------------------
                    Next
                Next
            Next

            '  dans socle2

            If trg2 = 1 Then
                ' Left-hand neighbour search, mirroring phase one's right-hand search. It compares
                ' against the snapped position.
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then


                                'positionnement portrait

                                If Not ctrl2.Enabled Then
                                    ' The piece 30 units to the left touches through its d side,
                                    ' so its d colour is checked and couleur 3 or 4 is required.
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    ' With the piece snapped at Left 170, Top 100, only a control
                                    ' at Left 140, Top 100 qualifies.
                                    If triangle9_4.Left - 30 = ctrl2.Left And triangle9_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()

                                            ' chiffre3d comes from chiffred and is paired with
                                            ' chiffre1g, which is 9, in row two of this phase's
                                            ' window.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' A mismatch undoes the snap and re-enables the piece,
                                            ' since it was disabled when it snapped in this phase.
                                            triangle9_4.Top = triangle9_1.Top
                                            triangle9_4.Left = triangle9_1.Left
                                            triangle9_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' ---------------------------------------------------------------------------------------
            '  dans socle3

            If trg2 = 1 Then
                For f = 1 To 61
                    'réinitialisation de g
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()

                                    ' This is the same above-neighbour test as in phase one, with
                                    ' the same 53-unit offset and couleur pair. It writes the same
                                    ' chiffre4b field.
                                    If triangle9_4.Top - 53 = ctrl3.Top And triangle9_4.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()

                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            ' The piece returns to triangle9_1's position and is
                                            ' re-enabled, and the handler leaves before the second
                                            ' window opens.
                                            triangle9_4.Top = triangle9_1.Top
                                            triangle9_4.Left = triangle9_1.Left
                                            triangle9_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                            '-----------------------------------------------------------------------------------------

                        Next
                    Next
                Next
            End If


            'verification de la position du tri sur le pion
            For h = 1 To 61
                'reinitialisation de i
                For i = 2 To 6 Step 2

                    ' The overlap check is repeated for phase two. It also runs when trg2 is 0,
                    ' where only an exact coincidence with the raw drop triggers it.
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If Not ctrl4.Enabled = True Then
                                If triangle9_4.Top = ctrl4.Top And triangle9_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle9_4" Then
                                    triangle9_4.Enabled = True

                                    triangle9_4.Top = triangle9_1.Top
                                    triangle9_4.Left = triangle9_1.Left
                                    triangle9_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            '--------------------------------------------------------------------------------------------------

            ' ne reconnait pas le socle1 dans le else car si trg2<> et trg3<>1

            If trg2 = 1 Then

                ' Second calculation window. Row one pairs chiffre2g with chiffre1d (4), row two
                ' pairs chiffre3d with chiffre1g (9), and row three pairs chiffre4b with chiffre1h
                ' (5).
                Dim vbccalc2 As New calculseul
                vbccalc2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                'selon le calcul

                If operation = 1 Then
                    vbccalc2.chiffre1.Text = chiffre2g
                    vbccalc2.chiffre2.Text = chiffre1d
                    vbccalc2.signe1.Text = "+"


                ElseIf operation = 2 Then

                    ' Greater-first order as before: with chiffre2g = 7 against chiffre1d = 4 the
                    ' row reads 7 - 4, and with chiffre2g = 2 it reads 4 - 2.
                    If chiffre2g > chiffre1d Then
                        vbccalc2.chiffre1.Text = chiffre2g
                        vbccalc2.chiffre2.Text = chiffre1d
                    Else
                        vbccalc2.chiffre1.Text = chiffre1d
                        vbccalc2.chiffre2.Text = chiffre2g
                    End If
                    vbccalc2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' Each call to Randomize reseeds from the system timer before drawing, and the
                    ' 1-or-2 result again only swaps the factor order.
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        vbccalc2.chiffre1.Text = chiffre2g
                        vbccalc2.chiffre2.Text = chiffre1d

                    Else
                        vbccalc2.chiffre1.Text = chiffre1d
                        vbccalc2.chiffre2.Text = chiffre2g

                    End If

                    vbccalc2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        vbccalc2.chiffre1.Text = chiffre2g
                        vbccalc2.chiffre2.Text = chiffre1d
                    Else
                        vbccalc2.chiffre1.Text = chiffre1d
                        vbccalc2.chiffre2.Text = chiffre2g
                    End If
                    vbccalc2.signe1.Text = ":"
                End If

                ' Row two of this window is filled only when the left-hand neighbour was found.
                If trd2 = 1 Then

                    If operation = 1 Then

                        vbccalc2.chiffre3.Text = chiffre3d
                        vbccalc2.chiffre4.Text = chiffre1g
                        vbccalc2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            vbccalc2.chiffre3.Text = chiffre3d
                            vbccalc2.chiffre4.Text = chiffre1g
                        Else
                            vbccalc2.chiffre3.Text = chiffre1g
                            vbccalc2.chiffre4.Text = chiffre3d
                        End If
                        vbccalc2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            vbccalc2.chiffre3.Text = chiffre3d
                            vbccalc2.chiffre4.Text = chiffre1g

                        Else
                            vbccalc2.chiffre3.Text = chiffre1g
                            vbccalc2.chiffre4.Text = chiffre3d
                        End If

                        vbccalc2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            vbccalc2.chiffre3.Text = chiffre3d
                            vbccalc2.chiffre4.Text = chiffre1g
                        Else
                            vbccalc2.chiffre3.Text = chiffre1g
                            vbccalc2.chiffre4.Text = chiffre3d
                        End If
                        vbccalc2.signe2.Text = ":"
                    End If
                End If


                ' Row three of this window is filled only when a piece above was found.
                If trh2 = 1 Then
                    If operation = 1 Then
                        vbccalc2.chiffre5.Text = chiffre4b
                        vbccalc2.chiffre6.Text = chiffre1h
                        vbccalc2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            vbccalc2.chiffre5.Text = chiffre4b
                            vbccalc2.chiffre6.Text = chiffre1h
                        Else
                            vbccalc2.chiffre5.Text = chiffre1h
                            vbccalc2.chiffre6.Text = chiffre4b
                        End If
                        vbccalc2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            vbccalc2.chiffre5.Text = chiffre4b
                            vbccalc2.chiffre6.Text = chiffre1h

                        Else
                            vbccalc2.chiffre5.Text = chiffre1h
                            vbccalc2.chiffre6.Text = chiffre4b
                        End If

                        vbccalc2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            vbccalc2.chiffre5.Text = chiffre4b
                            vbccalc2.chiffre6.Text = chiffre1h
                        Else
                            vbccalc2.chiffre5.Text = chiffre1h
                            vbccalc2.chiffre6.Text = chiffre4b
                        End If
                        vbccalc2.signe3.Text = ":"
                    End If

                End If
                ' Empty rows get "/" and a disabled result box, as in the first window.
                If trd2 = 0 Then
                    vbccalc2.chiffre3.Text = "/"
                    vbccalc2.chiffre4.Text = "/"
                    vbccalc2.resultat2.Text = "/"
                    vbccalc2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    vbccalc2.chiffre5.Text = "/"
                    vbccalc2.chiffre6.Text = "/"
                    vbccalc2.resultat3.Text = "/"
                    vbccalc2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    vbccalc2.total.Text = "/"
                    vbccalc2.total.Enabled = False
                End If


                ' The m labels are written only for row one and the rows that were filled.
                If chiffremultiple = 1 Then
                    vbccalc2.m1.Text = nombrechiffre & " x"
                    vbccalc2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        vbccalc2.m3.Text = nombrechiffre & " x"
                        vbccalc2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        vbccalc2.m5.Text = nombrechiffre & " x"
                        vbccalc2.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If


        '---------------------------------------------------------------------
        '       3em phase
        '-------------------------------------------------------------------

        If trg1 = 0 And trg2 = 0 Then


            ' Phase three runs only when neither side anchor was found. It looks for a placed
            ' piece directly above the drop.
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            'positionnement portrait

                            If Not ctrl.Enabled And triangle9_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor above touches this piece through its b side.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()

                                ' The window is centred 53 units below the anchor. With an anchor
                                ' at Top 100, Left 200, a drop at Top 158, Left 197 gives
                                ' 158-100-53 = 5 and -3, so the piece snaps to Top 153, Left 200.
                                If triangle9_4.Top - ctrl.Top - 53 <= 10 And triangle9_4.Top - ctrl.Top - 53 >= -10 And triangle9_4.Left - ctrl.Left <= 10 And triangle9_4.Left - ctrl.Left >= -10 Then

                                    ' A b side accepts couleur 1 or 4 here too. The digit read
                                    ' next goes to chiffre2b for row one.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()

                                        chiffre2b = chiffreb
                                        ' The exact snap 53 below the anchor lets the side
                                        ' searches that follow compare with plain equality.
                                        triangle9_4.Top = ctrl.Top + 53
                                        triangle9_4.Left = ctrl.Left

                                        triangle9_4.Enabled = False
                                        ' trg3 gates the two side searches and the third window.
                                        ' It is also what lets the counter at the end grow for
                                        ' this phase.
                                        trg3 = 1

                                    Else
                                        ' The piece returns to triangle9_1's position without
                                        ' touching Enabled, because no snap has happened yet on
                                        ' this path.
                                        triangle9_4.Top = triangle9_1.Top
                                        triangle9_4.Left = triangle9_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                        ' --------------------------------------------------------------------------------
                    Next
                Next
            Next


            '  dans socle2

            If trg3 = 1 Then
                ' With the anchor above, the side neighbours are searched next, starting with the
                ' one 30 units to the left, which touches through its d side.
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then


                                'positionnement portrait

                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    ' With the piece snapped at Left 200, Top 153, only a control
                                    ' at Left 170, Top 153 qualifies.
                                    If triangle9_4.Left - 30 = ctrl2.Left And triangle9_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()

                                            ' chiffre3d is filled here just as in phase two and is
                                            ' paired with chiffre1g in row two.
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            ' A mismatch undoes the phase-three snap and
                                            ' re-enables the piece.
                                            triangle9_4.Top = triangle9_1.Top
                                            triangle9_4.Left = triangle9_1.Left
                                            triangle9_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' ---------------------------------------------------------------------------------------
            '  dans socle3

            If trg3 = 1 Then
                ' Next comes the neighbour 30 units to the right, which touches through its g
                ' side. In this phase its digit goes to chiffre4g, not chiffre4b.
                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    ' With the piece snapped at Left 200, Top 153, only a control
                                    ' at Left 230, Top 153 qualifies.
                                    If triangle9_4.Left + 30 = ctrl3.Left And triangle9_4.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()

                                            ' chiffre4g is later paired with chiffre1d, which is
                                            ' 4, in row three of the third window.
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else

                                            ' A mismatch undoes the snap and re-enables the piece
                                            ' before leaving.
                                            triangle9_4.Top = triangle9_1.Top
                                            triangle9_4.Left = triangle9_1.Left
                                            triangle9_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            'verification de la position du tri sur le pion
            For h = 1 To 61
                'reinitialisation de i
                For i = 2 To 6 Step 2

                    ' Final overlap check. A placed even-suffix piece at exactly the same spot
                    ' sends triangle9_4 back.
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle9_4.Top = ctrl4.Top And triangle9_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle9_4" Then
                                    triangle9_4.Enabled = True

                                    triangle9_4.Top = triangle9_1.Top
                                    triangle9_4.Left = triangle9_1.Left
                                    triangle9_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '--------------------------------------------------------------------------------------------------

            ' ne reconnait pas le socle1 dans le else car si trg2<> et trg3<>1

            If trg3 = 1 Then

                ' Third calculation window. Row one pairs chiffre2b with chiffre1h (5), row two
                ' pairs chiffre3d with chiffre1g (9), and row three pairs chiffre4g with chiffre1d
                ' (4).
                Dim vbccalc3 As New calculseul
                vbccalc3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                'selon le calcul

                If operation = 1 Then
                    vbccalc3.chiffre1.Text = chiffre2b
                    vbccalc3.chiffre2.Text = chiffre1h
                    vbccalc3.signe1.Text = "+"


                ElseIf operation = 2 Then

                    ' Greater-first order as before: with chiffre2b = 8 against chiffre1h = 5 the
                    ' row reads 8 - 5.
                    If chiffre2b > chiffre1h Then
                        vbccalc3.chiffre1.Text = chiffre2b
                        vbccalc3.chiffre2.Text = chiffre1h
                    Else
                        vbccalc3.chiffre1.Text = chiffre1h
                        vbccalc3.chiffre2.Text = chiffre2b
                    End If
                    vbccalc3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        vbccalc3.chiffre1.Text = chiffre2b
                        vbccalc3.chiffre2.Text = chiffre1h

                    Else
                        vbccalc3.chiffre1.Text = chiffre1h
                        vbccalc3.chiffre2.Text = chiffre2b

                    End If

                    vbccalc3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        vbccalc3.chiffre1.Text = chiffre2b
                        vbccalc3.chiffre2.Text = chiffre1h
                    Else
                        vbccalc3.chiffre1.Text = chiffre1h
                        vbccalc3.chiffre2.Text = chiffre2b
                    End If
                    vbccalc3.signe1.Text = ":"
                End If


                ' Row two of this window is filled only when the left-hand neighbour was found.
                If trd3 = 1 Then

                    If operation = 1 Then

                        vbccalc3.chiffre3.Text = chiffre3d
                        vbccalc3.chiffre4.Text = chiffre1g
                        vbccalc3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            vbccalc3.chiffre3.Text = chiffre3d
                            vbccalc3.chiffre4.Text = chiffre1g
                        Else
                            vbccalc3.chiffre3.Text = chiffre1g
                            vbccalc3.chiffre4.Text = chiffre3d
                        End If
                        vbccalc3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            vbccalc3.chiffre3.Text = chiffre3d
                            vbccalc3.chiffre4.Text = chiffre1g

                        Else
                            vbccalc3.chiffre3.Text = chiffre1g
                            vbccalc3.chiffre4.Text = chiffre3d
                        End If

                        vbccalc3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            vbccalc3.chiffre3.Text = chiffre3d
                            vbccalc3.chiffre4.Text = chiffre1g
                        Else
                            vbccalc3.chiffre3.Text = chiffre1g
                            vbccalc3.chiffre4.Text = chiffre3d
                        End If
                        vbccalc3.signe2.Text = ":"
                    End If
                End If


                ' Row three of this window is filled only when the right-hand neighbour was found.
                If trh3 = 1 Then
                    If operation = 1 Then
                        vbccalc3.chiffre5.Text = chiffre4g
                        vbccalc3.chiffre6.Text = chiffre1d
                        vbccalc3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            vbccalc3.chiffre5.Text = chiffre4g
                            vbccalc3.chiffre6.Text = chiffre1d
                        Else
                            vbccalc3.chiffre5.Text = chiffre1d
                            vbccalc3.chiffre6.Text = chiffre4g
                        End If
                        vbccalc3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            vbccalc3.chiffre5.Text = chiffre4g
                            vbccalc3.chiffre6.Text = chiffre1d

                        Else
                            vbccalc3.chiffre5.Text = chiffre1d
                            vbccalc3.chiffre6.Text = chiffre4g
                        End If

                        vbccalc3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            vbccalc3.chiffre5.Text = chiffre4g
                            vbccalc3.chiffre6.Text = chiffre1d
                        Else
                            vbccalc3.chiffre5.Text = chiffre1d
                            vbccalc3.chiffre6.Text = chiffre4g
                        End If
                        vbccalc3.signe3.Text = ":"
                    End If

                End If
                ' Empty rows get "/" and a disabled result box, as in the other windows.
                If trd3 = 0 Then
                    vbccalc3.chiffre3.Text = "/"
                    vbccalc3.chiffre4.Text = "/"
                    vbccalc3.resultat2.Text = "/"
                    vbccalc3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    vbccalc3.chiffre5.Text = "/"
                    vbccalc3.chiffre6.Text = "/"
                    vbccalc3.resultat3.Text = "/"
                    vbccalc3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    vbccalc3.total.Text = "/"
                    vbccalc3.total.Enabled = False
                End If


                ' The m labels follow the same rule as in the other two windows.
                If chiffremultiple = 1 Then
                    vbccalc3.m1.Text = nombrechiffre & " x"
                    vbccalc3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        vbccalc3.m3.Text = nombrechiffre & " x"
                        vbccalc3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        vbccalc3.m5.Text = nombrechiffre & " x"
                        vbccalc3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If


        '-----------------------------------------------------------------------------
        '           quand il n'y a pas  de trg on remet le tri a sa place
        '-----------------------------------------------------------------------------

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            ' No phase found an anchor, so the piece goes back to triangle9_1's position. No snap
            ' happened in this call, so this call never disabled it.
            triangle9_4.Top = triangle9_1.Top
            triangle9_4.Left = triangle9_1.Left

        End If

        'incrémenter le compteur de triangle
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter grows once per successful drop. Every rejection path above leaves
            ' through Exit Sub before reaching this point, so rejected drops are never counted.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
