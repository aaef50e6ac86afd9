' Handles the release of the draggable triangle38_5 tile on Panel1. It decides whether the tile
' can snap against a tile already fixed on the board and, if it can, builds an arithmetic exercise
' from the numbers on the touching edges. Three placements are tried in a fixed order: right of an
' anchor, left of an anchor, then above an anchor, and each later one runs only when the earlier
' ones found no anchor. A placement aligns and disables the tile, tests the other touching tiles'
' edge colours, rejects an overlap, and only then opens a calculseul form with one to three number
' pairs and the sign chosen by operation. Any failed check puts the tile back at triangle38_2's
' position and leaves at once, while a success advances compteurtriangle; the tr flags, couleur
' and chiffre values are fields shared with couleur_triangle and chiffrage, so the order of calls
' matters.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over the tile. Only the right button (2) returns early; the
    ''' left button (1) and any other button fall through to the placement logic below.
    ''' </summary>
    Private Sub triangle38_5_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle38_5.MouseUpEvent
        ' The right button swaps this tile for triangle38_6. The placement checks below do not run
        ' afterwards.
        If e.button = 2 Then
            triangle38_5.Visible = False
            triangle38_6.Visible = True
            ' BringToFront raises triangle38_6 above the other Panel1 controls, so the swapped-in
            ' tile is not hidden under tiles that overlap it.
            triangle38_6.BringToFront()
            Exit Sub


        End If
        If e.button = 1 Then
            ' _mouseDown is cleared on a left release only; the placement checks below still run
            ' for any button except the right one.
            _mouseDown = False

        End If
        ' The nine tr flags are not declared in this method, so they keep their values between
        ' releases. They are zeroed here so that a 1 left by an earlier drop cannot skip the left
        ' and above passes or add form rows that the new position does not justify.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed values for this tile's three edges. Each one is paired with a neighbour's value in
        ' the exercise: for example, with operation 1 and an anchor value of 3, row one reads 3 +
        ' 4.
        chiffre1g = 4
        chiffre1d = 8
        chiffre1b = 9

        ' First pass: find an anchor to sit directly right of. Names are rebuilt as
        ' triangle<a>_<b> for a from 1 to 61 and even b only (2, 4, 6), and each name is compared
        ' with every control in Panel1, so a name with no control simply matches nothing.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as anchors, which is the same state this
                        ' handler puts the tile in when it snaps. The anchor must also have a Top
                        ' above socle1's top minus the height of triangle1_1.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 strips the word triangle, so triangle12_4 gives
                            ' couleur1 = coul12_4d. That names the anchor edge this tile would
                            ' touch.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle works from couleur1, and the tests below read
                            ' couleur after it returns, so couleur1 must be set first.
                            Call couleur_triangle()
                            ' Snap window: the tile's Top must be within 10 pixels of the anchor's
                            ' Top, and its Left within 10 of anchor Left + 30. Example: anchor at
                            ' Left 200, Top 100 and tile at 235, 95 give 235 - 230 = 5 and 95 -
                            ' 100 = -5, both inside, so the tile moves to 230, 100.
                            If triangle38_5.Top - ctrl.Top <= 10 And triangle38_5.Top - ctrl.Top >= -10 And triangle38_5.Left - (ctrl.Left + 30) <= 10 And triangle38_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour 3 or 4 lets this side join. Colour 4 is accepted on every
                                ' edge tested in this handler. Any other colour sends the tile
                                ' home at once, even though it was inside the window.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the coul name held in chiffre, and its
                                    ' result is read from chiffred. It is kept as chiffre2d, the
                                    ' anchor's number for row one.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle38_5.Top = ctrl.Top
                                    triangle38_5.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as fixed, which is the state
                                    ' every scan in this handler looks for in placed tiles.
                                    triangle38_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Reject: return to triangle38_2's position. Exit Sub skips
                                    ' the neighbour checks, the form and the counter.
                                    triangle38_5.Top = triangle38_2.Top
                                    triangle38_5.Left = triangle38_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Far-side check: with the tile at its snapped Left, a fixed tile exactly 30 pixels
        ' further right at the same Top is a second contact. Unlike the snap window this
        ' comparison is exact, so only tiles already at the aligned position match.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' The neighbour's g edge faces this tile here, and only colours 2
                                ' or 4 are accepted.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle38_5.Left + 30 = ctrl2.Left And triangle38_5.Top = ctrl2.Top Then


                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 turns on row two of the form, which pairs chiffre3g
                                        ' with this tile's chiffre1d.
                                        trd1 = 1
                                    Else
                                        ' A rejection after snapping must also re-enable the tile,
                                        ' because it was disabled at the snap. Left disabled, a
                                        ' tile sitting at home would look fixed to these scans.
                                        triangle38_5.Top = triangle38_2.Top
                                        triangle38_5.Left = triangle38_2.Left
                                        triangle38_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Check below: a fixed tile exactly 53 pixels lower at the same Left touches this tile's
        ' bottom edge. Its h colour must be 1 or 4, and its number becomes chiffre4h for row
        ' three, paired with chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                If triangle38_5.Top + 53 = ctrl3.Top And triangle38_5.Left = ctrl3.Left Then


                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()

                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle38_5.Top = triangle38_2.Top
                                        triangle38_5.Left = triangle38_2.Left
                                        triangle38_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check, run after the neighbour tests so it sees the final snapped position. A
        ' fixed tile with an odd suffix (_1, _3, _5) at exactly the same Top and Left means the
        ' spot is taken.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' The scan walks odd suffixes, so it reaches triangle38_5 itself,
                            ' which is disabled at this very spot. The name test keeps the tile
                            ' from counting as its own overlap.
                            If triangle38_5.Top = ctrl4.Top And triangle38_5.Left = ctrl4.Left And ctrl4.Name <> "triangle38_5" Then
                                ' Enabled goes back to True so the tile can be dragged again from
                                ' home. An overlapping drop never shows the form or advances the
                                ' counter.
                                triangle38_5.Enabled = True
                                triangle38_5.Top = triangle38_2.Top
                                triangle38_5.Left = triangle38_2.Left
                                triangle38_5.Enabled = True


                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Only a successful right-side snap builds the exercise. A new calculseul is created and
        ' shown before its labels are filled, so each accepted drop opens its own window.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation picks the sign: 1 is +, 2 is -, 3 is x and 4 is :. Any other value leaves
            ' row one's numbers and sign unset.
            If operation = 1 Then
                ' For addition the anchor's number comes first, so chiffre2d = 3 with chiffre1g =
                ' 4 shows 3 + 4.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the value that compares greater goes first, so 3 and 4 show as 4
                ' - 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication order is random. Rnd returns a value in [0, 1), so Int(2 * Rnd()
                ' + 1) is 1 or 2: 1 keeps the anchor first and 2 swaps. Randomize reseeds from the
                ' system timer before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the greater value first, for example 8 and 2 give 8 : 2.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If


            ' Row two is filled only when a far-side neighbour was found, using the same
            ' per-operation ordering as row one.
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
                    mul = Int(2 * Rnd() + 1)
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

            ' Row three uses the tile below in the same way, with chiffre4h against chiffre1b.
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
                    mul = Int(2 * Rnd() + 1)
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

            ' A row with no contact shows / in both numbers and its result box, and that box is
            ' disabled so it takes no input.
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
            ' With only row one present there is nothing to total, so the total box is also set to
            ' / and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If

            'MULTIPLICATION POUR LES CHIFFRES MULTIPLES

            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each shown number gets a multiplier prefix:
                ' nombrechiffre 3 makes m1 read "3 x". Rows two and three get it only if they are
                ' present.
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
        ' Second pass, reached only when no right-side anchor was found. The same scan now looks
        ' for an anchor to sit directly left of, at anchor Left - 30, and tests the anchor's g
        ' edge against colours 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Example: anchor at Left 200, Top 100 and tile at 165, 108 give
                                ' 165 - 170 = -5 and 108 - 100 = 8. Both are inside plus or minus
                                ' 10, so the tile snaps to 170, 100.
                                If triangle38_5.Top - ctrl.Top <= 10 And triangle38_5.Top - ctrl.Top >= -10 And triangle38_5.Left - (ctrl.Left - 30) <= 10 And triangle38_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' The anchor's number is kept as chiffre2g, and row one
                                        ' pairs it with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle38_5.Top = ctrl.Top
                                        triangle38_5.Left = ctrl.Left - 30
                                        triangle38_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' Same rejection as the first pass: the tile goes home and
                                        ' the method ends before any form is built.
                                        triangle38_5.Top = triangle38_2.Top
                                        triangle38_5.Left = triangle38_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the tile left of its anchor, the far side is further left. A fixed tile exactly
            ' 30 pixels left at the same Top, whose d edge is colour 3 or 4, supplies chiffre3d
            ' for row two.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle38_5.Left - 30 = ctrl2.Left And triangle38_5.Top = ctrl2.Top Then


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' Re-enabling undoes the disable done at the snap, as
                                            ' in the first pass.
                                            triangle38_5.Top = triangle38_2.Top
                                            triangle38_5.Left = triangle38_2.Left
                                            triangle38_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Check below as in the first pass: exactly Top + 53, the same Left, and h colour 1 or
            ' 4, giving chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle38_5.Top + 53 = ctrl3.Top And triangle38_5.Left = ctrl3.Left Then


                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle38_5.Top = triangle38_2.Top
                                            triangle38_5.Left = triangle38_2.Left
                                            triangle38_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap rule, applied to the left-snapped position before any form is
            ' shown.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle38_5.Top = ctrl4.Top And triangle38_5.Left = ctrl4.Left And ctrl4.Name <> "triangle38_5" Then
                                    triangle38_5.Enabled = True
                                    triangle38_5.Top = triangle38_2.Top
                                    triangle38_5.Left = triangle38_2.Left
                                    triangle38_5.Enabled = True


                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs chiffre2g with chiffre1d, and row two pairs chiffre3d with chiffre1g.
            ' This tile's side values swap roles compared with the right-side snap.
            If trg2 = 1 Then
                Dim calcul As New calculseul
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
                    mul = Int(2 * Rnd() + 1)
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
                ' Row two appears only when trd2 was set by the far-left neighbour.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Row three uses the tile below, as in the first pass.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Missing rows and a missing total are blanked with / and disabled, by the same
                ' rules as the first pass.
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

                'MULTIPLICATION POUR LES CHIFFRES MULTIPLES

                If chiffremultiple = 1 Then
                    ' The multiplier prefixes follow the same rule as the first pass, limited to
                    ' the rows present.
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
        ' Third pass, reached only when neither side snap found an anchor. The tile is placed
        ' above an anchor, at anchor Top - 53 and the same Left, and the anchor's h edge must be
        ' colour 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                ' The window compares Top against ctrl.Top - 53. Example: anchor
                                ' Top 300 and tile Top 250 give 250 - 300 + 53 = 3, which is
                                ' inside, so Top becomes 247; Left must also be within 10 of the
                                ' anchor's Left.
                                If triangle38_5.Top - ctrl.Top + 53 <= 10 And triangle38_5.Top - ctrl.Top + 53 >= -10 And triangle38_5.Left - ctrl.Left <= 10 And triangle38_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        ' The anchor's number is kept as chiffre2h, and row one
                                        ' pairs it with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle38_5.Top = ctrl.Top - 53
                                        triangle38_5.Left = ctrl.Left
                                        triangle38_5.Enabled = False
                                        trg3 = 1


                                    Else
                                        triangle38_5.Top = triangle38_2.Top
                                        triangle38_5.Left = triangle38_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbours of the raised tile: a fixed tile exactly 30 pixels left with d
            ' colour 3 or 4 supplies chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle38_5.Left - 30 = ctrl2.Left And triangle38_5.Top = ctrl2.Top Then


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle38_5.Top = triangle38_2.Top
                                            triangle38_5.Left = triangle38_2.Left
                                            triangle38_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The neighbour exactly 30 pixels to the right is tested on its g edge with colours 2
            ' or 4. It also sets trd3, so contact on either side turns on row two.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle38_5.Left + 30 = ctrl3.Left And triangle38_5.Top = ctrl3.Top Then


                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()

                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle38_5.Top = triangle38_2.Top
                                            triangle38_5.Left = triangle38_2.Left
                                            triangle38_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap rule, applied to the raised position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle38_5.Top = ctrl4.Top And triangle38_5.Left = ctrl4.Left And ctrl4.Name <> "triangle38_5" Then
                                    triangle38_5.Enabled = True
                                    triangle38_5.Top = triangle38_2.Top
                                    triangle38_5.Left = triangle38_2.Left
                                    triangle38_5.Enabled = True


                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs chiffre2h with chiffre1b. Row two, when trd3 is set, shows chiffre3d
            ' with chiffre1g.
            If trg3 = 1 Then
                Dim calcul As New calculseul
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
                    mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Rows without a contact are blanked and disabled, as in the other passes.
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

                'MULTIPLICATION POUR LES CHIFFRES MULTIPLES

                If chiffremultiple = 1 Then
                    ' The multiplier prefixes follow the same rule, limited to the rows present.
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
        ' The counter advances once per accepted drop, whichever pass succeeded. Drops rejected
        ' earlier left through Exit Sub and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor fell inside any window, so the tile goes back to triangle38_2's position.
        ' Enabled is left as it is, because no pass disabled the tile on this route.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle38_5.Top = triangle38_2.Top
            triangle38_5.Left = triangle38_2.Left
        End If

    End Sub
End Class
