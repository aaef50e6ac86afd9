' Handles the release of the draggable triangle piece triangle42_4 on the Panel1 board: a right
' click swaps it for triangle42_5, while any other release tries to snap it against an already
' placed, disabled odd-numbered triangle. Three placements are tried in a fixed order: 30 pixels
' to the right of a placed piece, 30 pixels to its left, then 53 pixels below it. Each placement
' checks colours through couleur_triangle and reads numbers through chiffrage, with values passed
' in and out through the shared fields couleur1, couleur, chiffre, chiffreg, chiffred and
' chiffreb. A successful drop opens a calculseul form that pairs this piece's side numbers with
' the touching neighbours' numbers under the operator chosen by operation, and adds one to the
' placed-piece counter. A rejected or unmatched drop sends the piece back to triangle42_1's
' position.
Imports Microsoft.Win32
Imports System.Drawing.Drawing2D

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse-button release over the piece. Each numbered side value read from a
    ''' neighbour (chiffre2d, chiffre3g and so on) is written only when its match succeeds, and is
    ''' read later only under the flag set alongside it, so values left over from earlier drops are
    ''' never shown.
    ''' </summary>
    Private Sub triangle42_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle42_4.MouseUpEvent
        'START MOUSE UP
        If e.button = 2 Then
            ' The piece is hidden and replaced rather than moved; triangle42_5 is brought to the
            ' front so it draws over any controls it overlaps.
            triangle42_4.Visible = False
            triangle42_5.Visible = True
            triangle42_5.BringToFront()
            Exit Sub
        End If

        ' Only the left button (1) clears the drag flag; any other non-right button still runs the
        ' placement search below with the flag left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' trg1, trg2 and trg3 record which of the three placements succeeded; trd1..trd3 and
        ' trh1..trh3 record whether that placement's second and third neighbours were found. They
        ' are shared fields that the previous release may have left set, so they must be cleared
        ' before any search.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers on this piece's g, d and h sides. Each row of the calculation form pairs
        ' one of them with the number on the touching side of a neighbour.
        chiffre1g = 7
        chiffre1d = 3
        chiffre1h = 7

        ' Placement 1 searches every odd-suffixed name from triangle1_1 to triangle61_5 for a
        ' placed piece that this one can sit against, 30 pixels to its right on the same row.
        For a = 1 To 61

            For b = 1 To 5 Step 2
                ' The name is rebuilt for every a/b pair and compared with every control in
                ' Panel1, so each candidate costs a full scan of the panel's controls.
                triangle = "triangle" + CStr(a) & "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as placed. The height test accepts only drops
                        ' whose top lies higher than socle1's top minus one triangle height, so
                        ' drops on or near the base never snap.
                        If ctrl.Enabled = False And triangle42_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-letter prefix "triangle", so
                            ' triangle42_1 gives the key coul42_1d. couleur1 is set before
                            ' couleur_triangle is called, and couleur is tested after it returns.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The snap tolerance is 10 pixels each way around the target
                            ' (ctrl.Left + 30, ctrl.Top). Example: a placed piece at Left 200, Top
                            ' 100 gives a target of 200+30=230 and 100. A drop at 236, 95 is off
                            ' by 236-230=6 and 95-100=-5, so it matches and is snapped to exactly
                            ' 230, 100.
                            If triangle42_4.Top - ctrl.Top <= 10 And triangle42_4.Top - ctrl.Top >= -10 _
                                    And triangle42_4.Left - (ctrl.Left + 30) <= 10 And triangle42_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour values 2 or 4 on this neighbour's d side accept the
                                ' piece. Any other value within range is a rejection that ends the
                                ' handler before the other placements are tried.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre uses the same key as couleur1, so chiffrage reads
                                    ' the number for that same side; its result is taken from
                                    ' chiffred.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Later controls in this same scan are compared against the
                                    ' snapped position. Disabling the piece marks it as placed,
                                    ' the same Enabled = False test this code uses to recognise
                                    ' placed pieces.
                                    triangle42_4.top = ctrl.Top
                                    triangle42_4.left = ctrl.Left + 30
                                    triangle42_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The piece has not been disabled on this path, so only its
                                    ' position is restored.
                                    triangle42_4.Top = triangle42_1.Top
                                    triangle42_4.Left = triangle42_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
                'END PRESENCE TRIANGLE CADRE
            Next
        Next

        ' The piece now sits at exact coordinates, so its right-hand neighbour must sit exactly 30
        ' pixels to the right on the same row; equality is used instead of a tolerance.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) & "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                ' The g key selects the neighbour's left side, which touches this
                                ' piece's d side (chiffre1d).
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle42_4.Left + 30 = ctrl2.Left And triangle42_4.Top = ctrl2.Top Then
                                    ' All four colour values 1 to 4 are accepted on a g side.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This undo also re-enables the piece, because the first
                                        ' scan disabled it when snapping. Flags already set stay
                                        ' set, but nothing after this point runs.
                                        triangle42_4.Top = triangle42_1.Top
                                        triangle42_4.Left = triangle42_1.Left
                                        triangle42_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The third neighbour is a placed odd triangle exactly 53 pixels higher at the same Left.
        ' Its b side touches this piece's h side (chiffre1h), and only colour 1 or 4 is accepted
        ' there.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) & "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle42_4.Top - 53 = ctrl3.Top And triangle42_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle42_4.Top = triangle42_1.Top
                                        triangle42_4.Left = triangle42_1.Left
                                        triangle42_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap check runs whatever the search found. If another placed even-suffixed
        ' triangle (2, 4 or 6) already sits at exactly this position, the drop is undone. The name
        ' test excludes this piece, which is itself disabled after a snap and would otherwise
        ' always match.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) & "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            If triangle42_4.Top = ctrl4.Top And triangle42_4.Left = ctrl4.Left And ctrl4.Name <> "triangle42_4" Then
                                ' Leaving here skips the calculation form and the counter.
                                triangle42_4.Enabled = True
                                triangle42_4.Top = triangle42_1.Top
                                triangle42_4.Left = triangle42_1.Left
                                triangle42_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Row 1 always pairs the placed neighbour's d number (chiffre2d) with this piece's g
        ' number (chiffre1g). Rows 2 and 3 are filled only when trd1 or trh1 is set.
        If trg1 = 1 Then
            ' A new calculseul form is created for every successful drop. Show is modeless, so
            ' this handler keeps running and fills the labels while the form is already visible.
            Dim calcul As New calculseul
            calcul.Show()
            ' operation picks the operator. 1 is addition in a fixed order; 2 and 4 put the larger
            ' number first; 3 is multiplication in random order.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' With the larger number first, the subtraction never goes below zero. Example:
                ' chiffre2d = 4 and chiffre1g = 7 give 4 > 7 false, so the row reads 7 - 4. Equal
                ' numbers take the Else branch, which gives the same result.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2 with equal chance, which decides which number is written
                ' first.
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
                ' Division also puts the larger number first, so the row shows the larger value
                ' divided by the smaller.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"


            End If

            'chiffre deduit sur triangle cote droit
            If trd1 = 1 Then
                ' Row 2 pairs the right-hand neighbour's g number (chiffre3g) with this piece's d
                ' number (chiffre1d), using the same operator rules as row 1.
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

            'chifffre en haut a droite
            If trh1 = 1 Then
                ' Row 3 pairs the upper neighbour's b number (chiffre4b) with this piece's h
                ' number (chiffre1h).
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ":"

                End If
            End If


            ' A row with no matching neighbour shows "/" in every field and has its answer box
            ' disabled, so only rows that were found can be answered.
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

            ' The total box is disabled only when row 1 is the only filled row.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's operands are prefixed with
            ' nombrechiffre followed by " x". Rows 2 and 3 get the prefix only if their neighbour
            ' was found.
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


        ' Placement 2 is tried only when placement 1 found nothing. The piece sits 30 pixels to
        ' the left of a placed odd triangle and touches that piece's g side, where colours 1 to 4
        ' are accepted.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) & "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' These are the same placed-piece and height conditions as in
                            ' placement 1.
                            If ctrl.Enabled = False And triangle42_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The same 10-pixel tolerance now applies around ctrl.Left - 30.
                                ' Example: a placed piece at 200, 100 gives a target of 170, 100.
                                ' A drop at 162, 108 is off by -8 and 8, so it snaps to 170, 100.
                                If triangle42_4.Top - ctrl.Top <= 10 And triangle42_4.Top - ctrl.Top >= -10 _
                                        And triangle42_4.Left - (ctrl.Left - 30) <= 10 And triangle42_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or _
                                            couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle42_4.top = ctrl.Top
                                        triangle42_4.left = ctrl.Left - 30
                                        triangle42_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this placement, and this handler
                                        ' never clears it.
                                        gauche = 1
                                    Else
                                        triangle42_4.Top = triangle42_1.Top
                                        triangle42_4.Left = triangle42_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    'END PRESENCE TRIANGLE CADRE
                Next
            Next

            ' Placement 2's second neighbour is on the other side: a piece exactly 30 pixels to
            ' the left whose d side (colour 2 or 4 only) touches this piece's g number chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) & "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle42_4.Left - 30 = ctrl2.Left And triangle42_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle42_4.Top = triangle42_1.Top
                                            triangle42_4.Left = triangle42_1.Left
                                            triangle42_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The upper-neighbour check is identical to placement 1's: same 53-pixel offset, b key
            ' and colours 1 or 4, with the result stored in the shared chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) & "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle42_4.Top - 53 = ctrl3.Top And triangle42_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle42_4.Top = triangle42_1.Top
                                            triangle42_4.Left = triangle42_1.Left
                                            triangle42_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap rejection as after placement 1; it leaves before the form
            ' and the counter.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) & "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle42_4.Top = ctrl4.Top And triangle42_4.Left = ctrl4.Left And ctrl4.Name <> "triangle42_4" Then
                                    triangle42_4.Enabled = True
                                    triangle42_4.Top = triangle42_1.Top
                                    triangle42_4.Left = triangle42_1.Left
                                    triangle42_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'recapitulatif calcul
            If trg2 = 1 Then
                ' Row 1 pairs the neighbour's g number chiffre2g with this piece's chiffre1d. Row
                ' 2 pairs the left-hand neighbour's chiffre3d with chiffre1g. Row 3 pairs
                ' chiffre4b with chiffre1h.
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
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
                    mul = Int(2 * Rnd() + 1)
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

                'chiffre deduit sur triangle cote droit
                If trd2 = 1 Then
                    If operation = 1 Then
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
                        mul = Int(2 * Rnd() + 1)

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

                'chifffre en haut a droite
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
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


        ' Placement 3 is tried only when neither side placement matched. The piece hangs 53 pixels
        ' below a placed odd triangle at the same Left and touches its b side, where only colour 1
        ' or 4 is accepted.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) & "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle42_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The tolerance is 10 pixels around ctrl.Top + 53 and ctrl.Left.
                                ' Example: a placed piece at 200, 100 gives a target of 200, 153.
                                ' A drop at 205, 160 gives 160 - 100 - 53 = 7 and 205 - 200 = 5,
                                ' so it snaps to 200, 153.
                                If triangle42_4.Top - ctrl.Top - 53 <= 10 And triangle42_4.Top - ctrl.Top - 53 >= -10 _
                                        And triangle42_4.Left - ctrl.Left <= 10 And triangle42_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap puts the piece's top exactly 53 pixels below
                                        ' the upper piece, the same offset the exact-match
                                        ' neighbour checks use.
                                        triangle42_4.Top = ctrl.Top + 53
                                        triangle42_4.Left = ctrl.Left

                                        triangle42_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle42_4.Top = triangle42_1.Top
                                        triangle42_4.Left = triangle42_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    'END PRESENCE TRIANGLE CADRE
                Next
            Next

            ' The left-hand neighbour (30 pixels left, d key, colour 2 or 4) supplies chiffre3d
            ' and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) & "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle42_4.Left - 30 = ctrl2.Left And triangle42_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle42_4.Top = triangle42_1.Top
                                            triangle42_4.Left = triangle42_1.Left
                                            triangle42_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right-hand neighbour (30 pixels right, g key, colours 1 to 4) supplies chiffre4g
            ' and sets trh3, so it fills row 3 of the form.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) & "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle42_4.Left + 30 = ctrl3.Left And triangle42_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle42_4.Top = triangle42_1.Top
                                            triangle42_4.Left = triangle42_1.Left
                                            triangle42_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap rejection as in the other two placements.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) & "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle42_4.Top = ctrl4.Top And triangle42_4.Left = ctrl4.Left And ctrl4.Name <> "triangle42_4" Then
                                    triangle42_4.Enabled = True
                                    triangle42_4.Top = triangle42_1.Top
                                    triangle42_4.Left = triangle42_1.Left
                                    triangle42_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'recapitulatif calcul
            If trg3 = 1 Then
                ' Row 1 pairs the upper piece's b number chiffre2b with this piece's chiffre1h.
                ' Row 2 pairs chiffre3d with chiffre1g. Row 3 pairs the right-hand neighbour's
                ' chiffre4g with chiffre1d.
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"

                End If

                'chiffre deduit sur triangle cote droit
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
                        mul = Int(2 * Rnd() + 1)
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

                'chifffre en haut a droite
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"

                    ElseIf operation = 4 Then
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

                ' Rows are filled with "/" and answer boxes disabled here just as on the other two
                ' forms.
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

        ' No placement found a placed piece within tolerance, so the piece returns to
        ' triangle42_1's position and stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle42_4.Top = triangle42_1.Top
            triangle42_4.Left = triangle42_1.Left
        End If
        ' Every drop that reached a calculation form passes here, while every rejection has
        ' already left through Exit Sub, so the counter counts only accepted drops.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub
    'END MOUSE UP

End Class
