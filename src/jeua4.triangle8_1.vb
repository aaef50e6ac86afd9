' Handles the release of the draggable piece triangle8_1 on Panel1. A right click swaps it for
' triangle8_2, and a drop tries to lock it against a piece that is already placed. Three attempts
' run in order: join on the right of a piece, on its left, or above it, and each later attempt
' runs only when the earlier ones found no anchor. After a join the handler looks for extra
' neighbours and rejects any overlap with another placed piece. It then opens a calculseul form
' filled with the paired side values and the sign chosen by operation, while shared form fields
' carry couleur codes, side values and join flags between these steps.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Only the piece's Left and Top at the moment of release decide every placement test below.
    ''' Apart from the right-button swap, the handler ends in one of two ways: triangle8_1 stays
    ''' disabled at a snapped position, or it is moved onto triangle8_2's coordinates.
    ''' </summary>
    Private Sub triangle8_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle8_1.MouseUpEvent
        ' With the VB6-style button codes of this ActiveX event, 2 is the right button. The piece
        ' is hidden and triangle8_2 is shown in its place and raised above the other controls, and
        ' no placement test is made.
        If (e.button = 2) Then
            triangle8_1.Visible = False
            triangle8_2.Visible = True
            triangle8_2.BringToFront()
            Exit Sub

        End If
        ' Code 1 is the left button, so the drag flag is cleared before placement is tested.
        If (e.button = 1) Then
            _mouseDown = False
        End If
        ' All nine join flags start at 0 on every release. trg1, trg2 and trg3 record the first
        ' join of attempts 1, 2 and 3, trd* a side neighbour and trh* a lower neighbour, and every
        ' later step branches only on these flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed values of this piece's own sides, used as one operand of each pair.
        ' chiffre1g faces a neighbour's d value, chiffre1d faces a neighbour's g value, and
        ' chiffre1b faces a value read from an h side.
        chiffre1g = 1
        chiffre1d = 2
        chiffre1b = 7
        ' Attempt 1 builds every name triangleA_B, with A from 1 to 61 and B in 2, 4 and 6, and
        ' matches it by Name against the controls of Panel1. Each name costs a full pass over
        ' Panel1.Controls, so this triple loop makes 183 passes.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                ' For a = 12 and b = 4 the name is "triangle12_4". "triangle" has 8 characters, so
                ' Mid from position 9 yields "12_4" and couleur1 becomes "coul12_4d", the key for
                ' that piece's d side.
                triangle = ("triangle" & a & "_" & b)
                For Each ctrl In Panel1.Controls
                    ' A candidate anchor must be disabled, which is how these scans recognise a
                    ' placed piece. It must also sit higher than socle1.Top minus one piece height
                    ' (triangle1_1.Height), so controls on or near socle1 are never used as
                    ' anchors. The neighbour scans further down drop this height filter.
                    If (ctrl.Name = triangle And Not (ctrl.Enabled) And ctrl.Top < socle1.Top - triangle1_1.Height) Then
                        couleur1 = "coul" & Mid(triangle, 9, 12) & ("d")
                        ' couleur_triangle is relied on to turn the key in couleur1 into the
                        ' numeric couleur tested below. The key must be set first, or couleur
                        ' would still describe the previous piece.
                        couleur_triangle()
                        ' This is the tolerance test: the drop point must lie within 10 pixels,
                        ' either way, of the spot 30 pixels right of the anchor at the same Top.
                        ' Example: an anchor at Left 100, Top 200 and a drop at Left 135, Top 206
                        ' give 135 - 130 = 5 and 206 - 200 = 6. Both are inside -10..10, so the
                        ' piece snaps to Left 130, Top 200.
                        If (triangle8_1.Top - ctrl.Top <= 10 And triangle8_1.Top - ctrl.Top >= -10 And triangle8_1.Left - (ctrl.Left + 30) <= 10 And triangle8_1.Left - (ctrl.Left + 30) >= -10) Then
                            ' Only couleur 2 or 4 on the anchor's d side allows this join. Any
                            ' other code moves triangle8_1 onto triangle8_2's coordinates and
                            ' leaves the handler, so no form is opened and the counter is
                            ' unchanged.
                            If (couleur = 2 Or couleur = 4) Then
                                ' chiffrage is relied on to read the key in chiffre and leave the
                                ' side value in chiffred. The value is copied at once because the
                                ' later neighbour lookups reuse chiffre and chiffrage.
                                chiffre = ("coul") & Mid(triangle, 9, 12) & ("d")
                                chiffrage()
                                chiffre2d = chiffred
                                ' Snapping to exact coordinates is what lets the neighbour and
                                ' overlap tests below use plain equality instead of a tolerance.
                                ' Setting Enabled to False marks triangle8_1 as placed, the same
                                ' way the scans recognise other pieces.
                                triangle8_1.Top = ctrl.Top
                                triangle8_1.Left = ctrl.Left + 30
                                triangle8_1.Enabled = False
                                ' The scan does not stop after a match. The remaining controls are
                                ' compared with the snapped position, so a second close anchor
                                ' with an unsuitable code would still send the piece back.
                                trg1 = 1
                            Else
                                triangle8_1.Top = triangle8_2.Top
                                triangle8_1.Left = triangle8_2.Left
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This is the second neighbour for attempt 1. A placed piece exactly 30 pixels right of
        ' the snapped position touches triangle8_1's other side, so its g side must carry couleur
        ' 3 or 4. Having no such neighbour is allowed, and trd1 simply stays 0.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = ("triangle" & c & "_" & d)
                    For Each ctrl2 In Panel1.Controls
                        If (ctrl2.Name = triangle2 And Not (ctrl2.Enabled)) Then
                            couleur1 = "coul" & Mid(triangle2, 9, 12) & ("g")
                            couleur_triangle()
                            ' The exact match works because the snap set Left and Top from the
                            ' anchor's coordinates. For example, a snapped Left of 130 needs a
                            ' neighbour at Left 160 with the same Top.
                            If (triangle8_1.Left + 30 = ctrl2.Left And triangle8_1.Top = ctrl2.Top) Then
                                If (couleur = 3 Or couleur = 4) Then
                                    chiffre = ("coul") & Mid(triangle2, 9, 12) & ("g")
                                    chiffrage()
                                    chiffre3g = chiffreg
                                    trd1 = 1

                                Else
                                    ' A neighbour with the wrong code cancels the whole placement.
                                    ' The piece goes back to triangle8_2's position, and Enabled
                                    ' is restored to undo the snap's Enabled = False.
                                    triangle8_1.Top = triangle8_2.Top
                                    triangle8_1.Left = triangle8_2.Left
                                    triangle8_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This is the lower neighbour for attempt 1. A placed piece at the same Left and exactly
        ' 53 pixels lower must offer couleur 1 or 4 on its h side. 53 is the same vertical step
        ' attempt 3 uses when it snaps.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = ("triangle" & f & "_" & g)
                    For Each ctrl3 In Panel1.Controls
                        If (ctrl3.Name = triangle3 And Not (ctrl3.Enabled)) Then
                            couleur1 = "coul" & Mid(triangle3, 9, 12) & ("h")
                            couleur_triangle()
                            If (triangle8_1.Top + 53 = ctrl3.Top And triangle8_1.Left = ctrl3.Left) Then
                                If (couleur = 1 Or couleur = 4) Then
                                    chiffre = ("coul") & Mid(triangle3, 9, 12) & ("h")
                                    chiffrage()
                                    ' chiffre4h holds the lower neighbour's value for all three
                                    ' attempts, and row 3 of each form reads it.
                                    chiffre4h = chiffreh
                                    trh1 = 1

                                Else
                                    triangle8_1.Top = triangle8_2.Top
                                    triangle8_1.Left = triangle8_2.Left
                                    triangle8_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This is the overlap check. Names with odd suffixes 1, 3 and 5 are scanned, and any
        ' disabled one sitting exactly at triangle8_1's Left and Top means the spot is taken.
        ' triangle8_1 itself has suffix 1 and is disabled after a snap, so it is excluded by name.
        ' Anchors and neighbours above are looked up only among even suffixes.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = ("triangle" & h & "_" & i)
                For Each ctrl4 In Panel1.Controls
                    If (ctrl4.Name = triangle4 And Not (ctrl4.Enabled)) Then
                        If (triangle8_1.Top = ctrl4.Top And triangle8_1.Left = ctrl4.Left And Not (ctrl4.Name = "triangle8_1")) Then
                            ' The piece returns to triangle8_2's coordinates and is enabled again,
                            ' which undoes any snap made above. No form is shown and the counter
                            ' is unchanged.
                            triangle8_1.Enabled = True
                            triangle8_1.Top = triangle8_2.Top
                            triangle8_1.Left = triangle8_2.Left
                            triangle8_1.Enabled = True
                            Exit Sub
                        End If

                    End If
                Next
            Next
        Next
        ' Attempt 1 succeeded and nothing overlapped, so a new calculseul form is created and
        ' shown. Every successful release opens its own instance, and row 1 pairs the anchor's d
        ' value with chiffre1g.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()

            ' operation selects the sign: 1 to 4 give +, -, x and :. Any other value leaves the
            ' first row's operands and sign unset.
            If operation = 1 Then ' opération est une addition
                ' on doit ajouter ( + ) les valeurs contenues à gauche et à droite
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' on doit soustraire ( - ) les valeurs contenues à gauche et à droite
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' on doit multiplier ( x) les valeurs contenues à gauche et à droite
                Randomize()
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
                ' on doit diviser ( : ) les valeurs contenues à gauche et à droite
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour was found. It pairs that
            ' neighbour's g value with chiffre1d (fixed at 2), using the same ordering rules as
            ' row 1.
            If trd1 = 1 Then
                If operation = 1 Then ' opération est une addition
                    ' on doit ajouter ( + ) les valeurs contenues à gauche et à droite
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' on doit soustraire ( - ) les valeurs contenues à gauche et à droite
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' on doit multiplier ( x) les valeurs contenues à gauche et à droite
                    Randomize()
                    ' This is a separate coin flip, so row 2's operand order is drawn
                    ' independently of row 1's.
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
                    ' on doit diviser ( : ) les valeurs contenues à gauche et à droite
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
            ' Row 3 likewise needs trh1. It pairs the lower neighbour's h value with chiffre1b,
            ' which is fixed at 7 in this handler.
            If trh1 = 1 Then
                If operation = 1 Then ' opération est une addition
                    ' on doit ajouter ( + ) les valeurs contenues à gauche et à droite
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' on doit soustraire ( - ) les valeurs contenues à gauche et à droite
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    ' on doit multiplier ( x) les valeurs contenues à gauche et à droite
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
                    ' on doit diviser ( : ) les valeurs contenues à gauche et à droite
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
            ' A row without a neighbour shows "/" in both operands and in its result control, and
            ' that control is disabled, so only rows holding a real pair stay active.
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
            ' With neither extra row present, the total control is disabled too, leaving a
            ' single-row calculation.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every used row gets nombrechiffre followed by " x". For
            ' example, nombrechiffre 3 puts "3 x" in m1 and m2, and in m3 to m6 only for rows
            ' whose flags are set.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & (" x")
                calcul.m2.Text = nombrechiffre & (" x")
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & (" x")
                    calcul.m4.Text = nombrechiffre & (" x")
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & (" x")
                    calcul.m6.Text = nombrechiffre & (" x")
                End If
            End If
        End If
        ' Attempt 2 runs only when attempt 1 found no anchor. It mirrors attempt 1, placing
        ' triangle8_1 30 pixels left of a placed piece whose g side has couleur 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = ("triangle" & a & "_" & b)
                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle And Not (ctrl.Enabled) And ctrl.Top < socle1.Top - triangle1_1.Height) Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & ("g")
                            couleur_triangle()
                            ' Example: an anchor at Left 100 gives a target of Left 70. A drop at
                            ' Left 62 gives 62 - 70 = -8, which is inside -10..10, so the piece
                            ' snaps to Left 70 at the anchor's Top.
                            If (triangle8_1.Top - ctrl.Top <= 10 And triangle8_1.Top - ctrl.Top >= -10 And triangle8_1.Left - (ctrl.Left - 30) <= 10 And triangle8_1.Left - (ctrl.Left - 30) >= -10) Then
                                If (couleur = 3 Or couleur = 4) Then
                                    chiffre = ("coul") & Mid(triangle, 9, 12) & ("g")
                                    chiffrage()
                                    ' The anchor's value goes into chiffre2g rather than chiffre2d
                                    ' because this join uses the anchor's g side.
                                    chiffre2g = chiffreg
                                    triangle8_1.Top = ctrl.Top
                                    triangle8_1.Left = ctrl.Left - 30
                                    triangle8_1.Enabled = False
                                    trg2 = 1
                                    ' gauche is set here and nowhere else in this handler. It
                                    ' marks that the join was made with the piece on the anchor's
                                    ' left.
                                    gauche = 1
                                Else
                                    triangle8_1.Top = triangle8_2.Top
                                    triangle8_1.Left = triangle8_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This neighbour lies on the far side from the anchor. A placed piece exactly 30
            ' pixels further left must have couleur 2 or 4 on its d side, and it sets trd2.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = ("triangle" & c & "_" & d)
                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2 And Not (ctrl2.Enabled)) Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & ("d")
                                couleur_triangle()
                                ' Example: a snapped Left of 70 needs a neighbour at Left 40 with
                                ' the same Top.
                                If (triangle8_1.Left - 30 = ctrl2.Left And triangle8_1.Top = ctrl2.Top) Then
                                    If (couleur = 2 Or couleur = 4) Then
                                        chiffre = ("coul") & Mid(triangle2, 9, 12) & ("d")
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd2 = 1

                                    Else
                                        triangle8_1.Top = triangle8_2.Top
                                        triangle8_1.Left = triangle8_2.Left
                                        triangle8_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This lower-neighbour check matches attempt 1's: same Left, exactly 53 pixels lower,
            ' couleur 1 or 4 on the h side. It sets trh2 and reuses chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle" & f & "_" & g)
                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3 And Not (ctrl3.Enabled)) Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & ("h")
                                couleur_triangle()
                                If (triangle8_1.Top + 53 = ctrl3.Top And triangle8_1.Left = ctrl3.Left) Then
                                    If (couleur = 1 Or couleur = 4) Then
                                        chiffre = ("coul") & Mid(triangle3, 9, 12) & ("h")
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh2 = 1

                                    Else
                                        ' Rejecting the lower neighbour undoes the snap the same
                                        ' way: back to triangle8_2's spot with Enabled restored.
                                        triangle8_1.Top = triangle8_2.Top
                                        triangle8_1.Left = triangle8_2.Left
                                        triangle8_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap rule is applied to attempt 2's snapped position. Reaching the form
            ' below requires passing it.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = ("triangle" & h & "_" & i)
                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4 And Not (ctrl4.Enabled)) Then
                            If (triangle8_1.Top = ctrl4.Top And triangle8_1.Left = ctrl4.Left And Not (ctrl4.Name = "triangle8_1")) Then
                                triangle8_1.Enabled = True
                                triangle8_1.Top = triangle8_2.Top
                                triangle8_1.Left = triangle8_2.Left
                                triangle8_1.Enabled = True
                                Exit Sub
                            End If

                        End If
                    Next
                Next
            Next
            ' This is the form for attempt 2. Row 1 pairs the anchor's g value with chiffre1d, row
            ' 2 pairs the far neighbour's d value with chiffre1g, and row 3 works as in attempt 1.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then ' opération est une addition
                    ' on doit ajouter ( + ) les valeurs contenues à gauche et à droite
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' on doit soustraire ( - ) les valeurs contenues à gauche et à droite
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' on doit multiplier ( x) les valeurs contenues à gauche et à droite
                    Randomize()
                    ' The operand order of row 1 is again a random 1-or-2 draw.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' on doit diviser ( : ) les valeurs contenues à gauche et à droite
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then ' opération est une addition
                        ' on doit ajouter ( + ) les valeurs contenues à gauche et à droite
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' on doit soustraire ( - ) les valeurs contenues à gauche et à droite
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        ' on doit multiplier ( x) les valeurs contenues à gauche et à droite
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        ' on doit diviser ( : ) les valeurs contenues à gauche et à droite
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

                If trh2 = 1 Then
                    If operation = 1 Then ' opération est une addition
                        ' on doit ajouter ( + ) les valeurs contenues à gauche et à droite
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' on doit soustraire ( - ) les valeurs contenues à gauche et à droite
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        ' on doit multiplier ( x) les valeurs contenues à gauche et à droite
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
                        ' on doit diviser ( : ) les valeurs contenues à gauche et à droite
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
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & (" x")
                    calcul.m2.Text = nombrechiffre & (" x")
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & (" x")
                        calcul.m4.Text = nombrechiffre & (" x")
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & (" x")
                        calcul.m6.Text = nombrechiffre & (" x")
                    End If
                End If
            End If
        End If
        ' Attempt 3 runs only when neither side join worked. It places triangle8_1 53 pixels above
        ' a placed piece at the same Left, provided that piece's h side has couleur 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = ("triangle" & a & "_" & b)
                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle And Not (ctrl.Enabled) And ctrl.Top < socle1.Top - triangle1_1.Height) Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & ("h")
                            couleur_triangle()
                            ' Example: an anchor at Top 200, Left 100 and a drop at Top 150, Left
                            ' 104 give 150 - 200 + 53 = 3 and 104 - 100 = 4. Both are within 10,
                            ' so the piece snaps to Top 147, Left 100.
                            If (triangle8_1.Top - ctrl.Top + 53 <= 10 And triangle8_1.Top - ctrl.Top + 53 >= -10 And triangle8_1.Left - ctrl.Left <= 10 And triangle8_1.Left - ctrl.Left >= -10) Then
                                If (couleur = 1 Or couleur = 4) Then
                                    chiffre = ("coul") & Mid(triangle, 9, 12) & ("h")
                                    chiffrage()
                                    chiffre2h = chiffreh
                                    ' Setting Top 53 above the anchor uses the same vertical step
                                    ' as the lower-neighbour tests of the other attempts.
                                    triangle8_1.Top = ctrl.Top - 53
                                    triangle8_1.Left = ctrl.Left
                                    triangle8_1.Enabled = False
                                    trg3 = 1
                                Else
                                    triangle8_1.Top = triangle8_2.Top
                                    triangle8_1.Left = triangle8_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This checks the side neighbours of the snapped position. One exactly 30 pixels left
            ' must offer couleur 2 or 4 on its d side, and its value goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = ("triangle" & c & "_" & d)
                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2 And Not (ctrl2.Enabled)) Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & ("d")
                                couleur_triangle()
                                If (triangle8_1.Left - 30 = ctrl2.Left And triangle8_1.Top = ctrl2.Top) Then
                                    If (couleur = 2 Or couleur = 4) Then
                                        chiffre = ("coul") & Mid(triangle2, 9, 12) & ("d")
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd3 = 1

                                    Else
                                        triangle8_1.Top = triangle8_2.Top
                                        triangle8_1.Left = triangle8_2.Left
                                        triangle8_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A neighbour exactly 30 pixels right must offer couleur 3 or 4 on its g side. It
            ' stores chiffre3g and sets the same trd3 flag as the left-hand neighbour.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle" & f & "_" & g)
                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3 And Not (ctrl3.Enabled)) Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & ("g")
                                couleur_triangle()
                                If (triangle8_1.Left + 30 = ctrl3.Left And triangle8_1.Top = ctrl3.Top) Then
                                    If (couleur = 3 Or couleur = 4) Then
                                        chiffre = ("coul") & Mid(triangle3, 9, 12) & ("g")
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd3 = 1
                                    Else
                                        triangle8_1.Top = triangle8_2.Top
                                        triangle8_1.Left = triangle8_2.Left
                                        triangle8_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap rule is applied to attempt 3's snapped position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = ("triangle" & h & "_" & i)
                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4 And Not (ctrl4.Enabled)) Then
                            If (triangle8_1.Top = ctrl4.Top And triangle8_1.Left = ctrl4.Left And Not (ctrl4.Name = "triangle8_1")) Then
                                triangle8_1.Enabled = True
                                triangle8_1.Top = triangle8_2.Top
                                triangle8_1.Left = triangle8_2.Left
                                triangle8_1.Enabled = True
                                Exit Sub
                            End If

                        End If
                    Next
                Next
            Next
            ' This is the form for attempt 3. Row 1 pairs the lower anchor's h value with
            ' chiffre1b, and row 2 reads chiffre3d with chiffre1g whenever trd3 is set.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then ' opération est une addition
                    ' on doit ajouter ( + ) les valeurs contenues à gauche et à droite
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' on doit soustraire ( - ) les valeurs contenues à gauche et à droite
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' on doit multiplier ( x) les valeurs contenues à gauche et à droite
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' on doit diviser ( : ) les valeurs contenues à gauche et à droite
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' trd3 may have been set by either side neighbour, but this row always pairs
                ' chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then ' opération est une addition
                        ' on doit ajouter ( + ) les valeurs contenues à gauche et à droite
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' on doit soustraire ( - ) les valeurs contenues à gauche et à droite
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        ' on doit multiplier ( x) les valeurs contenues à gauche et à droite
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        ' on doit diviser ( : ) les valeurs contenues à gauche et à droite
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
                    If operation = 1 Then ' opération est une addition
                        ' on doit ajouter ( + ) les valeurs contenues à gauche et à droite
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' on doit soustraire ( - ) les valeurs contenues à gauche et à droite
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        ' on doit multiplier ( x) les valeurs contenues à gauche et à droite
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
                        ' on doit diviser ( : ) les valeurs contenues à gauche et à droite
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
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & (" x")
                    calcul.m2.Text = nombrechiffre & (" x")
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & (" x")
                        calcul.m4.Text = nombrechiffre & (" x")
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & (" x")
                        calcul.m6.Text = nombrechiffre & (" x")
                    End If
                End If
            End If
        End If
        ' Only a release that ended in a join and passed the overlap check reaches here with a
        ' first-join flag set. The count is kept in compteurtriangle and shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor was close enough in any attempt, so the piece goes back to triangle8_2's
        ' coordinates. Enabled was never changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle8_1.Top = triangle8_2.Top
            triangle8_1.Left = triangle8_2.Left
        End If
    End Sub
End Class
