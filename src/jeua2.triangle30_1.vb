' Handles releasing the triangle30_1 tile on Panel1. It tries to snap the tile against a tile
' already locked on the board, then checks any other locked tiles it touches, and on success opens
' a calculseul window with one arithmetic row per matched edge. The anchor is searched in three
' passes, in order: the tile to the right of an anchor, to its left, then above it. A later pass
' runs only when no earlier pass locked the tile. Each pass builds "coul…" names from control
' names, calls couleur_triangle and chiffrage, and then reads the shared form fields couleur,
' chiffred, chiffreg and chiffreh. The trg, trd and trh flags are reset on every release; they
' record which edges matched and decide which rows of the exercise are filled, and they also
' decide whether compteurtriangle is increased.
Imports System.Media
Imports System.Console
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every release of triangle30_1. The tile is locked beside or above a tile already on
    ''' the board, and every touching edge must match. If any edge does not match, or no anchor is
    ''' found, the tile goes back to triangle30_2's position. A right release only swaps the visible
    ''' tile for triangle30_2 and does not run these checks.
    ''' </summary>
    Private Sub triangle30_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle30_1.MouseUpEvent
        ' Button 2 only trades which of the two tile controls is visible. BringToFront puts
        ' triangle30_2 above the other Panel1 controls so it can be seen and grabbed. Nothing is
        ' snapped, no flag is reset, and no exercise or counter changes.
        If e.button = 2 Then
            triangle30_1.Visible = False
            triangle30_2.Visible = True

            triangle30_2.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown, but every button other than 2 goes on through the
        ' placement checks below.
        If e.button = 1 Then _mouseDown = False

        ' These flags are form fields, so they must be cleared on each release. Otherwise matches
        ' from an earlier drop would decide the exercise rows and the counter for this one. trg1,
        ' trg2 and trg3 mark which pass found an anchor. trd and trh mark a matched side or
        ' vertical neighbour for that pass.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        'triangle gauche 1
        chiffre1g = 9
        ' These values, with chiffre1g just above, are this tile's own edge numbers. The code
        ' pairs chiffre1g with a neighbour's d number, chiffre1d with a neighbour's g number, and
        ' chiffre1b with a neighbour's h number. Each pair becomes the two operands of one
        ' exercise row.
        chiffre1d = 1
        chiffre1b = 4
        'triangle de droite triangle30-1
        For a = 1 To 61
            ' Only even suffixes 2, 4 and 6 are tried as anchors. Every generated name is compared
            ' against every Panel1 control, so the work is 61 × 3 × the number of controls. A name
            ' with no matching control is simply skipped.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must be locked (Enabled = False) and must have its Top more
                        ' than one triangle1_1 height above socle1. For example, with socle1.Top
                        ' 500 and a height of 50, only Tops below 450 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", and a
                            ' length of 12 covers any suffix. For example, "triangle12_4" gives
                            ' "coul12_4d". The trailing letter selects the anchor's d edge, the
                            ' one the tile will touch.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            '------------------------------------------------------coordonnées droites triangle----------------------------------------------------
                            If triangle30_1.Top - ctrl.Top <= 10 And triangle30_1.Top - ctrl.Top >= -10 And triangle30_1.Left - (ctrl.Left + 30) <= 10 And triangle30_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' For a d edge, couleur 2 or 4 is accepted. The other passes
                                ' accept 3 or 4 for a g edge and 1 or 4 for an h edge, so 4 fits
                                ' every edge.
                                If couleur = 2 Or couleur = 4 Then
                                    ' The same "coul…d" name is given to chiffrage, and the number
                                    ' for that edge is then taken from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact grid position matters because the
                                    ' neighbour checks below use exact equality (Left + 30, Top +
                                    ' 53) rather than the ±10 window.
                                    triangle30_1.Top = ctrl.Top
                                    triangle30_1.Left = ctrl.Left + 30
                                    '--------------------------------------------------Empecher le déplacement du triangle30_1--------------------------------------------------------
                                    triangle30_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection ends the handler before any exercise window opens
                                    ' and before compteurtriangle changes.
                                    triangle30_1.Top = triangle30_2.Top
                                    triangle30_1.Left = triangle30_2.Left
                                    Exit Sub

                                End If
                            End If


                        End If
                    End If
                Next
            Next
        Next
        'triangle30_1 à droite
        If trg1 = 1 Then
            ' This search runs only after an anchor was found, because it measures from the
            ' snapped position.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The "g" suffix reads the neighbour's left edge, which touches
                                ' the tile's right edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                '------------------------------------------------------coordonnées droites triangle----------------------------------------------------
                                If triangle30_1.Left + 30 = ctrl2.Left And triangle30_1.Top = ctrl2.Top Then
                                    ' A g edge is accepted for couleur 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g is later paired with chiffre1d in the second
                                        ' exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' The snap above disabled the tile, so it must be
                                        ' re-enabled here. Without that, it would sit at
                                        ' triangle30_2's position and could no longer be dragged.
                                        triangle30_1.Top = triangle30_2.Top
                                        triangle30_1.Left = triangle30_2.Left
                                        triangle30_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If


                            End If
                        End If
                    Next
                Next
            Next
        End If


        'triangle en haut -1
        If trg1 = 1 Then
            ' This search looks for a locked tile directly below the snapped tile, using its "h"
            ' edge, and accepts couleur 1 or 4.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                '------------------------------------------------------coordonnées haut triangle----------------------------------------------------
                                If triangle30_1.Top + 53 = ctrl3.Top And triangle30_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        ' chiffre4h is later paired with chiffre1b in the third
                                        ' exercise row.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' Same recovery as for a rejected side neighbour: move the
                                        ' tile back, re-enable it, and stop without an exercise or
                                        ' a count.
                                        triangle30_1.Top = triangle30_2.Top
                                        triangle30_1.Left = triangle30_2.Left
                                        triangle30_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If


                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' triangle dessous ou laisser le déplacement
        For h = 1 To 61
            ' Odd suffixes 1, 3 and 5 form the other set of tiles. If a locked one has exactly the
            ' tile's Top and Left, that slot is already taken.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle30_1 has an odd suffix and,
                            ' once snapped and disabled, sits at exactly this position. Without
                            ' it, the tile would always match itself. This check also runs when no
                            ' anchor was found, so a drop onto an occupied odd slot ends the
                            ' handler before the left and above passes are tried.
                            If triangle30_1.Top = ctrl4.Top And triangle30_1.Left = ctrl4.Left And ctrl4.Name <> "triangle30_1" Then

                                ' Re-enabling undoes a lock set by the snap, so the returned tile
                                ' can be dragged again.
                                triangle30_1.Enabled = True
                                triangle30_1.Top = triangle30_2.Top
                                triangle30_1.Left = triangle30_2.Left
                                triangle30_1.Enabled = True
                                Exit Sub
                            End If


                        End If
                    End If
                Next
            Next
        Next

        ' The exercise is built only when pass 1 locked the tile. Reaching this point means no
        ' touching edge was rejected and the slot was free.
        If trg1 = 1 Then
            ' A new calculseul opens on each successful drop. Show does not wait, so the fields
            ' are filled after the window appears.
            Dim calcul As New calculseul
            calcul.Show()

            ' The form field operation picks the arithmetic: 1 is +, 2 is −, 3 is ×, 4 is :. Any
            ' other value leaves row 1's operands and sign unset.
            If operation = 1 Then
                ' Row 1 pairs the anchor's d number with this tile's g number.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the shown difference is never
                ' negative. Example: chiffre2d 3 and chiffre1g 9 give "9 − 3".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Int(2 × Rnd() + 1) is 1 or 2, because Rnd lies in [0, 1). For example, Rnd 0.7
                ' gives Int(2.4) = 2, so the tile's own number is shown first. Multiplication does
                ' not depend on order, so this only varies how the row looks.
                Randomize()
                mul = (Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For division the larger number becomes the dividend, using the same rule as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 is filled only if the right-hand neighbour matched. It pairs that neighbour's
            ' g number with this tile's d number.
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
                    mul = (Int((2 * Rnd()) + 1))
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
            ' Row 3 is filled only if the neighbour below matched. It pairs that neighbour's h
            ' number with this tile's b number.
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
                    mul = (Int((2 * Rnd()) + 1))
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

            ' Rows without a matched neighbour show "/" and their answer box is disabled, so only
            ' real rows can be answered.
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
            ' The total box is disabled only when row 1 is the sole row.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label gets nombrechiffre followed by " x".
            ' m1 and m2 always get it; the other pairs get it only for rows that exist.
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
        '-------------Calcul du triangleg

        If trg1 = 0 Then
            ' Second pass: the tile is placed to the left of an anchor. It runs only when pass 1
            ' found no anchor.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The "g" suffix reads the anchor's left edge, which touches the
                                ' tile's right edge.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                '------------------------------------------------------coordonnées droites triangle----------------------------------------------------
                                If triangle30_1.Top - ctrl.Top <= 10 And triangle30_1.Top - ctrl.Top >= -10 And triangle30_1.Left - (ctrl.Left - 30) <= 10 And triangle30_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A g edge accepts couleur 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre2g is paired with chiffre1d in row 1 of this
                                        ' pass's exercise.
                                        chiffre2g = chiffreg
                                        triangle30_1.Top = ctrl.Top
                                        triangle30_1.Left = ctrl.Left - 30
                                        '--------------------------------------------------Empecher le déplacement du triangle30_1--------------------------------------------------------
                                        triangle30_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here, when the tile locks on the left
                                        ' of its anchor.
                                        gauche = 1
                                    Else

                                        ' Rejection ends the handler with no exercise and no
                                        ' count.
                                        triangle30_1.Top = triangle30_2.Top
                                        triangle30_1.Left = triangle30_2.Left

                                        Exit Sub

                                    End If
                                End If


                            End If
                        End If
                    Next
                Next
            Next
            'triangle30_1 à droite
            If trg2 = 1 Then
                ' This search looks for a locked tile directly to the left of the snapped tile,
                ' using its "d" edge, and accepts couleur 2 or 4.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    '------------------------------------------------------coordonnées droites triangle----------------------------------------------------
                                    If triangle30_1.Left - 30 = ctrl2.Left And triangle30_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            ' chiffre3d is later paired with chiffre1g in row 2.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' This undoes the snap and lock, as in pass 1, before
                                            ' stopping.
                                            triangle30_1.Top = triangle30_2.Top
                                            triangle30_1.Left = triangle30_2.Left

                                            triangle30_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If


                                End If
                            End If
                        Next
                    Next
                Next
            End If


            'triangle en haut -1
            If trg2 = 1 Then
                ' This is the same check for a locked neighbour 53 pixels below as in pass 1, and
                ' it fills chiffre4h and trh2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    '------------------------------------------------------coordonnées haut triangle----------------------------------------------------
                                    If triangle30_1.Top + 53 = ctrl3.Top And triangle30_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle30_1.Top = triangle30_2.Top
                                            triangle30_1.Left = triangle30_2.Left

                                            triangle30_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If


                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' triangle dessous ou laisser le déplacement
            For h = 1 To 61
                ' This is the same occupied-slot check as in pass 1. A match releases the lock and
                ' returns the tile, leaving pass 3 untried.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle30_1.Top = ctrl4.Top And triangle30_1.Left = ctrl4.Left And ctrl4.Name <> "triangle30_1" Then

                                    triangle30_1.Enabled = True
                                    triangle30_1.Top = triangle30_2.Top
                                    triangle30_1.Left = triangle30_2.Left

                                    triangle30_1.Enabled = True
                                    Exit Sub
                                End If


                            End If
                        End If
                    Next
                Next
            Next

            ' This builds the exercise for a tile locked on the left of its anchor, with the same
            ' layout rules as pass 1.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()

                If operation = 1 Then
                    ' Row 1 pairs the anchor's g number with this tile's d number.
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' The larger value is placed first for subtraction.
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
                    ' mul is 1 or 2 and only chooses the display order of the two factors.
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g

                    End If

                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' The larger value becomes the dividend.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbour's d number with this tile's g number.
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
                        mul = (Int((2 * Rnd()) + 1))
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
                ' Row 3 uses the neighbour below exactly as in pass 1.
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
                        mul = (Int((2 * Rnd()) + 1))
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

                ' Unmatched rows get "/" and disabled answer boxes, and total is disabled when row
                ' 1 is alone.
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

                ' Multiplier labels are added only for rows that exist.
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



        '----------------------------------------------------------------------------calcul du triangle en haut

        If trg1 = 0 And trg2 = 0 Then
            ' Third pass: the tile is placed above an anchor. It runs only when neither side pass
            ' locked the tile.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The "h" suffix reads the anchor's top edge, which touches the
                                ' tile's bottom edge.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                ' The target Top is 53 pixels above the anchor, on the same Left.
                                ' Example: anchor Top 300 and a release at Top 250 give 250 − 300
                                ' + 53 = 3, inside ±10.
                                If triangle30_1.Top - ctrl.Top + 53 <= 10 And triangle30_1.Top - ctrl.Top + 53 >= -10 And triangle30_1.Left - ctrl.Left <= 10 And triangle30_1.Left - ctrl.Left >= -10 Then
                                    ' An h edge accepts couleur 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        ' The tile snaps to exactly one row step above the anchor,
                                        ' so the side checks below can use exact equality.
                                        triangle30_1.Top = ctrl.Top - 53
                                        triangle30_1.Left = ctrl.Left
                                        '--------------------------------------------------Empecher le déplacement du triangle30_1--------------------------------------------------------
                                        triangle30_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle30_1.Top = triangle30_2.Top
                                        triangle30_1.Left = triangle30_2.Left

                                        Exit Sub

                                    End If
                                End If


                            End If
                        End If
                    Next
                Next
            Next
            'triangle30_1 à droite
            If trg3 = 1 Then
                ' This search looks for a locked tile directly to the left of the snapped tile,
                ' using its "d" edge and couleur 2 or 4, as in pass 2.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    '------------------------------------------------------coordonnées droites triangle----------------------------------------------------
                                    If triangle30_1.Left - 30 = ctrl2.Left And triangle30_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' This undoes the snap and lock before stopping, as in
                                            ' the other passes.
                                            triangle30_1.Top = triangle30_2.Top
                                            triangle30_1.Left = triangle30_2.Left

                                            triangle30_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If


                                End If
                            End If
                        Next
                    Next
                Next
            End If

            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    ' This search looks for a locked tile directly to the right,
                                    ' at Left + 30 on the same Top, checking couleur 3 or 4 and
                                    ' reading a g number into chiffre3g.
                                    If triangle30_1.Left + 30 = ctrl3.Left And triangle30_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            ' Rejection here also returns and re-enables the tile
                                            ' before stopping.
                                            triangle30_1.Top = triangle30_2.Top
                                            triangle30_1.Left = triangle30_2.Left

                                            triangle30_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If


                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' triangle dessous ou laisser le déplacement
            For h = 1 To 61
                ' This is the same occupied-slot check as in the other passes. It runs last, after
                ' the tile has been snapped.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle30_1.Top = ctrl4.Top And triangle30_1.Left = ctrl4.Left And ctrl4.Name <> "triangle30_1" Then

                                    triangle30_1.Enabled = True
                                    triangle30_1.Top = triangle30_2.Top
                                    triangle30_1.Left = triangle30_2.Left

                                    triangle30_1.Enabled = True
                                    Exit Sub
                                End If


                            End If
                        End If
                    Next
                Next
            Next

            ' This builds the exercise for a tile locked above its anchor.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()

                If operation = 1 Then
                    ' Row 1 pairs the anchor's h number with this tile's b number.
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' The larger value is placed first for subtraction.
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
                    ' mul is 1 or 2 and only chooses the display order of the two factors.
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h

                    End If

                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' The larger value becomes the dividend.
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbour's d number, chiffre3d, with this tile's g number.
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
                        mul = (Int((2 * Rnd()) + 1))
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

                ' Row 3 is filled from chiffre4h and chiffre1b when trh3 is 1, using the same
                ' ordering rules.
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
                        mul = (Int((2 * Rnd()) + 1))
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
                ' Rows without a matched neighbour show "/" and have disabled answer boxes.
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
                ' total is disabled when row 1 is alone.
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                ' Multiplier labels are added only for rows that exist.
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

        ' The counter goes up once per drop that reached this point with a lock from any pass.
        ' Every rejection path exited earlier, so those drops are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No pass found an anchor, for example when the tile was dropped in empty space. It is
        ' sent back to triangle30_2's position without an exercise.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle30_1.Top = triangle30_2.Top
            triangle30_1.Left = triangle30_2.Left
        End If
    End Sub
End Class
