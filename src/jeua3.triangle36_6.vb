' Decides where a dropped tile lands on Panel1. It snaps the tile against an already placed
' (disabled) odd-suffixed tile whose matching side value is accepted, then checks the tile's two
' other contact sides. Any refusal sends the tile back to triangle36_1's position. Three placement
' attempts run in a fixed order (partner to the left, partner to the right, partner above), and
' each later attempt runs only when the earlier ones snapped nothing. After a snap, a new
' calculseul window gets one arithmetic row per touching side, built from this tile's fixed
' numbers and from numbers read through chiffrage, and the counter label goes up by one. All state
' passes through class fields: names go in through couleur1 and chiffre, answers come back in
' couleur and chiffreg, chiffred and chiffreb, and the tr flags record which sides touched.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the release of tile triangle36_6. A right-button release hides this tile and brings
    ''' triangle36_1 to the front. Otherwise the handler tries to place the tile against already
    ''' placed tiles, opens the exercise window for the touching numbers and counts the placement.
    ''' </summary>
    Private Sub triangle36_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle36_6.MouseUpEvent
        ' Button 2 is the right button in this ActiveX event's button value. The swap skips every
        ' placement step below, including the counter, and leaves _mouseDown as it was.
        If e.button = 2 Then
            triangle36_6.Visible = False
            ' triangle36_1 takes over as the visible tile, and its position is also the spot every
            ' refused drop below is sent back to.
            triangle36_1.Visible = True
            triangle36_1.BringToFront()
            Return
        End If
        ' Only a left release clears _mouseDown. A release reported with any other button value
        ' keeps the flag but still runs the full placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine tr flags are class fields, so they are zeroed on every release. Otherwise a 1
        ' left by an earlier drop would add exercise rows or count a placement for this drop.
        ' Suffix 1 belongs to the first strategy, 2 to the second and 3 to the third.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The tile's own numbers are fixed. chiffre1g (3) is paired with numbers of placed tiles
        ' found on this tile's left, chiffre1d (6) with tiles on its right, and chiffre1h (6) with
        ' tiles 53 px above it.
        chiffre1g = 3
        chiffre1d = 6
        chiffre1h = 6

        ' First strategy: look for a placed partner on this tile's left. Only the odd-suffixed
        ' names triangle1_1 through triangle61_5 are candidates, and each name is found by a full
        ' scan of Panel1.Controls, so the search scans the panel 183 times.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' The step of 2 limits b to 1, 3 and 5, so even-suffixed tiles are never partners
                ' here; they appear only in the overlap check further down.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate counts only if it is disabled, which is how this handler
                        ' marks a placed tile. The dropped tile's Top must also lie above
                        ' socle1.Top minus one tile height. With socle1.Top 500 and
                        ' triangle1_1.Height 50, a drop needs Top below 450, and a lower drop is
                        ' never snapped by this strategy.
                        If ctrl.Enabled = False And triangle36_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_3" gives "12_3" and couleur1 becomes "coul12_3d".
                            ' couleur1 must be set before couleur_triangle runs, because couleur
                            ' is tested right after.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap tolerance is 10 px around a spot exactly 30 px right of the
                            ' partner at the same Top. Partner at Left 200, Top 100 and a drop at
                            ' Left 236, Top 95 give 236-230 = 6 and 95-100 = -5, both inside ±10,
                            ' so the tile snaps to Left 230, Top 100.
                            If (triangle36_6.Top - ctrl.Top <= 10 And triangle36_6.Top - ctrl.Top >= -10) And (triangle36_6.Left - (ctrl.Left + 30) <= 10 And (triangle36_6.Left - (ctrl.Left + 30) >= -10)) Then
                                ' Value 4 passes in every side test of this handler. 1 passes only
                                ' the d-suffixed tests, 2 only the g-suffixed ones and 3 only the
                                ' b-suffixed ones.
                                If couleur = 1 Or couleur = 4 Then
                                    ' The same coul name goes to chiffrage through chiffre, and
                                    ' the d-suffixed result is kept in chiffre2d for row 1 of the
                                    ' exercise window.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping writes exact coordinates, which the later neighbour
                                    ' tests at ±30 and -53 px compare with plain equality.
                                    ' Disabling the tile marks it as placed, the same mark the
                                    ' searches here use to recognise partners.
                                    triangle36_6.Top = ctrl.Top
                                    triangle36_6.Left = ctrl.Left + 30
                                    triangle36_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A candidate inside the tolerance whose value does not fit
                                    ' refuses the whole drop. The tile goes back to triangle36_1's
                                    ' position and the handler returns without opening a window or
                                    ' counting.
                                    triangle36_6.Top = triangle36_1.Top
                                    triangle36_6.Left = triangle36_1.Left
                                    Return
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a
        ' With a left partner snapped, look for a placed tile exactly 30 px to the right at the
        ' same Top. Finding no such tile just leaves trd1 at 0 and is not a refusal.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' No tolerance applies. After a snap to Left 230, Top 100, a
                                ' neighbour must sit at Left 260, Top 100 exactly, and one at 261
                                ' is ignored.
                                If triangle36_6.Left + 30 = ctrl2.Left And triangle36_6.Top = ctrl2.Top Then
                                    ' A right neighbour needs value 2 or 4. Any other value undoes
                                    ' the snap, and Enabled is restored because the first search
                                    ' had already disabled the tile.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle36_6.Top = triangle36_1.Top
                                        triangle36_6.Left = triangle36_1.Left
                                        triangle36_6.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If
        ' Same pattern for a placed tile directly above: equal Left and a Top exactly 53 px
        ' smaller. Its b-suffixed value must be 3 or 4, and it is kept in chiffre4b to pair with
        ' chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' A tile snapped to Top 100 needs the upper tile at Top 47.
                                If triangle36_6.Top - 53 = ctrl3.Top And triangle36_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle36_6.Top = triangle36_1.Top
                                        triangle36_6.Left = triangle36_1.Left
                                        triangle36_6.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If
        ' Overlap check, run after each strategy's searches: a disabled even-suffixed tile already
        ' at exactly this position refuses the drop. Only suffixes 2, 4 and 6 are looked at. A
        ' return from here also skips the remaining strategies.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle36_6 itself, which has an even suffix
                            ' and is disabled after a snap, so it would otherwise always match its
                            ' own position.
                            If triangle36_6.Top = ctrl4.Top And triangle36_6.Left = ctrl4.Left And ctrl4.Name <> "triangle36_6" Then
                                triangle36_6.Enabled = True
                                triangle36_6.Top = triangle36_1.Top
                                triangle36_6.Left = triangle36_1.Left
                                triangle36_6.Enabled = True
                                Return
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h
        ' A first-strategy snap opens a new calculseul window. Row 1 pairs the left partner's
        ' chiffre2d with chiffre1g, row 2 (trd1) pairs the right neighbour's chiffre3g with
        ' chiffre1d, and row 3 (trh1) pairs the upper neighbour's chiffre4b with chiffre1h.
        If trg1 = 1 Then
            ' The window is shown before its fields are filled, so every text below is written
            ' onto an already visible form.
            Dim calculseul1 As New calculseul()
            calculseul1.Show()
            ' operation picks the exercise: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division. Any other value leaves row 1's operands and sign unset.
            If operation = 1 Then
                ' Addition keeps the contact order: partner number first, this tile's number
                ' second.
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first. With chiffre2d 2 and chiffre1g 3, the
                ' row reads 3 - 2. On a tie the else branch puts chiffre1g first, which shows the
                ' same text.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer.
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. Rnd 0.7 gives
                ' Int(2.4) = 2 and swaps the operands. Only the display order varies, not the
                ' product.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the pair like subtraction, larger value first.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right neighbour matched, with the same per-operation
            ' ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If
            ' Row 3 likewise needs the upper neighbour, pairing chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If
            ' Rows with no touching neighbour show "/" and their result box is disabled, so only
            ' contacts that exist can be answered.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            ' The third row is cleared by the same rule, independently of the second.
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are absent. With two or three
            ' rows it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used row gets nombrechiffre followed by " x" in its
            ' m labels. Rows shown as "/" keep their m labels untouched.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second strategy, tried only when no left partner snapped: look for a placed odd-suffixed
        ' tile on this tile's right. It uses the same ±10 px tolerance and socle1 height limit.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle36_6.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the g-suffixed name is used and values 2 or 4 pass,
                                ' mirroring the first strategy's d suffix with 1 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is 30 px left of the partner. Partner at Left
                                ' 300, Top 120 and a drop at Left 262, Top 128 give 262-270 = -8
                                ' and 8, so the tile snaps to Left 270, Top 120.
                                If (triangle36_6.Top - ctrl.Top <= 10 And triangle36_6.Top - ctrl.Top >= -10) And (triangle36_6.Left - (ctrl.Left - 30) <= 10 And (triangle36_6.Left - (ctrl.Left - 30) >= -10)) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle36_6.Top = ctrl.Top
                                        triangle36_6.Left = ctrl.Left - 30
                                        triangle36_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path. It is a class
                                        ' field that this handler never reads.
                                        gauche = 1
                                    Else
                                        triangle36_6.Top = triangle36_1.Top
                                        triangle36_6.Left = triangle36_1.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' Mirrored neighbour check: a placed tile exactly 30 px to the left, d-suffixed, with
            ' value 1 or 4. Its number goes to chiffre3d and is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' A tile snapped to Left 270 needs this neighbour at Left 240
                                    ' with the same Top.
                                    If triangle36_6.Left - 30 = ctrl2.Left And triangle36_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle36_6.Top = triangle36_1.Top
                                            triangle36_6.Left = triangle36_1.Left
                                            triangle36_6.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The upper-neighbour test matches the first strategy's and again stores into
            ' chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle36_6.Top - 53 = ctrl3.Top And triangle36_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle36_6.Top = triangle36_1.Top
                                            triangle36_6.Left = triangle36_1.Left
                                            triangle36_6.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' The same overlap check as after the first strategy: if a placed even-suffixed tile
            ' already holds this spot, the tile is re-enabled and sent back.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_6.Top = ctrl4.Top And triangle36_6.Left = ctrl4.Left And ctrl4.Name <> "triangle36_6" Then
                                    triangle36_6.Enabled = True
                                    triangle36_6.Top = triangle36_1.Top
                                    triangle36_6.Left = triangle36_1.Left
                                    triangle36_6.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Window for the second strategy. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' the left neighbour's chiffre3d with chiffre1g, and row 3 pairs chiffre4b with
            ' chiffre1h, using the same ordering rules as the first window.
            If trg2 = 1 Then
                Dim calculseul1 As New calculseul()
                calculseul1.Show()
                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2g
                    calculseul1.chiffre2.Text = chiffre1d
                    calculseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                        calculseul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul1.chiffre5.Text = chiffre4b
                            calculseul1.chiffre6.Text = chiffre1h
                        Else
                            calculseul1.chiffre5.Text = chiffre1h
                            calculseul1.chiffre6.Text = chiffre4b
                        End If
                        calculseul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre5.Text = chiffre4b
                            calculseul1.chiffre6.Text = chiffre1h
                        Else
                            calculseul1.chiffre5.Text = chiffre1h
                            calculseul1.chiffre6.Text = chiffre4b
                        End If
                        calculseul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul1.chiffre5.Text = chiffre4b
                            calculseul1.chiffre6.Text = chiffre1h
                        Else
                            calculseul1.chiffre5.Text = chiffre1h
                            calculseul1.chiffre6.Text = chiffre4b
                        End If
                        calculseul1.signe3.Text = ":"
                    End If
                End If
                ' The "/" filling and the total rule use this strategy's own flags, trd2 and trh2.
                If trd2 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third strategy, tried only when neither side partner snapped: look for a placed
        ' odd-suffixed tile above, so the tile lands 53 px below it at the same Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle36_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The tolerance is applied after removing the 53 px offset.
                                ' Partner at Top 100, Left 200 and a drop at Top 158, Left 195
                                ' give 158-100-53 = 5 and -5, so the tile snaps to Top 153, Left
                                ' 200.
                                If (triangle36_6.Top - ctrl.Top - 53 <= 10 And triangle36_6.Top - ctrl.Top - 53 >= -10) And (triangle36_6.Left - ctrl.Left <= 10 And triangle36_6.Left - ctrl.Left >= -10) Then
                                    ' The b-suffixed value must be 3 or 4. It is kept in chiffre2b
                                    ' and paired with chiffre1h in row 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Unlike the side strategies, the offset goes on Top, so
                                        ' the tile sits below its partner.
                                        triangle36_6.Top = ctrl.Top + 53
                                        triangle36_6.Left = ctrl.Left
                                        triangle36_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle36_6.Top = triangle36_1.Top
                                        triangle36_6.Left = triangle36_1.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' With an upper partner, the other contacts are the side neighbours, starting with a
            ' placed tile exactly 30 px to the left (d suffix, value 1 or 4, into chiffre3d).
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle36_6.Left - 30 = ctrl2.Left And triangle36_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle36_6.Top = triangle36_1.Top
                                            triangle36_6.Left = triangle36_1.Left
                                            triangle36_6.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' Then a placed tile exactly 30 px to the right (g suffix, value 2 or 4). Its number
            ' goes into chiffre4g, is paired with chiffre1d, and sets trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle36_6.Left + 30 = ctrl3.Left And triangle36_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle36_6.Top = triangle36_1.Top
                                            triangle36_6.Left = triangle36_1.Left
                                            triangle36_6.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' Same overlap check, using the third strategy's snapped position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_6.Top = ctrl4.Top And triangle36_6.Left = ctrl4.Left And ctrl4.Name <> "triangle36_6" Then
                                    triangle36_6.Enabled = True
                                    triangle36_6.Top = triangle36_1.Top
                                    triangle36_6.Left = triangle36_1.Left
                                    triangle36_6.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Window for the third strategy. Row 1 uses the upper partner, row 2 the left
            ' neighbour (trd3) and row 3 the right neighbour (trh3).
            If trg3 = 1 Then
                Dim calculseul1 As New calculseul()
                calculseul1.Show()
                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2b
                    calculseul1.chiffre2.Text = chiffre1h
                    calculseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul1.chiffre1.Text = chiffre2b
                        calculseul1.chiffre2.Text = chiffre1h
                    Else
                        calculseul1.chiffre1.Text = chiffre1h
                        calculseul1.chiffre2.Text = chiffre2b
                    End If
                    calculseul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre1.Text = chiffre2b
                        calculseul1.chiffre2.Text = chiffre1h
                    Else
                        calculseul1.chiffre1.Text = chiffre1h
                        calculseul1.chiffre2.Text = chiffre2b
                    End If
                    calculseul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul1.chiffre1.Text = chiffre2b
                        calculseul1.chiffre2.Text = chiffre1h
                    Else
                        calculseul1.chiffre1.Text = chiffre1h
                        calculseul1.chiffre2.Text = chiffre2b
                    End If
                    calculseul1.signe1.Text = ":"
                End If
                ' Row 2 pairs chiffre3d with chiffre1g, the same pairing as the second strategy's
                ' row 2.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = ":"
                    End If
                End If
                ' Row 3 pairs chiffre4g with chiffre1d, with the larger value first for
                ' subtraction and division.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre5.Text = chiffre4g
                        calculseul1.chiffre6.Text = chiffre1d
                        calculseul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul1.chiffre5.Text = chiffre4g
                            calculseul1.chiffre6.Text = chiffre1d
                        Else
                            calculseul1.chiffre5.Text = chiffre1d
                            calculseul1.chiffre6.Text = chiffre4g
                        End If
                        calculseul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre5.Text = chiffre4g
                            calculseul1.chiffre6.Text = chiffre1d
                        Else
                            calculseul1.chiffre5.Text = chiffre1d
                            calculseul1.chiffre6.Text = chiffre4g
                        End If
                        calculseul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul1.chiffre5.Text = chiffre4g
                            calculseul1.chiffre6.Text = chiffre1d
                        Else
                            calculseul1.chiffre5.Text = chiffre1d
                            calculseul1.chiffre6.Text = chiffre4g
                        End If
                        calculseul1.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False
                End If
                ' The rows are cleared by trd3 and trh3, so a tile with only its upper partner
                ' gets a single exercise.
                If trh3 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Nothing snapped in any strategy, so the tile returns to triangle36_1's position. Enabled
        ' is left alone because no search disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle36_6.Top = triangle36_1.Top
            triangle36_6.Left = triangle36_1.Left
        End If
        ' Every refusal above returns first, so only an accepted drop gets here with a flag set.
        ' At most one of trg1, trg2 and trg3 can be 1, since each later strategy runs only after
        ' the earlier ones failed, so the counter rises by exactly one per accepted drop.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = (compteurtriangle)
        End If
    End Sub
End Class
