' Handles the release of a draggable triangle tile on a board. A right release swaps the tile for
' its alternate. A left release tries to snap it beside, to the left of, or above a tile that is
' already placed. Each attempt scans Panel1 for disabled tiles by name, checks their side colour
' codes through couleur_triangle, and on a match reads their side values through chiffrage into
' form-level fields. A wrong colour or an occupied spot sends the tile back to triangle51_2's
' position and ends the handler. A successful snap opens a calculseul form holding one to three
' arithmetic pairs, each joining one of this tile's fixed values with a neighbour's value, and
' raises the placed-tile counter.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The three placement attempts run in a fixed order. First comes "right of an anchor". "Left
    ''' of an anchor" runs only if that found nothing, and "above an anchor" only if both found
    ''' nothing. So at most one calculseul form is opened per release, and the later attempts can
    ''' reuse the shared loop variables.
    ''' </summary>
    Private Sub triangle51_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle51_5.MouseUpEvent
        ' One local per attempt. Only the one belonging to the attempt that found an anchor is
        ' ever created.
        Dim calc As calculseul
        Dim calc2 As calculseul
        Dim calc3 As calculseul
        ' A right-button release swaps this tile for triangle51_6. The placement checks below do not
        ' run after a right release.
        If e.button = 2 Then
            triangle51_5.Visible = False
            triangle51_6.Visible = True
            ' BringToFront moves triangle51_6 to the top of its container's z-order, so tiles it
            ' overlaps do not hide it.
            triangle51_6.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Ending the drag happens only for button 1. A release reporting any other button
            ' value except 2 leaves _mouseDown unchanged but still runs the placement checks
            ' below.
            _mouseDown = False
        End If
        ' The nine flags are form-level and are reset on every release, so results from an earlier
        ' drop cannot switch on rows in this drop's form. The number gives the attempt (1 right of
        ' an anchor, 2 left of it, 3 above it). trg marks that an anchor was found, trd a matching
        ' side neighbour, and trh a matching tile below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are this tile's own values. chiffre1g (5) is paired with a neighbour's d-side
        ' value, chiffre1d (4) with a g-side value, and chiffre1b (1) with an h-side value from
        ' the tile below or the anchor underneath.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1b = 1

        ' Attempt 1 looks for a placed tile that this one was dropped just to the right of. Names
        ' are built for numbers 1 to 61, and a name with no control simply matches nothing. The
        ' whole Panel1.Controls collection is walked once per name, 183 names in all.
        For a = 1 To 61
            ' Step 2 gives only the suffixes 2, 4 and 6, so odd-suffixed tiles, this one included,
            ' are never anchors in this scan.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A disabled tile counts as placed. The height test keeps only tiles whose
                        ' Top lies more than one tile height above socle1's top. For example, with
                        ' socle1.Top 600 and triangle1_1.Height 50, only tiles with Top below 550
                        ' qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-letter "triangle" prefix. So
                            ' "triangle12_4" yields the key "coul12_4d", and the count of 12 only
                            ' caps the length taken.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The key goes in through couleur1 and the answer comes back in
                            ' couleur, which the tests below read. This runs for every placed tile
                            ' scanned, whether or not it is near.
                            couleur_triangle()
                            ' Snap window: the tile's Top and Left must both be within 10 pixels
                            ' of the spot 30 pixels right of the anchor. For example, an anchor at
                            ' Left 200, Top 100 and a drop at Left 236, Top 93 give differences of
                            ' 6 and -7, so the tile snaps to Left 230, Top 100.
                            If triangle51_5.Top - ctrl.Top <= 10 And triangle51_5.Top - ctrl.Top >= -10 And triangle51_5.Left - (ctrl.Left + 30) <= 10 And triangle51_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 3 or 4 on the anchor's d side accept the tile. Any
                                ' other code inside the window rejects the drop at once.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage follows the same pattern, with the key in chiffre
                                    ' and the d-side result in chiffred. It is copied to chiffre2d
                                    ' straight away because later calls overwrite chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle51_5.Top = ctrl.Top
                                    triangle51_5.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed. The overlap scan
                                    ' further down relies on this, which is why it must skip this
                                    ' tile by name.
                                    triangle51_5.Enabled = False
                                    ' The scan does not stop after a snap. A later anchor whose
                                    ' window contains the new position can move the tile again or
                                    ' reject it.
                                    trg1 = 1
                                Else
                                    ' A rejection puts the tile at triangle51_2's position and
                                    ' leaves the handler. No form is opened and the counter is
                                    ' unchanged.
                                    triangle51_5.Top = triangle51_2.Top
                                    triangle51_5.Left = triangle51_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next

        Next
        'triangle2 de gauche

        If trg1 = 1 Then

            ' Second check for attempt 1 looks for a placed even-suffix tile exactly 30 pixels to
            ' the right at the same Top. Exact equality is required here, so a tile even one pixel
            ' off is ignored rather than rejected.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g side faces this tile's d side, so its g-side
                                ' code is fetched.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle51_5.Left + 30 = ctrl2.Left And triangle51_5.Top = ctrl2.Top Then
                                    ' Codes 1 or 4 accept the neighbour. Any other code undoes the
                                    ' whole snap, even though the anchor already matched.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' This value is shown in row 2 of the form against
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' Enabled must be restored because the snap disabled the
                                        ' tile. Without this the tile would still count as placed
                                        ' while sitting at triangle51_2's position.
                                        triangle51_5.Top = triangle51_2.Top
                                        triangle51_5.Left = triangle51_2.Left
                                        triangle51_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next
                Next
            Next

        End If
        'triangle3 dessous
        If trg1 = 1 Then

            ' Third check for attempt 1 looks for a placed tile exactly 53 pixels below with the
            ' same Left. Codes 1 to 4 on its h side all accept, and any other value rejects the
            ' drop.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle51_5.Top + 53 = ctrl3.Top And triangle51_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' This value fills row 3 of the form, paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle51_5.Top = triangle51_2.Top
                                        triangle51_5.Left = triangle51_2.Left
                                        triangle51_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next
                Next

            Next

        End If

        ' The overlap check covers the odd suffixes 1, 3 and 5 for numbers 1 to 61. If any placed
        ' odd tile other than this one sits at exactly the same Top and Left, the drop is undone.
        ' It runs even when no anchor was found, and then it tests the spot where the tile was
        ' released.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because this tile is itself odd-suffixed and
                            ' disabled after a snap, so it would otherwise match its own position.
                            If triangle51_5.Top = ctrl4.Top And triangle51_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle51_5" Then
                                triangle51_5.Enabled = True
                                triangle51_5.Top = triangle51_2.Top
                                triangle51_5.Left = triangle51_2.Left
                                triangle51_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next

            Next
        Next
        ' The exercise form for attempt 1 is built only here, after every check has passed. Row 1
        ' pairs the anchor's chiffre2d with this tile's chiffre1g, and operation chooses the sign
        ' and the order.
        If trg1 = 1 Then
            calc = New calculseul
            calc.Show()
            ' With operation 1 (addition), the anchor's value is always shown first.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":" the larger value goes first, so 3 and 5 show as 5 - 3. When the
                ' two values are equal, the Else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If

                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Since Rnd is in [0, 1), Int(2 * Rnd() +
                ' 1) is 1 or 2. For example, Rnd 0.73 gives Int(2.46) = 2, so this tile's value is
                ' shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If

                calc.signe1.Text = ":"

            End If
            ' Row 2 exists only if the right-hand neighbour matched. It pairs that neighbour's g
            ' value chiffre3g with this tile's chiffre1d, using the same ordering rules per
            ' operation.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' Row 3 pairs the value of the tile below, chiffre4h, with this tile's chiffre1b,
            ' under the same rules.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' A row with no neighbour shows "/" in both operands and its result box, and that
            ' result box is disabled.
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
            ' The total box is set to "/" and disabled only when both extra rows are missing. If
            ' either extra row is present, the total box keeps whatever the form gave it.
            If trd1 = 0 And trh1 = 0 Then

                calc.total.Text = "/"
                calc.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets two prefix labels made of
            ' nombrechiffre followed by " x". For example, nombrechiffre 10 gives "10 x". Rows 2
            ' and 3 get them only if present.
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

        'triangle2 vers la droite
        If trg1 = 0 Then
            ' deplacement de gauche à vers la droite

            For a = 1 To 61
                ' Attempt 2 runs only when attempt 1 found no anchor. It snaps the tile 30 pixels
                ' left of a placed even-suffix tile above the same socle1 limit.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's g side now faces this tile's d side, so the g-side
                                ' code is checked.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is the mirror of attempt 1. For example, an anchor at
                                ' Left 200, Top 100 and a drop at Left 165, Top 108 give -5 and 8,
                                ' so the tile snaps to Left 170, Top 100.
                                If triangle51_5.Top - ctrl.Top <= 10 And triangle51_5.Top - ctrl.Top >= -10 And triangle51_5.Left - (ctrl.Left - 30) <= 10 And triangle51_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 1 or 4 accept the anchor, and any other code inside
                                    ' the window rejects the drop.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle51_5.Top = ctrl.Top
                                        triangle51_5.Left = ctrl.Left - 30
                                        triangle51_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is a form-level flag raised only on this path.
                                        ' Nothing in this handler lowers it.
                                        gauche = 1
                                    Else
                                        triangle51_5.Top = triangle51_2.Top
                                        triangle51_5.Left = triangle51_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next

            Next
            'triangle2 vers la droite
            If trg2 = 1 Then

                ' Second check for attempt 2 looks for a placed tile exactly 30 pixels further
                ' left at the same Top. Its d-side code must be 3 or 4, and its value goes to
                ' chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle51_5.Left - 30 = ctrl2.Left And triangle51_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' As in attempt 1, a mismatch also re-enables the
                                            ' tile, because the snap had disabled it.
                                            triangle51_5.Top = triangle51_2.Top
                                            triangle51_5.Left = triangle51_2.Left
                                            triangle51_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next
                Next

            End If
            'triangle3 dessous
            If trg2 = 1 Then

                ' The check for a tile 53 pixels below is the same as in attempt 1 and writes the
                ' same chiffre4h. Only the flag differs (trh2).
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle51_5.Top + 53 = ctrl3.Top And triangle51_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle51_5.Top = triangle51_2.Top
                                            triangle51_5.Left = triangle51_2.Left
                                            triangle51_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next

                Next

            End If

            ' The same overlap check as before. Because it sits inside attempt 2's block, it runs
            ' whenever attempt 1 failed, whether or not this attempt snapped.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_5.Top = ctrl4.Top And triangle51_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle51_5" Then
                                    triangle51_5.Enabled = True
                                    triangle51_5.Top = triangle51_2.Top
                                    triangle51_5.Left = triangle51_2.Left
                                    triangle51_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next
            Next
            ' Form for attempt 2. Row 1 pairs the anchor's g value chiffre2g with this tile's
            ' chiffre1d, and row 2 pairs the left neighbour's chiffre3d with chiffre1g. The
            ' per-operation ordering rules are the same as in attempt 1.
            If trg2 = 1 Then
                calc2 = New calculseul
                calc2.Show()
                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If

                    calc2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' The coin toss again picks which factor is shown first. A value of 1 puts the
                    ' anchor's value first.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If

                    calc2.signe1.Text = ":"

                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = ":"

                    End If
                End If
                ' Row 3 again pairs chiffre4h from the tile below with chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4h
                        calc2.chiffre6.Text = chiffre1b
                        calc2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If
                        calc2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If
                        calc2.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If
                        calc2.signe3.Text = ":"

                    End If

                End If
                ' Rows with no neighbour are filled with "/" and disabled, as in attempt 1.
                If trd2 = 0 Then

                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then

                    calc2.total.Text = "/"
                    calc2.total.Enabled = False
                End If
                ' The nombrechiffre prefixes follow the same rule as in attempt 1.
                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' deplacement rampe vers le haut
        If trg1 = 0 And trg2 = 0 Then

            ' Attempt 3 runs only when neither side attempt found an anchor, and places the tile
            ' 53 pixels above a placed tile. For example, an anchor at Top 300, Left 120 and a
            ' drop at Top 250, Left 125 give 250 - 300 + 53 = 3 and 5, so the tile snaps to Top
            ' 247, Left 120.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's h side faces this tile's bottom. Codes 1 to 4
                                ' accept, and its value is kept in chiffre2h.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle51_5.Top - ctrl.Top + 53 <= 10 And triangle51_5.Top - ctrl.Top + 53 >= -10 And triangle51_5.Left - ctrl.Left <= 10 And triangle51_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle51_5.Top = ctrl.Top - 53
                                        triangle51_5.Left = ctrl.Left
                                        triangle51_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle51_5.Top = triangle51_2.Top
                                        triangle51_5.Left = triangle51_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next

            Next


            'triangle2 vers la droite

            If trg3 = 1 Then

                ' A placed tile exactly 30 pixels to the left at the new Top must show code 3 or 4
                ' on its d side. Its value goes to chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle51_5.Left - 30 = ctrl2.Left And triangle51_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle51_5.Top = triangle51_2.Top
                                            triangle51_5.Left = triangle51_2.Left
                                            triangle51_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next
                Next

            End If
            'triangle3 A GAUCHE
            If trg3 = 1 Then

                ' A placed tile exactly 30 pixels to the right must show code 1 or 4 on its g
                ' side. A mismatch on either side undoes the snap and re-enables the tile.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle51_5.Left + 30 = ctrl3.Left And triangle51_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle51_5.Top = triangle51_2.Top
                                            triangle51_5.Left = triangle51_2.Left
                                            triangle51_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next

                Next

            End If

            ' The overlap check is repeated after attempt 3. When all three attempts failed, it
            ' tests the release spot before the tile is sent back below.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_5.Top = ctrl4.Top And triangle51_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle51_5" Then
                                    triangle51_5.Enabled = True
                                    triangle51_5.Top = triangle51_2.Top
                                    triangle51_5.Left = triangle51_2.Left
                                    triangle51_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next
            Next
            ' Form for attempt 3. Row 1 pairs the anchor's value chiffre2h with this tile's
            ' chiffre1b, and row 2 uses chiffre3d against chiffre1g. The ordering rules per
            ' operation are unchanged.
            If trg3 = 1 Then
                calc3 = New calculseul
                calc3.Show()
                If operation = 1 Then
                    calc3.chiffre1.Text = chiffre2h
                    calc3.chiffre2.Text = chiffre1b
                    calc3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If

                    calc3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If
                    calc3.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If
                    calc3.signe1.Text = ":"

                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4h
                        calc3.chiffre6.Text = chiffre1b
                        calc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If
                        calc3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If
                        calc3.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If
                        calc3.signe3.Text = ":"

                    End If

                End If
                ' Rows without a partner are shown as "/" and their result boxes are disabled, as
                ' in the other attempts.
                If trd3 = 0 Then

                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then

                    calc3.total.Text = "/"
                    calc3.total.Enabled = False
                End If
                ' The prefix labels follow the same rule as in the other two forms.
                If chiffremultiple = 1 Then
                    calc3.m1.Text = nombrechiffre & " x"
                    calc3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc3.m3.Text = nombrechiffre & " x"
                        calc3.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"
                        calc3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Any successful snap counts one more placed tile and shows the running total in compteur.
        ' Rejections exit earlier, so they never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            ' If no attempt found an anchor, the tile returns to triangle51_2's position. It stays
            ' enabled, because only a snap disables it.
            triangle51_5.Top = triangle51_2.Top
            triangle51_5.Left = triangle51_2.Left

        End If


    End Sub


End Class
