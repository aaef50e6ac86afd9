' Handles the mouse release on the draggable piece triangle16_4 inside Panel1. A right click swaps
' it for triangle16_5, while any other release tries to attach it beside a piece already placed.
' Three placements are tried in turn, each only if the ones before found nothing: to the right of
' a placed piece, to its left, then below it. Each attempt first looks for one anchor within 10
' pixels and snaps to it, then checks the two other sides for exact neighbours, accepting a side
' only when couleur_triangle() returns a matching code. A rejected side sends the piece back to
' triangle16_1's spot; an accepted placement opens a calculseul window pairing each touching
' edge's values and adds one to the counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Handles the release in stages that share the form-level flags trg*, trd* and trh*. Each
    ''' stage reads flags set by the stages before it, so the order of the blocks below matters. Any
    ''' early Exit Sub skips the counter update at the end.
    ''' </summary>
    Private Sub triangle16_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle16_4.MouseUpEvent


        ' In these ActiveX mouse events button 2 is the right button and 1 the left. The placement
        ' logic below does not run for the right button, since its branch leaves the handler.
        If e.button = 2 Then


            ' Swaps the visible piece for triangle16_5, which takes over in the same panel while
            ' this one is hidden.
            triangle16_4.Visible = False
            triangle16_5.Visible = True

            ' Raises triangle16_5 in the z-order so it draws above any control overlapping it in
            ' the panel.
            triangle16_5.BringToFront()
            Exit Sub

        End If

        If e.button = 1 Then


            ' Only button 1 clears _mouseDown. A button code other than 1 or 2 leaves the flag as
            ' it was but still runs the placement code below.
            _mouseDown = False

        End If
        ' Every result flag starts at 0. Later stages set a flag to 1 only on an accepted match,
        ' and the end of the handler reads them to choose the window contents and whether to count
        ' the piece.
        trg1 = 0

        trd1 = 0

        trh1 = 0

        trg2 = 0

        trd2 = 0

        trh2 = 0

        trg3 = 0

        trd3 = 0

        trh3 = 0

        ' These are the piece's own fixed edge values for its g, d and h sides. Each is later
        ' paired in the window with the value of the neighbour edge that touches it.
        chiffre1g = 8

        chiffre1d = 2

        chiffre1h = 5

        ' First attempt, which places the piece to the right of an anchor. It builds the 183 names
        ' triangle1_1 to triangle61_5 with odd suffixes and compares each against every control in
        ' Panel1. Only disabled controls count, which is the state this handler gives a piece once
        ' it snaps.
        For a = 1 To 61

            For b = 1 To 5 Step 2

                triangle = ("triangle") & a & "_" & b

                For Each ctrl In Me.Panel1.Controls

                    If ctrl.Name = triangle Then


                        ' The anchor is only considered while the piece's Top lies more than one
                        ' triangle1_1 height above socle1. For example, with socle1 at Top 400 and
                        ' a height of 50, a drop at Top 360 matches nothing here.
                        If ctrl.Enabled = False And triangle16_4.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle16_3" gives the key "coul16_3d", which names the anchor's d
                            ' side.
                            couleur1 = ("coul") & Mid(triangle, 9, 12) & ("d")

                            ' Runs for every disabled piece the loop reaches, before the range
                            ' test, so couleur always belongs to the ctrl being examined when it
                            ' is checked.
                            couleur_triangle()


                            ' Accepts a drop within 10 pixels of the spot 30 pixels to the
                            ' anchor's right. For an anchor at Left 100 and Top 200, a drop at
                            ' Left 137 and Top 195 gives differences 7 and -5, so it matches.
                            If triangle16_4.Top - ctrl.Top <= 10 And triangle16_4.Top - ctrl.Top >= -10 And triangle16_4.Left - (ctrl.Left + 30) <= 10 And triangle16_4.Left - (ctrl.Left + 30) >= -10 Then


                                ' Only codes 3 and 4 let the piece sit on the anchor's right. Any
                                ' other code rejects the drop, even though the position matched.
                                If couleur = 3 Or couleur = 4 Then


                                    chiffre = ("coul") & Mid(triangle, 9, 12) & ("d")

                                    ' chiffre is set just before the call, and the value for this
                                    ' side is read back from chiffred and kept in chiffre2d for
                                    ' the window.
                                    chiffrage()

                                    chiffre2d = chiffred


                                    ' Snapping to exact coordinates lets the neighbour and
                                    ' occupancy scans below compare positions with plain equality.
                                    ' The loops keep running after a match, so a later anchor in
                                    ' range of the new position is tested as well.
                                    triangle16_4.Top = ctrl.Top

                                    triangle16_4.Left = ctrl.Left + 30

                                    ' Disabled marks the piece as placed. This is the same test
                                    ' the scans apply to other pieces.
                                    triangle16_4.Enabled = False

                                    trg1 = 1

                                Else

                                    ' Wrong code: the piece jumps back to triangle16_1's position
                                    ' and the handler ends without opening a window or counting.
                                    triangle16_4.Top = triangle16_1.Top

                                    triangle16_4.Left = triangle16_1.Left

                                    Exit Sub


                                End If

                            End If

                        End If

                    End If

                Next ctrl

            Next b

        Next a

        ' Looks for a placed piece exactly 30 pixels to the right of the snapped piece, whose g
        ' side touches the piece's d side. No tolerance is needed because the piece now sits on
        ' exact coordinates.
        If trg1 = 1 Then
            '========================================TRIANGLE DROIT=====================================================================================================================
            For c = 1 To 61

                For d = 1 To 5 Step 2

                    triangle2 = ("triangle") & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then


                            If ctrl2.Enabled = False Then


                                couleur1 = ("coul") & Mid(triangle2, 9, 12) & ("g")

                                couleur_triangle()

                                ' With the piece at Left 130 and Top 200, only a neighbour at
                                ' exactly Left 160 and Top 200 qualifies.
                                If triangle16_4.Left + 30 = ctrl2.Left And triangle16_4.Top = ctrl2.Top Then


                                    ' A right-hand neighbour must report code 2 or 4; any other
                                    ' code undoes the whole placement.
                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = ("coul") & Mid(triangle2, 9, 12) & ("g")

                                        chiffrage()


                                        ' Stored for the second row of the window, where it is
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg


                                        trd1 = 1


                                    Else


                                        ' Besides moving the piece back, this re-enables it,
                                        ' because the snap above had disabled it.
                                        triangle16_4.Top = triangle16_1.Top

                                        triangle16_4.Left = triangle16_1.Left

                                        triangle16_4.Enabled = True


                                        Exit Sub


                                    End If

                                End If

                            End If

                        End If

                    Next ctrl2

                Next d

            Next c


        End If
        '========================================TRIANGLE HAUT=====================================================================================================================

        If trg1 = 1 Then

            ' Looks for a placed piece exactly 53 pixels higher in the same column and reads its b
            ' side, which later pairs with the piece's h value.
            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = ("triangle") & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 Then


                            If ctrl3.Enabled = False Then


                                couleur1 = ("coul") & Mid(triangle3, 9, 12) & ("b")

                                couleur_triangle()


                                ' With the piece at Top 200 and Left 130, the neighbour must sit
                                ' at Top 147 and Left 130.
                                If triangle16_4.Top - 53 = ctrl3.Top And triangle16_4.Left = ctrl3.Left Then


                                    ' Codes 1 and 4 accept the upper neighbour; any other code
                                    ' returns the piece and ends the handler.
                                    If couleur = 1 Or couleur = 4 Then


                                        chiffre = ("coul") & Mid(triangle3, 9, 12) & ("b")

                                        chiffrage()

                                        chiffre4b = chiffreb


                                        trh1 = 1


                                    Else


                                        triangle16_4.Top = triangle16_1.Top

                                        triangle16_4.Left = triangle16_1.Left

                                        triangle16_4.Enabled = True


                                        Exit Sub


                                    End If

                                End If

                            End If

                        End If

                    Next ctrl3

                Next g

            Next f

        End If
        '============================================================================================================================================================================================
        'Couleur de la partie grisée dans le triangle obtenu

        For h = 1 To 61

            ' Checks for occupancy with the even-suffix names. If another disabled piece already
            ' sits on exactly the piece's coordinates, the drop is undone. This runs even when no
            ' anchor matched.
            For i = 2 To 6 Step 2

                triangle4 = ("triangle") & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then


                        If ctrl4.Enabled = False Then


                            ' The name test skips triangle16_4 itself, which has an even suffix
                            ' and is disabled after snapping, so without it every snapped drop
                            ' would find itself and be rejected.
                            If triangle16_4.Top = ctrl4.Top And triangle16_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle16_4" Then

                                triangle16_4.Enabled = True

                                triangle16_4.Top = triangle16_1.Top

                                triangle16_4.Left = triangle16_1.Left

                                triangle16_4.Enabled = True


                                Exit Sub


                            End If

                        End If

                    End If

                Next ctrl4

            Next i

        Next h
        '=======================================================================================================================================================================================
        If trg1 = 1 Then


            ' Opens only after an accepted anchor. Show() returns at once, so the labels set below
            ' fill the already visible window.
            Dim fenetre As New calculseul

            fenetre.Show()


            ' operation picks the sign for every row. A value outside 1 to 4 leaves the row's
            ' labels as calculseul sets them.
            If operation = 1 Then


                ' For addition the neighbour's value comes first, followed by the piece's g value
                ' of 8.
                fenetre.chiffre1.Text = (chiffre2d)

                fenetre.chiffre2.Text = (chiffre1g)

                fenetre.signe1.Text = ("+")


            ElseIf operation = 2 Then


                ' Subtraction puts the larger value first. With chiffre2d at 3, the test 3 > 8
                ' fails, so the row reads 8 - 3; equal values take the Else branch.
                If chiffre2d > chiffre1g Then


                    fenetre.chiffre1.Text = (chiffre2d)

                    fenetre.chiffre2.Text = (chiffre1g)

                Else

                    fenetre.chiffre1.Text = (chiffre1g)

                    fenetre.chiffre2.Text = (chiffre2d)

                End If

                fenetre.signe1.Text = ("-")


            ElseIf operation = 3 Then


                ' Reseeds the generator from the system timer before each draw.
                Randomize()

                ' Rnd() lies in [0, 1), so 2 * Rnd() + 1 lies in [1, 3), and Int gives 1 or 2 with
                ' about equal odds. This randomly orders the factors.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then


                    fenetre.chiffre1.Text = (chiffre2d)

                    fenetre.chiffre2.Text = (chiffre1g)


                Else

                    fenetre.chiffre1.Text = (chiffre1g)

                    fenetre.chiffre2.Text = (chiffre2d)

                End If

                fenetre.signe1.Text = ("x")


            ElseIf operation = 4 Then


                ' Division also puts the larger value first, using the same comparison as
                ' subtraction.
                If chiffre2d > chiffre1g Then


                    fenetre.chiffre1.Text = (chiffre2d)

                    fenetre.chiffre2.Text = (chiffre1g)

                Else

                    fenetre.chiffre1.Text = (chiffre1g)

                    fenetre.chiffre2.Text = (chiffre2d)

                End If

                fenetre.signe1.Text = (":")


            End If
            ' The second row is filled only when the right-hand neighbour was accepted, pairing
            ' its g value with the piece's d value of 2.
            If trd1 = 1 Then


                If operation = 1 Then


                    fenetre.chiffre3.Text = (chiffre3g)

                    fenetre.chiffre4.Text = (chiffre1d)

                    fenetre.signe2.Text = ("+")


                ElseIf operation = 2 Then


                    ' For example, with chiffre3g at 6, the test 6 > 2 holds and the row reads 6 -
                    ' 2.
                    If chiffre3g > chiffre1d Then


                        fenetre.chiffre3.Text = (chiffre3g)

                        fenetre.chiffre4.Text = (chiffre1d)

                    Else

                        fenetre.chiffre3.Text = (chiffre1d)

                        fenetre.chiffre4.Text = (chiffre3g)

                    End If

                    fenetre.signe2.Text = ("-")


                ElseIf operation = 3 Then


                    Randomize()

                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then


                        fenetre.chiffre3.Text = (chiffre3g)

                        fenetre.chiffre4.Text = (chiffre1d)


                    Else

                        fenetre.chiffre3.Text = (chiffre1d)

                        fenetre.chiffre4.Text = (chiffre3g)

                    End If

                    fenetre.signe2.Text = ("x")


                ElseIf operation = 4 Then


                    If chiffre3g > chiffre1d Then


                        fenetre.chiffre3.Text = (chiffre3g)

                        fenetre.chiffre4.Text = (chiffre1d)

                    Else

                        fenetre.chiffre3.Text = (chiffre1d)

                        fenetre.chiffre4.Text = (chiffre3g)

                    End If

                    fenetre.signe2.Text = (":")


                End If

            End If
            ' The third row is filled only when an upper neighbour was accepted, pairing its b
            ' value with the piece's h value of 5.
            If trh1 = 1 Then


                If operation = 1 Then


                    fenetre.chiffre5.Text = (chiffre4b)

                    fenetre.chiffre6.Text = (chiffre1h)

                    fenetre.signe3.Text = ("+")


                ElseIf operation = 2 Then


                    If chiffre4b > chiffre1h Then


                        fenetre.chiffre5.Text = (chiffre4b)

                        fenetre.chiffre6.Text = (chiffre1h)

                    Else

                        fenetre.chiffre5.Text = (chiffre1h)

                        fenetre.chiffre6.Text = (chiffre4b)

                    End If

                    fenetre.signe3.Text = ("-")


                ElseIf operation = 3 Then


                    Randomize()

                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then


                        fenetre.chiffre5.Text = (chiffre4b)

                        fenetre.chiffre6.Text = (chiffre1h)


                    Else

                        fenetre.chiffre5.Text = (chiffre1h)

                        fenetre.chiffre6.Text = (chiffre4b)

                    End If

                    fenetre.signe3.Text = ("x")


                ElseIf operation = 4 Then


                    If chiffre4b > chiffre1h Then


                        fenetre.chiffre5.Text = (chiffre4b)

                        fenetre.chiffre6.Text = (chiffre1h)

                    Else

                        fenetre.chiffre5.Text = (chiffre1h)

                        fenetre.chiffre6.Text = (chiffre4b)

                    End If

                    fenetre.signe3.Text = (":")

                End If


            End If
            ' A missing side fills its row with "/" and disables its result field so nothing can
            ' be entered there.
            If trd1 = 0 Then


                fenetre.chiffre3.Text = ("/")

                fenetre.chiffre4.Text = ("/")

                fenetre.resultat2.Text = ("/")

                fenetre.resultat2.Enabled = False


            End If
            ' The third row gets the same "/" treatment when no upper neighbour was found.
            If trh1 = 0 Then


                fenetre.chiffre5.Text = ("/")

                fenetre.chiffre6.Text = ("/")

                fenetre.resultat3.Text = ("/")

                fenetre.resultat3.Enabled = False


            End If
            '=======================================================================================================================================================================
            If trd1 = 0 And trh1 = 0 Then

                ' When only the anchor edge touches, the total field is also marked "/" and
                ' disabled.
                fenetre.total.Text = ("/")

                fenetre.total.Enabled = False


            End If
            '=======================================================================================================================================================================


            If chiffremultiple = 1 Then


                ' When chiffremultiple is 1, each filled row gets the nombrechiffre prefix. Rows
                ' shown as "/" keep their m labels unchanged.
                fenetre.m1.Text = (nombrechiffre) & (" x")

                fenetre.m2.Text = (nombrechiffre) & (" x")

                If trd1 = 1 Then


                    fenetre.m3.Text = (nombrechiffre) & (" x")

                    fenetre.m4.Text = (nombrechiffre) & (" x")


                End If
                If trh1 = 1 Then


                    fenetre.m5.Text = (nombrechiffre) & (" x")

                    fenetre.m6.Text = (nombrechiffre) & (" x")


                End If
            End If

        End If


        ' Second attempt, reached only if no right-side anchor was accepted. It places the piece
        ' to the left of an anchor and reads the anchor's g side instead.
        If trg1 = 0 Then


            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = ("triangle") & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And triangle16_4.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = ("coul") & Mid(triangle, 9, 12) & ("g")

                                couleur_triangle()


                                ' Targets the spot 30 pixels to the anchor's left. With the anchor
                                ' at Left 100, a drop at Left 65 gives 65 - 70 = -5 and matches.
                                If triangle16_4.Top - ctrl.Top <= 10 And triangle16_4.Top - ctrl.Top >= -10 And triangle16_4.Left - (ctrl.Left - 30) <= 10 And triangle16_4.Left - (ctrl.Left - 30) >= -10 Then


                                    ' Codes 2 and 4 allow the piece on the anchor's left; any
                                    ' other code sends it back and ends the handler.
                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = ("coul") & Mid(triangle, 9, 12) & ("g")

                                        chiffrage()

                                        ' Kept for the first row, paired with the piece's d value
                                        ' of 2, since the piece's right edge touches this anchor.
                                        chiffre2g = chiffreg


                                        triangle16_4.Top = ctrl.Top

                                        triangle16_4.Left = ctrl.Left - 30

                                        triangle16_4.Enabled = False

                                        trg2 = 1

                                        ' gauche is set on this path only and is not read anywhere
                                        ' in this handler.
                                        gauche = 1

                                    Else

                                        triangle16_4.Top = triangle16_1.Top

                                        triangle16_4.Left = triangle16_1.Left

                                        Exit Sub


                                    End If

                                End If

                            End If

                        End If

                    Next ctrl

                Next b

            Next a

            '===============================================================================================================================================================================================
            If trg2 = 1 Then
                '========================================TRIANGLE DROIT=====================================================================================================================
                For c = 1 To 61

                    ' This scan checks the spot 30 pixels to the piece's left, on the side away
                    ' from the anchor, and reads that neighbour's d side.
                    For d = 1 To 5 Step 2

                        triangle2 = ("triangle") & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then


                                    couleur1 = ("coul") & Mid(triangle2, 9, 12) & ("d")

                                    couleur_triangle()

                                    ' With the piece snapped at Left 70, the neighbour must be at
                                    ' exactly Left 40 and the same Top.
                                    If triangle16_4.Left - 30 = ctrl2.Left And triangle16_4.Top = ctrl2.Top Then


                                        ' Codes 3 and 4 accept; any other code re-enables the
                                        ' piece, returns it to triangle16_1's spot and stops.
                                        If couleur = 3 Or couleur = 4 Then


                                            chiffre = ("coul") & Mid(triangle2, 9, 12) & ("d")

                                            chiffrage()


                                            ' Paired later with the piece's g value of 8 in the
                                            ' second row.
                                            chiffre3d = chiffred


                                            trd2 = 1


                                        Else


                                            triangle16_4.Top = triangle16_1.Top

                                            triangle16_4.Left = triangle16_1.Left

                                            triangle16_4.Enabled = True


                                            Exit Sub


                                        End If

                                    End If

                                End If

                            End If

                        Next ctrl2

                    Next d

                Next c


            End If
            '========================================TRIANGLE HAUT=====================================================================================================================

            If trg2 = 1 Then

                ' The upper-neighbour check is the same as in the first attempt and writes into
                ' the same chiffre4b variable, now guarded by trg2.
                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = ("triangle") & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then


                                    couleur1 = ("coul") & Mid(triangle3, 9, 12) & ("b")

                                    couleur_triangle()


                                    ' The neighbour must be exactly 53 pixels higher at the same
                                    ' Left.
                                    If triangle16_4.Top - 53 = ctrl3.Top And triangle16_4.Left = ctrl3.Left Then


                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = ("coul") & Mid(triangle3, 9, 12) & ("b")

                                            chiffrage()

                                            chiffre4b = chiffreb


                                            trh2 = 1


                                        Else


                                            triangle16_4.Top = triangle16_1.Top

                                            triangle16_4.Left = triangle16_1.Left

                                            triangle16_4.Enabled = True


                                            Exit Sub


                                        End If

                                    End If

                                End If

                            End If

                        Next ctrl3

                    Next g

                Next f

            End If
            '============================================================================================================================================================================================
            'Couleur de la partie grisée dans le triangle obtenu

            For h = 1 To 61

                ' Same occupancy test as before. It runs whenever the first attempt found no
                ' anchor, even if this attempt found none either.
                For i = 2 To 6 Step 2

                    triangle4 = ("triangle") & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then


                                ' As before, the piece's own name is excluded because it is
                                ' disabled and sits on its own coordinates.
                                If triangle16_4.Top = ctrl4.Top And triangle16_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle16_4" Then

                                    triangle16_4.Enabled = True

                                    triangle16_4.Top = triangle16_1.Top

                                    triangle16_4.Left = triangle16_1.Left

                                    triangle16_4.Enabled = True


                                    Exit Sub


                                End If

                            End If

                        End If

                    Next ctrl4

                Next i

            Next h
            '=======================================================================================================================================================================================
            If trg2 = 1 Then


                ' Fills the window like the first attempt, but the anchor's g value pairs with the
                ' piece's d value.
                Dim fenetre As New calculseul

                fenetre.Show()


                If operation = 1 Then


                    fenetre.chiffre1.Text = (chiffre2g)

                    fenetre.chiffre2.Text = (chiffre1d)

                    fenetre.signe1.Text = ("+")


                ElseIf operation = 2 Then


                    ' For example, with chiffre2g at 7, the test 7 > 2 holds and the row reads 7 -
                    ' 2.
                    If chiffre2g > chiffre1d Then


                        fenetre.chiffre1.Text = (chiffre2g)

                        fenetre.chiffre2.Text = (chiffre1d)

                    Else

                        fenetre.chiffre1.Text = (chiffre1d)

                        fenetre.chiffre2.Text = (chiffre2g)

                    End If

                    fenetre.signe1.Text = ("-")


                ElseIf operation = 3 Then


                    Randomize()

                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then


                        fenetre.chiffre1.Text = (chiffre2g)

                        fenetre.chiffre2.Text = (chiffre1d)


                    Else

                        fenetre.chiffre1.Text = (chiffre1d)

                        fenetre.chiffre2.Text = (chiffre2g)

                    End If

                    fenetre.signe1.Text = ("x")


                ElseIf operation = 4 Then


                    If chiffre2g > chiffre1d Then


                        fenetre.chiffre1.Text = (chiffre2g)

                        fenetre.chiffre2.Text = (chiffre1d)

                    Else

                        fenetre.chiffre1.Text = (chiffre1d)

                        fenetre.chiffre2.Text = (chiffre2g)

                    End If

                    fenetre.signe1.Text = (":")


                End If
                ' The second row pairs the left neighbour's d value with the piece's g value of 8.
                If trd2 = 1 Then


                    If operation = 1 Then


                        fenetre.chiffre3.Text = (chiffre3d)

                        fenetre.chiffre4.Text = (chiffre1g)

                        fenetre.signe2.Text = ("+")


                    ElseIf operation = 2 Then


                        ' For example, with chiffre3d at 9, the test 9 > 8 holds and the row reads
                        ' 9 - 8.
                        If chiffre3d > chiffre1g Then


                            fenetre.chiffre3.Text = (chiffre3d)

                            fenetre.chiffre4.Text = (chiffre1g)

                        Else

                            fenetre.chiffre3.Text = (chiffre1g)

                            fenetre.chiffre4.Text = (chiffre3d)

                        End If

                        fenetre.signe2.Text = ("-")


                    ElseIf operation = 3 Then


                        Randomize()

                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then


                            fenetre.chiffre3.Text = (chiffre3d)

                            fenetre.chiffre4.Text = (chiffre1g)


                        Else

                            fenetre.chiffre3.Text = (chiffre1g)

                            fenetre.chiffre4.Text = (chiffre3d)

                        End If

                        fenetre.signe2.Text = ("x")


                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then


                            fenetre.chiffre3.Text = (chiffre3d)

                            fenetre.chiffre4.Text = (chiffre1g)

                        Else

                            fenetre.chiffre3.Text = (chiffre1g)

                            fenetre.chiffre4.Text = (chiffre3d)

                        End If

                        fenetre.signe2.Text = (":")


                    End If

                End If
                ' The third row is built exactly as in the first attempt, from chiffre4b and
                ' chiffre1h.
                If trh2 = 1 Then


                    If operation = 1 Then


                        fenetre.chiffre5.Text = (chiffre4b)

                        fenetre.chiffre6.Text = (chiffre1h)

                        fenetre.signe3.Text = ("+")


                    ElseIf operation = 2 Then


                        If chiffre4b > chiffre1h Then


                            fenetre.chiffre5.Text = (chiffre4b)

                            fenetre.chiffre6.Text = (chiffre1h)

                        Else

                            fenetre.chiffre5.Text = (chiffre1h)

                            fenetre.chiffre6.Text = (chiffre4b)

                        End If

                        fenetre.signe3.Text = ("-")


                    ElseIf operation = 3 Then


                        Randomize()

                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then


                            fenetre.chiffre5.Text = (chiffre4b)

                            fenetre.chiffre6.Text = (chiffre1h)


                        Else

                            fenetre.chiffre5.Text = (chiffre1h)

                            fenetre.chiffre6.Text = (chiffre4b)

                        End If

                        fenetre.signe3.Text = ("x")


                    ElseIf operation = 4 Then


                        If chiffre4b > chiffre1h Then


                            fenetre.chiffre5.Text = (chiffre4b)

                            fenetre.chiffre6.Text = (chiffre1h)

                        Else

                            fenetre.chiffre5.Text = (chiffre1h)

                            fenetre.chiffre6.Text = (chiffre4b)

                        End If

                        fenetre.signe3.Text = (":")

                    End If


                End If
                ' Unmatched sides are marked "/" and their result fields disabled, using the
                ' second attempt's flags.
                If trd2 = 0 Then


                    fenetre.chiffre3.Text = ("/")

                    fenetre.chiffre4.Text = ("/")

                    fenetre.resultat2.Text = ("/")

                    fenetre.resultat2.Enabled = False


                End If
                If trh2 = 0 Then


                    fenetre.chiffre5.Text = ("/")

                    fenetre.chiffre6.Text = ("/")

                    fenetre.resultat3.Text = ("/")

                    fenetre.resultat3.Enabled = False


                End If
                '=======================================================================================================================================================================
                If trd2 = 0 And trh2 = 0 Then

                    ' The total is blocked only when neither extra side touched.
                    fenetre.total.Text = ("/")

                    fenetre.total.Enabled = False


                End If
                '=======================================================================================================================================================================


                If chiffremultiple = 1 Then


                    ' The multiplier prefix again applies only to rows that were filled.
                    fenetre.m1.Text = (nombrechiffre) & (" x")

                    fenetre.m2.Text = (nombrechiffre) & (" x")

                    If trd2 = 1 Then


                        fenetre.m3.Text = (nombrechiffre) & (" x")

                        fenetre.m4.Text = (nombrechiffre) & (" x")


                    End If
                    If trh2 = 1 Then


                        fenetre.m5.Text = (nombrechiffre) & (" x")

                        fenetre.m6.Text = (nombrechiffre) & (" x")


                    End If
                End If
            End If
        End If


        ' Third attempt, run only when neither side placement found an anchor. It places the piece
        ' 53 pixels below an anchor and reads the anchor's b side.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = ("triangle") & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And triangle16_4.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = ("coul") & Mid(triangle, 9, 12) & ("b")

                                couleur_triangle()


                                ' Subtracting 53 centres the tolerance on the spot under the
                                ' anchor. With the anchor at Top 100 and Left 40, a drop at Top
                                ' 158 and Left 45 gives 5 and 5, which matches.
                                If triangle16_4.Top - ctrl.Top - 53 <= 10 And triangle16_4.Top - ctrl.Top - 53 >= -10 And triangle16_4.Left - ctrl.Left <= 10 And triangle16_4.Left - ctrl.Left >= -10 Then


                                    ' Codes 1 and 4 accept the anchor above; any other code
                                    ' returns the piece without re-enabling it.
                                    If couleur = 1 Or couleur = 4 Then


                                        chiffre = ("coul") & Mid(triangle, 9, 12) & ("b")

                                        chiffrage()

                                        ' Stored for the first row, where it pairs with the
                                        ' piece's h value of 5.
                                        chiffre2b = chiffreb


                                        ' Snaps directly under the anchor so the side scans below
                                        ' can use exact equality.
                                        triangle16_4.Top = ctrl.Top + 53

                                        triangle16_4.Left = ctrl.Left

                                        triangle16_4.Enabled = False

                                        trg3 = 1

                                    Else

                                        triangle16_4.Top = triangle16_1.Top

                                        triangle16_4.Left = triangle16_1.Left

                                        Exit Sub


                                    End If

                                End If

                            End If

                        End If

                    Next ctrl

                Next b

            Next a

            If trg3 = 1 Then
                '=============================================================================================================================================================================================
                'triangle droit
                '=============================================================================================================================================================================================
                For c = 1 To 61

                    ' Checks the spot exactly 30 pixels to the piece's left and reads that
                    ' neighbour's d side, which pairs with the piece's g value.
                    For d = 1 To 5 Step 2

                        triangle2 = ("triangle") & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then


                                    couleur1 = ("coul") & Mid(triangle2, 9, 12) & ("d")

                                    couleur_triangle()

                                    ' With the piece at Left 40, the neighbour must be at Left 10
                                    ' on the same Top.
                                    If triangle16_4.Left - 30 = ctrl2.Left And triangle16_4.Top = ctrl2.Top Then


                                        ' Codes 3 and 4 accept; any other code re-enables the
                                        ' piece, moves it back and stops.
                                        If couleur = 3 Or couleur = 4 Then


                                            chiffre = ("coul") & Mid(triangle2, 9, 12) & ("d")

                                            chiffrage()


                                            chiffre3d = chiffred


                                            trd3 = 1


                                        Else


                                            triangle16_4.Top = triangle16_1.Top

                                            triangle16_4.Left = triangle16_1.Left

                                            triangle16_4.Enabled = True


                                            Exit Sub


                                        End If

                                    End If

                                End If

                            End If

                        Next ctrl2

                    Next d

                Next c


            End If
            '=============================================================================================================================================================================================
            'triangle gauche
            '=============================================================================================================================================================================================

            If trg3 = 1 Then

                ' Checks the spot exactly 30 pixels to the piece's right and reads that
                ' neighbour's g side. The result goes into trh3, which controls the window's third
                ' row.
                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = ("triangle") & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then


                                    couleur1 = ("coul") & Mid(triangle3, 9, 12) & ("g")

                                    couleur_triangle()


                                    ' With the piece at Left 40, the neighbour must be at Left 70
                                    ' on the same Top.
                                    If triangle16_4.Left + 30 = ctrl3.Left And triangle16_4.Top = ctrl3.Top Then


                                        ' Codes 2 and 4 accept; any other code undoes the
                                        ' placement and leaves.
                                        If couleur = 2 Or couleur = 4 Then


                                            chiffre = ("coul") & Mid(triangle3, 9, 12) & ("g")

                                            chiffrage()


                                            ' Paired later with the piece's d value of 2.
                                            chiffre4g = chiffreg


                                            trh3 = 1


                                        Else


                                            triangle16_4.Top = triangle16_1.Top

                                            triangle16_4.Left = triangle16_1.Left

                                            triangle16_4.Enabled = True


                                            Exit Sub


                                        End If

                                    End If

                                End If

                            End If

                        Next ctrl3

                    Next g

                Next f

            End If
            '============================================================================================================================================================================================
            'Couleur de la partie grisée dans le triangle obtenu

            For h = 1 To 61

                ' Same occupancy test, reached only after both earlier attempts found no anchor.
                For i = 2 To 6 Step 2

                    triangle4 = ("triangle") & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then


                                If triangle16_4.Top = ctrl4.Top And triangle16_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle16_4" Then

                                    triangle16_4.Enabled = True

                                    triangle16_4.Top = triangle16_1.Top

                                    triangle16_4.Left = triangle16_1.Left

                                    triangle16_4.Enabled = True


                                    Exit Sub


                                End If

                            End If

                        End If

                    Next ctrl4

                Next i

            Next h
            '=======================================================================================================================================================================================
            If trg3 = 1 Then


                ' The first row pairs the anchor's b value with the piece's h value, and rows two
                ' and three use the left and right neighbours.
                Dim fenetre As New calculseul

                fenetre.Show()


                If operation = 1 Then


                    fenetre.chiffre1.Text = (chiffre2b)

                    fenetre.chiffre2.Text = (chiffre1h)

                    fenetre.signe1.Text = ("+")


                ElseIf operation = 2 Then


                    ' For example, with chiffre2b at 4, the test 4 > 5 fails and the row reads 5 -
                    ' 4.
                    If chiffre2b > chiffre1h Then


                        fenetre.chiffre1.Text = (chiffre2b)

                        fenetre.chiffre2.Text = (chiffre1h)

                    Else

                        fenetre.chiffre1.Text = (chiffre1h)

                        fenetre.chiffre2.Text = (chiffre2b)

                    End If

                    fenetre.signe1.Text = ("-")


                ElseIf operation = 3 Then


                    Randomize()

                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then


                        fenetre.chiffre1.Text = (chiffre2b)

                        fenetre.chiffre2.Text = (chiffre1h)


                    Else

                        fenetre.chiffre1.Text = (chiffre1h)

                        fenetre.chiffre2.Text = (chiffre2b)

                    End If

                    fenetre.signe1.Text = ("x")


                ElseIf operation = 4 Then


                    If chiffre2b > chiffre1h Then


                        fenetre.chiffre1.Text = (chiffre2b)

                        fenetre.chiffre2.Text = (chiffre1h)

                    Else

                        fenetre.chiffre1.Text = (chiffre1h)

                        fenetre.chiffre2.Text = (chiffre2b)

                    End If

                    fenetre.signe1.Text = (":")


                End If
                ' The second row pairs the left neighbour's d value with the piece's g value.
                If trd3 = 1 Then


                    If operation = 1 Then


                        fenetre.chiffre3.Text = (chiffre3d)

                        fenetre.chiffre4.Text = (chiffre1g)

                        fenetre.signe2.Text = ("+")


                    ElseIf operation = 2 Then


                        If chiffre3d > chiffre1g Then


                            fenetre.chiffre3.Text = (chiffre3d)

                            fenetre.chiffre4.Text = (chiffre1g)

                        Else

                            fenetre.chiffre3.Text = (chiffre1g)

                            fenetre.chiffre4.Text = (chiffre3d)

                        End If

                        fenetre.signe2.Text = ("-")


                    ElseIf operation = 3 Then


                        Randomize()

                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then


                            fenetre.chiffre3.Text = (chiffre3d)

                            fenetre.chiffre4.Text = (chiffre1g)


                        Else

                            fenetre.chiffre3.Text = (chiffre1g)

                            fenetre.chiffre4.Text = (chiffre3d)

                        End If

                        fenetre.signe2.Text = ("x")


                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then


                            fenetre.chiffre3.Text = (chiffre3d)

                            fenetre.chiffre4.Text = (chiffre1g)

                        Else

                            fenetre.chiffre3.Text = (chiffre1g)

                            fenetre.chiffre4.Text = (chiffre3d)

                        End If

                        fenetre.signe2.Text = (":")


                    End If

                End If
                ' The third row pairs the right neighbour's g value with the piece's d value.
                If trh3 = 1 Then


                    If operation = 1 Then


                        fenetre.chiffre5.Text = (chiffre4g)

                        fenetre.chiffre6.Text = (chiffre1d)

                        fenetre.signe3.Text = ("+")


                    ElseIf operation = 2 Then


                        ' For example, with chiffre4g at 1, the test 1 > 2 fails and the row reads
                        ' 2 - 1.
                        If chiffre4g > chiffre1d Then


                            fenetre.chiffre5.Text = (chiffre4g)

                            fenetre.chiffre6.Text = (chiffre1d)

                        Else

                            fenetre.chiffre5.Text = (chiffre1d)

                            fenetre.chiffre6.Text = (chiffre4g)

                        End If

                        fenetre.signe3.Text = ("-")


                    ElseIf operation = 3 Then


                        Randomize()

                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then


                            fenetre.chiffre5.Text = (chiffre4g)

                            fenetre.chiffre6.Text = (chiffre1d)


                        Else

                            fenetre.chiffre5.Text = (chiffre1d)

                            fenetre.chiffre6.Text = (chiffre4g)

                        End If

                        fenetre.signe3.Text = ("x")


                    ElseIf operation = 4 Then


                        If chiffre4g > chiffre1d Then


                            fenetre.chiffre5.Text = (chiffre4g)

                            fenetre.chiffre6.Text = (chiffre1d)

                        Else

                            fenetre.chiffre5.Text = (chiffre1d)

                            fenetre.chiffre6.Text = (chiffre4g)

                        End If

                        fenetre.signe3.Text = (":")

                    End If


                End If
                ' Rows with no neighbour are marked "/" and locked, the same as in the other
                ' attempts.
                If trd3 = 0 Then


                    fenetre.chiffre3.Text = ("/")

                    fenetre.chiffre4.Text = ("/")

                    fenetre.resultat2.Text = ("/")

                    fenetre.resultat2.Enabled = False


                End If
                If trh3 = 0 Then


                    fenetre.chiffre5.Text = ("/")

                    fenetre.chiffre6.Text = ("/")

                    fenetre.resultat3.Text = ("/")

                    fenetre.resultat3.Enabled = False


                End If
                '=======================================================================================================================================================================
                If trd3 = 0 And trh3 = 0 Then

                    fenetre.total.Text = ("/")

                    fenetre.total.Enabled = False


                End If
                '=======================================================================================================================================================================


                If chiffremultiple = 1 Then


                    ' The multiplier prefix is added only to the filled rows.
                    fenetre.m1.Text = (nombrechiffre) & (" x")

                    fenetre.m2.Text = (nombrechiffre) & (" x")

                    If trd3 = 1 Then


                        fenetre.m3.Text = (nombrechiffre) & (" x")

                        fenetre.m4.Text = (nombrechiffre) & (" x")


                    End If
                    If trh3 = 1 Then


                        fenetre.m5.Text = (nombrechiffre) & (" x")

                        fenetre.m6.Text = (nombrechiffre) & (" x")


                    End If
                End If
            End If
        End If


        ' No anchor in any direction, so the piece returns to triangle16_1's position. It was
        ' never disabled on this path, so it stays movable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle16_4.Top = triangle16_1.Top

            triangle16_4.Left = triangle16_1.Left


        End If


        ' Any accepted anchor counts the piece once, whatever its other sides gave. For example, a
        ' counter at 4 becomes 5 and is written to compteur. The early exits above never reach
        ' this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then


            compteurtriangle = compteurtriangle + 1

            compteur.Text = compteurtriangle


        End If


    End Sub


End Class
