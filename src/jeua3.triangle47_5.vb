' Handles the mouse release over the puzzle piece triangle47_5. A right-button release swaps it
' for triangle47_6; any other release tries to snap it against a piece already placed in Panel1
' and, on success, opens a calculseul window filled from the numbers on the touching faces. Three
' passes run in order, each only if the earlier ones found no anchor: first with the anchor 30 px
' to its left, then 30 px to its right, then 53 px below, each with a 10 px snapping tolerance.
' After a snap, exact-position scans collect further neighbours, and a clash check against
' odd-suffixed placed pieces can undo the move. Colour codes come from couleur_triangle through
' couleur1 and couleur, and face numbers from chiffrage through chiffre, all shared fields that
' must be set before each call.
Imports System.Media
Imports System.IO.IsolatedStorage
Imports System.Deployment.Application
Partial Public Class jeua3
    ''' <summary>
    ''' Buttons are read from e.button as 1 for the left button and 2 for the right, following the
    ''' TransPicture control's event arguments.
    ''' </summary>
    Private Sub triangle47_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle47_5.MouseUpEvent
        Dim calcul As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul

        ' The right button swaps this face for triangle47_6. The rest of the handler does not run
        ' for triangle47_5 after the swap.
        If e.button = 2 Then

            ' Neither control is moved here, so triangle47_6 appears wherever it already sits;
            ' BringToFront keeps it above overlapping pieces in Panel1.
            triangle47_5.Visible = False
            triangle47_6.Visible = True
            triangle47_6.BringToFront()
            Exit Sub

        End If

        ' Only a left release clears _mouseDown; a release of any other button except 2 still goes
        ' through all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not declared in this handler, so they must be cleared on every release;
        ' otherwise a flag left at 1 by an earlier drop would open windows or count a placement
        ' that did not happen now. trg marks an anchor found, trd a side neighbour, trh a vertical
        ' neighbour, for passes 1 to 3.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own numbers: chiffre1g pairs with the piece touching its left side,
        ' chiffre1d with the one on its right, chiffre1b with the one 53 px away vertically.
        chiffre1g = 3
        chiffre1d = 7
        chiffre1b = 2

        'places disponibles à gauche pour le premier calcul

        For a = 1 To 61

            ' Only even suffixes 2, 4 and 6 are searched as anchors, so 61 × 3 = 183 candidate
            ' names, each compared against every control in Panel1.
            For b = 2 To 6 Step 2

                ' For example a = 12 and b = 4 builds "triangle12_4".
                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                ' The loop does not stop after a match, so later controls are still tested against
                ' the piece's new, snapped position.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control counts as a placed piece. It must also sit more than
                        ' one triangle1_1 height above socle1's top; with socle1.Top 400 and a
                        ' height of 53, only Tops below 347 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' "triangle" is 8 characters, so Mid from position 9 keeps the rest of
                            ' the name: "triangle12_4" gives "12_4" and couleur1 becomes
                            ' "coul12_4d".
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"

                            ' couleur is read right after this call, so couleur1 has to be set
                            ' first.
                            couleur_triangle()

                            ' Matches when triangle47_5 was dropped within 10 px of the spot 30 px
                            ' right of the anchor. Anchor at Top 100, Left 200 and drop at Top
                            ' 106, Left 222 give differences 6 and -8, so it matches.
                            If triangle47_5.Top - ctrl.Top <= 10 And triangle47_5.Top - ctrl.Top >= -10 And triangle47_5.Left - (ctrl.Left + 30) <= 10 And triangle47_5.Left - (ctrl.Left + 30) >= -10 Then


                                ' Only colour codes 2 and 4 are accepted on this face; any other
                                ' code sends the piece back and leaves the handler, so no window
                                ' opens and the counter is unchanged.
                                If couleur = 2 Or couleur = 4 Then

                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"

                                    ' chiffrage works from chiffre, and chiffred is copied at once
                                    ' into chiffre2d before any later call can overwrite it.
                                    chiffrage() : chiffre2d = chiffred

                                    ' Snaps to the exact offset, so with the example above the
                                    ' piece lands at Top 100, Left 230. The neighbour scans below
                                    ' rely on these exact values.
                                    triangle47_5.Top = ctrl.Top
                                    triangle47_5.Left = ctrl.Left + 30
                                    ' Disabling the piece makes it pass the same Enabled = False
                                    ' test the scans use to recognise placed pieces.
                                    triangle47_5.Enabled = False

                                    trg1 = 1

                                Else

                                    ' Goes back to triangle47_2's position, without changing
                                    ' Enabled.
                                    triangle47_5.Top = triangle47_2.Top
                                    triangle47_5.Left = triangle47_2.Left
                                    Exit Sub

                                End If

                            End If

                        End If

                    End If

                Next ctrl

            Next b

        Next a

        'places disponibles à droite pour le premier calcul

        If trg1 = 1 Then

            ' The right-hand scan runs only after a successful anchor snap, so it can compare
            ' positions exactly with no tolerance.
            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            ' The odd-numbered triangle47_5 is never among these even names, so it
                            ' cannot be taken for its own neighbour.
                            If ctrl2.Enabled = False Then


                                ' The right-hand neighbour's left face is read, so the suffix is
                                ' "g".
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"

                                couleur_triangle()

                                ' The neighbour must sit exactly 30 px to the right on the same
                                ' row; with triangle47_5 at Left 230 that is Left 260.
                                If triangle47_5.Left + 30 = ctrl2.Left And triangle47_5.Top = ctrl2.Top Then


                                    ' The left face accepts codes 1 and 4, unlike the 2 and 4
                                    ' accepted on the anchor's right face.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                        ' The result is read from chiffreg here, because the "g"
                                        ' face was requested.
                                        chiffrage() : chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        ' A rejected neighbour undoes the whole placement: the
                                        ' piece goes back to triangle47_2's position, is enabled
                                        ' again so it is no longer treated as placed, and no
                                        ' window opens.
                                        triangle47_5.Top = triangle47_2.Top
                                        triangle47_5.Left = triangle47_2.Left
                                        triangle47_5.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next ctrl2

                Next d

            Next c

        End If

        'places disponibles en bas pour le premier calcul

        If trg1 = 1 Then

            ' The vertical scan also needs the anchor snap first; it runs whether or not a
            ' right-hand neighbour was found.
            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"

                                couleur_triangle()

                                ' The neighbour must be exactly 53 px lower in the same column,
                                ' for example Top 153 when triangle47_5 is at Top 100.
                                If triangle47_5.Top + 53 = ctrl3.Top And triangle47_5.Left = ctrl3.Left Then


                                    ' Any code from 1 to 4 is accepted on this face; other values
                                    ' reject the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"

                                        ' Stored in chiffre4h, which the second pass also writes,
                                        ' so the value shown is always the one from the latest
                                        ' scan.
                                        chiffrage() : chiffre4h = chiffreh

                                        trh1 = 1

                                    Else

                                        ' Same rollback as the right-hand scan.
                                        triangle47_5.Top = triangle47_2.Top
                                        triangle47_5.Left = triangle47_2.Left
                                        triangle47_5.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next ctrl3

                Next g

            Next f

        End If

        'remises en place

        For h = 1 To 61

            ' Odd suffixes 1, 3 and 5 are checked for clashes. This runs whether or not an anchor
            ' was found, and before any window is opened, so a clash cancels the window and the
            ' counter increment.
            For i = 1 To 5 Step 2

                ' For example h = 12, i = 3 gives "triangle12_3".
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then


                            ' The name test matters because triangle47_5 is itself odd-numbered
                            ' and disabled after a snap, so it would otherwise match its own
                            ' position and always be sent back.
                            If triangle47_5.Top = ctrl4.Top And triangle47_5.Left = ctrl4.Left And ctrl4.Name <> "triangle47_5" Then

                                triangle47_5.Enabled = True
                                triangle47_5.Top = triangle47_2.Top
                                triangle47_5.Left = triangle47_2.Left
                                triangle47_5.Enabled = True

                                ' Leaving here skips the window and the counter, even if
                                ' neighbours were already recorded.
                                Exit Sub

                            End If

                        End If

                    End If

                Next ctrl4

            Next i

        Next h

        ' One window per successful anchor. Its fields are filled after Show, so they are set on
        ' the live instance.
        If trg1 = 1 Then

            calcul = New calculseul

            calcul.Show()

            ' operation picks both the sign and the order of the two numbers in each row; a value
            ' other than 1 to 4 leaves row one unfilled.
            If operation = 1 Then

                ' Row one pairs the anchor's number with this piece's left number, chiffre1g.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' The larger value goes first so the difference is never negative: chiffre2d 5
                ' with chiffre1g 3 gives "5 - 3", and chiffre2d 2 gives "3 - 2". On a tie the else
                ' branch puts chiffre1g first, which shows the same number twice anyway.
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
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies from
                ' 1 up to 3 and Int yields 1 or 2. Rnd 0.3 gives 1.6, so mul is 1; Rnd 0.7 gives
                ' 2.4, so mul is 2. The order of the factors is picked at random.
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

                ' Division also puts the larger value first, so chiffre2d 6 with chiffre1g 3 gives
                ' "6 : 3".
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = ":"

            End If

            ' Row two exists only when a right-hand neighbour was found, and pairs its "g" number
            ' with this piece's chiffre1d, using the same ordering rules as row one.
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

            ' Row three exists only when a neighbour 53 px below was found, and pairs chiffre4h
            ' with chiffre1b.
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

            ' A missing neighbour row shows "/" in its numbers and result, and its result box is
            ' disabled.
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

            ' When only row one exists, the total box is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then

                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If

            ' With chiffremultiple at 1, each filled row's number labels get the prefix
            ' nombrechiffre followed by " x"; nombrechiffre 10 gives "10 x". m1 and m2 are always
            ' set because row one always exists here.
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

        ' The second pass runs only when the first found no anchor; here the anchor lies to the
        ' right of triangle47_5.
        If trg1 = 0 Then

            'places disponibles à gauche pour le deuxième calcul

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            ' Same placed-piece and height filter as in the first pass.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor's left face is read this time, because triangle47_5
                                ' touches it from the left.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"

                                couleur_triangle()


                                ' Matches within 10 px of the spot 30 px left of the anchor.
                                ' Anchor at Left 200 and drop at Left 165 gives 165 - 170 = -5, so
                                ' it matches.
                                If triangle47_5.Top - ctrl.Top <= 10 And triangle47_5.Top - ctrl.Top >= -10 And triangle47_5.Left - (ctrl.Left - 30) <= 10 And triangle47_5.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"

                                        ' The anchor's number goes into chiffre2g, and row one
                                        ' later pairs it with this piece's right number,
                                        ' chiffre1d.
                                        chiffrage() : chiffre2g = chiffreg

                                        triangle47_5.Top = ctrl.Top
                                        ' With the example above, the piece snaps to Left 170.
                                        triangle47_5.Left = ctrl.Left - 30
                                        triangle47_5.Enabled = False

                                        ' gauche is only ever set, never cleared, in this handler.
                                        trg2 = 1 : gauche = 1

                                    Else

                                        triangle47_5.Top = triangle47_2.Top
                                        triangle47_5.Left = triangle47_2.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next ctrl

                Next b

            Next a

            'places disponibles à droite pour le deuxième calcul

            If trg2 = 1 Then

                ' The side scan now looks to the left, since the anchor occupies the right.
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    ' The neighbour on the left touches with its right face, so
                                    ' the suffix is "d".
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"

                                    couleur_triangle()

                                    ' The neighbour must sit exactly 30 px to the left on the same
                                    ' row: Left 140 when triangle47_5 is at Left 170.
                                    If triangle47_5.Left - 30 = ctrl2.Left And triangle47_5.Top = ctrl2.Top Then

                                        ' Codes 2 and 4 are accepted, as for the first pass's
                                        ' anchor.
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            ' The neighbour's number goes into chiffre3d, and row
                                            ' two pairs it with chiffre1g.
                                            chiffrage() : chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            triangle47_5.Top = triangle47_2.Top
                                            triangle47_5.Left = triangle47_2.Left
                                            triangle47_5.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next ctrl2

                    Next d

                Next c

            End If

            'places disponibles en bas pour le deuxième calcul

            If trg2 = 1 Then

                ' The vertical scan has the same 53 px rule as in the first pass.
                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"

                                    couleur_triangle()

                                    ' Same test as in the first pass: exactly 53 px lower in the
                                    ' same column.
                                    If triangle47_5.Top + 53 = ctrl3.Top And triangle47_5.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"

                                            ' chiffre4h here is the value that calcul2's third row
                                            ' will show.
                                            chiffrage() : chiffre4h = chiffreh

                                            trh2 = 1

                                        Else

                                            triangle47_5.Top = triangle47_2.Top
                                            triangle47_5.Left = triangle47_2.Left
                                            triangle47_5.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next ctrl3

                    Next g

                Next f

            End If

            'remises en place

            For h = 1 To 61

                ' Same clash check as in the first pass, for the second-pass snap.
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle47_5.Top = ctrl4.Top And triangle47_5.Left = ctrl4.Left And ctrl4.Name <> "triangle47_5" Then

                                    triangle47_5.Enabled = True
                                    triangle47_5.Top = triangle47_2.Top
                                    triangle47_5.Left = triangle47_2.Left
                                    triangle47_5.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next ctrl4

                Next i

            Next h

            ' Fills a second calculseul window with the same layout rules, but with the anchor's
            ' "g" number against chiffre1d in row one.
            If trg2 = 1 Then

                calcul2 = New calculseul

                calcul2.Show()

                If operation = 1 Then

                    ' Row one: the anchor's number comes first for addition, then this piece's
                    ' right number.
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then

                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d

                    Else

                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g

                    End If

                    calcul2.signe1.Text = "-"

                ElseIf operation = 3 Then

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

                ' Row two uses the left-hand neighbour's chiffre3d against this piece's chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then

                        ' For addition the neighbour's number comes first, then chiffre1g.
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g

                        Else

                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d

                        End If

                        calcul2.signe2.Text = "-"

                    ElseIf operation = 3 Then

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

                ' Row three is identical to the first pass: chiffre4h against chiffre1b.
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

                ' Placeholders and disabled boxes, as for the first window.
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

        ' The third pass runs only when neither side anchor was found; the anchor then lies 53 px
        ' below triangle47_5.
        If trg1 = 0 And trg2 = 0 Then

            'places disponibles à gauche pour le troisieme calcul

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            ' Same placed-piece and height filter as in the earlier passes.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The "h" face of the anchor is read, since the piece sits above
                                ' it.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"

                                couleur_triangle()

                                ' Adding 53 compares the drop against the spot 53 px above the
                                ' anchor. Anchor at Top 300, Left 200 and drop at Top 250, Left
                                ' 205 give 3 and 5, so it matches and the piece snaps to Top 247,
                                ' Left 200.
                                If triangle47_5.Top - ctrl.Top + 53 <= 10 And triangle47_5.Top - ctrl.Top + 53 >= -10 And triangle47_5.Left - ctrl.Left <= 10 And triangle47_5.Left - ctrl.Left >= -10 Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"

                                        chiffrage() : chiffre2h = chiffreh

                                        ' With the example above, Top becomes 247.
                                        triangle47_5.Top = ctrl.Top - 53
                                        triangle47_5.Left = ctrl.Left
                                        triangle47_5.Enabled = False

                                        trg3 = 1

                                    Else

                                        triangle47_5.Top = triangle47_2.Top
                                        triangle47_5.Left = triangle47_2.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next ctrl

                Next b

            Next a

            'places disponibles à droite pour le troisieme calcul

            If trg3 = 1 Then

                ' With the anchor below, this scan checks the left side for a neighbour and reads
                ' its "d" face.
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"

                                    couleur_triangle()

                                    ' The neighbour must sit exactly 30 px to the left on the same
                                    ' row.
                                    If triangle47_5.Left - 30 = ctrl2.Left And triangle47_5.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            ' This value feeds calcul3's second row against
                                            ' chiffre1g.
                                            chiffrage() : chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            triangle47_5.Top = triangle47_2.Top
                                            triangle47_5.Left = triangle47_2.Left
                                            triangle47_5.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next ctrl2

                    Next d

                Next c

            End If

            'places disponibles en bas pour le troisieme calcul

            If trg3 = 1 Then

                ' Despite its heading, this scan checks exactly 30 px to the right on the same row
                ' and reads that neighbour's "g" face with codes 1 and 4.
                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"

                                    couleur_triangle()

                                    ' For example Left 230 when triangle47_5 is at Left 200.
                                    If triangle47_5.Left + 30 = ctrl3.Left And triangle47_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"

                                            ' A match stores chiffre3g and raises trd3, the same
                                            ' flag that the previous scan raises.
                                            chiffrage() : chiffre3g = chiffreg

                                            trd3 = 1

                                        Else

                                            triangle47_5.Top = triangle47_2.Top
                                            triangle47_5.Left = triangle47_2.Left
                                            triangle47_5.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next ctrl3

                    Next g

                Next f

            End If

            'remises en place

            For h = 1 To 61

                ' Same clash check against odd-suffixed placed pieces.
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle47_5.Top = ctrl4.Top And triangle47_5.Left = ctrl4.Left And ctrl4.Name <> "triangle47_5" Then

                                    triangle47_5.Enabled = True
                                    triangle47_5.Top = triangle47_2.Top
                                    triangle47_5.Left = triangle47_2.Left
                                    triangle47_5.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next ctrl4

                Next i

            Next h

            ' Row one of the third window pairs the lower anchor's chiffre2h with this piece's
            ' chiffre1b.
            If trg3 = 1 Then

                calcul3 = New calculseul

                calcul3.Show()

                If operation = 1 Then

                    ' For addition the anchor's number comes first, then chiffre1b.
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then

                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b

                    Else

                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h

                    End If

                    calcul3.signe1.Text = "-"

                ElseIf operation = 3 Then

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

                    If chiffre2h > chiffre1b Then

                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b

                    Else

                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h

                    End If

                    calcul3.signe1.Text = ":"

                End If

                ' Row two shows chiffre3d against chiffre1g, with the same ordering rules as the
                ' other windows.
                If trd3 = 1 Then

                    If operation = 1 Then

                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g

                        Else

                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d

                        End If

                        calcul3.signe2.Text = "-"

                    ElseIf operation = 3 Then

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

                ' Placeholders and disabled boxes, as for the other windows.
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

                ' Prefix labels follow the same rule as the first window.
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

        ' The counter goes up once per successful anchor, no matter how many neighbours were
        ' found. Only one of the three flags can be 1, because each pass runs only when the
        ' earlier ones failed.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' With no anchor in any pass, for example when the piece is dropped far from every placed
        ' piece, it returns to triangle47_2's position and keeps its current Enabled state.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle47_5.Top = triangle47_2.Top
            triangle47_5.Left = triangle47_2.Left

        End If

    End Sub

End Class
