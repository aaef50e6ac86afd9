' Handles the release of the draggable triangle32_3 piece on Panel1. It tries three placements in
' turn: beside a placed piece on its right, beside one on its left, or above one. Each placement
' is checked with colour codes from couleur_triangle and number values from chiffrage, and the
' other sides of the snapped piece are then checked for placed neighbours. A piece that lands on
' an occupied spot is rejected. A successful placement opens a calculseul window with up to three
' operations built from the matched values, and increments the counter. Otherwise the piece
' returns to triangle32_2's position.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' All placement state lives in form-level fields (couleur1, couleur, chiffre, chiffred/g/h,
    ''' the tr* flags) that this handler overwrites on every release. The work runs in a fixed
    ''' order: anchor search, side and below searches, overlap check, calculation window, counter.
    ''' Each Exit Sub along the way abandons the later steps, so neither the window nor the counter
    ''' changes.
    ''' </summary>
    Private Sub triangle32_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle32_3.MouseUpEvent
        ' In these ActiveX mouse events, 1 is the left button and 2 the right. A right click shows
        ' triangle32_4 in this piece's place. The rest of the handler does not run after a right
        ' release.
        If e.button = 2 Then
            Me.triangle32_3.Visible = False
            Me.triangle32_4.Visible = True
            Me.triangle32_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any button other than the right one, such as a
        ' middle release, still runs the whole placement below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are reset on every release because the code further down reads them to
        ' decide which calculation rows to fill. Values left from an earlier drop would otherwise
        ' make rows appear for neighbours that are no longer next to the piece.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These three are the second operand paired with each neighbour value in the calculation
        ' window: chiffre1g with a d value, chiffre1d with a g value and chiffre1b with an h
        ' value.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1b = 1
        ' The first attempt builds 61 x 3 = 183 names with even suffixes only (_2, _4, _6), so
        ' odd-suffixed pieces such as triangle32_3 itself are never used as an anchor. Every name
        ' is compared against every control in Panel1, and matches don't stop the loops, so a
        ' later matching anchor overwrites an earlier one.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is how this handler recognises a placed piece, because
                        ' it disables triangle32_3 itself when it snaps. An anchor also has to sit
                        ' higher than one triangle1_1 height above socle1. For example, if
                        ' socle1.Top is 500 and the height is 53, only anchors with Top below 447
                        ' qualify.
                        If ctrl.Enabled = False And ctrl.Top < (Me.socle1.Top - Me.triangle1_1.Height) Then
                            ' Mid from position 9 drops the 8 letters of "triangle", and a length
                            ' of 12 covers any suffix up to "61_6". For example, "triangle12_4"
                            ' gives "12_4" and couleur1 becomes "coul12_4d", which asks for the
                            ' anchor's d side.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur1 has to be set before this call, and couleur is read right
                            ' after it, so the call and the test below stay in this order in every
                            ' search.
                            couleur_triangle()
                            ' The piece is accepted if its top-left corner is within 10 px, in
                            ' both directions, of the spot 30 px right of the anchor. For example,
                            ' an anchor at Left 100, Top 200 and a drop at Left 135, Top 195 give
                            ' differences of 5 and -5, so the piece snaps to Left 130, Top 200.
                            If Me.triangle32_3.Top - ctrl.Top <= 10 And Me.triangle32_3.Top - ctrl.Top >= -10 And Me.triangle32_3.Left - (ctrl.Left + 30) <= 10 And Me.triangle32_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' In every side test of this handler, code 4 is accepted together
                                ' with the side's own code: 1 for a d side, 2 for a g side and 3
                                ' for an h side.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffre is set first because chiffrage is called with
                                    ' nothing else changed. The value is then taken from chiffred,
                                    ' the d-side result used here.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    Me.triangle32_3.Top = ctrl.Top
                                    Me.triangle32_3.Left = ctrl.Left + 30
                                    ' Disabling the snapped piece marks it as placed for the
                                    ' Enabled = False tests in this handler. Because of that,
                                    ' every later rollback in the handler sets Enabled back to
                                    ' True.
                                    Me.triangle32_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch at a matching spot sends the piece to
                                    ' triangle32_2's position and leaves the handler at once, so
                                    ' no window opens and the counter is unchanged.
                                    Me.triangle32_3.Top = Me.triangle32_2.Top
                                    Me.triangle32_3.Left = Me.triangle32_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next
        'cherche triangle de droite
        If trg1 = 1 Then
            ' This search runs only after a snap, so it uses exact equality with no tolerance.
            ' With the piece at Left 130, Top 200, only a placed piece at exactly Left 160, Top
            ' 200 counts, and its g side is compared.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' No socle1 height limit applies here or in the below search. The
                                ' anchor rule restricts only the first piece found.
                                If Me.triangle32_3.Left + 30 = ctrl2.Left And ctrl2.Top = Me.triangle32_3.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A g-side mismatch undoes the whole placement: the snap
                                        ' position is dropped, the piece is re-enabled and the
                                        ' handler exits. The anchor match made above is therefore
                                        ' discarded too.
                                        Me.triangle32_3.Top = Me.triangle32_2.Top
                                        Me.triangle32_3.Left = Me.triangle32_2.Left
                                        Me.triangle32_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If
        'cherche triangle de bas
        If trg1 = 1 Then
            ' The below search looks for a placed piece exactly 53 px lower in the same column,
            ' and compares its h side using code 3 or 4.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' For example, with the piece snapped at Left 130, Top 200, only a
                                ' placed piece at Left 130, Top 253 is checked.
                                If Me.triangle32_3.Top + 53 = ctrl3.Top And Me.triangle32_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        Me.triangle32_3.Top = Me.triangle32_2.Top
                                        Me.triangle32_3.Left = Me.triangle32_2.Left
                                        Me.triangle32_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If
        ' Overlap check: odd suffixes 1, 3 and 5 are scanned, which includes triangle32_3 itself,
        ' hence the name exclusion. It runs whether or not the first attempt found an anchor. When
        ' trg1 is 0, it compares the piece's unsnapped drop position, and an exit here also skips
        ' the second and third attempts.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Exact equality of Top and Left means another placed odd-suffixed
                            ' piece already occupies the spot. The piece goes back to
                            ' triangle32_2's position before any window or counter change.
                            If Me.triangle32_3.Top = ctrl4.Top And Me.triangle32_3.Left = ctrl4.Left And ctrl4.Name <> "triangle32_3" Then
                                Me.triangle32_3.Enabled = True
                                Me.triangle32_3.Top = Me.triangle32_2.Top
                                Me.triangle32_3.Left = Me.triangle32_2.Left
                                Me.triangle32_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Reached only when the anchor matched and no colour or overlap rejection exited. Each
        ' release that gets here opens a new calculseul window.
        If trg1 = 1 Then
            Dim calcul As calculseul
            calcul = New calculseul
            calcul.Show()
            ' Timer2 is started and valide is set to "1" each time a calculation window opens, on
            ' all three placement paths.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". For "+", the
            ' anchor's d value always comes first and chiffre1g second.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the operand that compares larger goes first. For example,
                ' chiffre2d = 7 against chiffre1g = 1 shows "7 - 1", while 0 against 1 shows "1 -
                ' 0". When the two are equal, the Else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. For example, Rnd
                ' = 0.73 gives Int(2.46) = 2, which swaps the order, so multiplication operands
                ' appear in random order.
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
                ' Division uses the same larger-first rule as subtraction, with ":" as the sign.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' The second row is filled only when a right-hand neighbour matched. It pairs that
            ' neighbour's g value (chiffre3g) with chiffre1d.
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
            ' The third row is filled only when a neighbour below matched. It pairs that piece's h
            ' value (chiffre4h) with chiffre1b.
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
            ' With no right neighbour, the second row shows "/" and its result box is disabled, so
            ' there is no answer to type.
            If trd1 = 0 Then

                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            ' The third row is blanked in the same way when no neighbour below matched.
            If trh1 = 0 Then

                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are empty. With one extra row,
            ' the total stays available.
            If trd1 = 0 And trh1 = 0 Then

                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used operand label gets the nombrechiffre prefix.
            ' For example, nombrechiffre 3 shows "3 x". Only rows that were filled get the prefix.
            If chiffremultiple = 1 Then
                calcul.m1.Text = CStr(nombrechiffre) + " x"
                calcul.m2.Text = CStr(nombrechiffre) + " x"
                If trd1 = 1 Then
                    calcul.m3.Text = CStr(nombrechiffre) + " x"
                    calcul.m4.Text = CStr(nombrechiffre) + " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = CStr(nombrechiffre) + " x"
                    calcul.m6.Text = CStr(nombrechiffre) + " x"
                End If
            End If
        End If
        ' The second attempt runs only if the first found no anchor. It mirrors the first: the
        ' piece goes on the left of an anchor, and the anchor's g side is compared.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (Me.socle1.Top - Me.triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The target spot is 30 px left of the anchor. For example, an
                                ' anchor at Left 100 gives a target of Left 70, so a drop at Left
                                ' 64 (difference -6) snaps to Left 70 at the anchor's Top.
                                If Me.triangle32_3.Top - ctrl.Top <= 10 And Me.triangle32_3.Top - ctrl.Top >= -10 And Me.triangle32_3.Left - (ctrl.Left - 30) <= 10 And Me.triangle32_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        Me.triangle32_3.Top = ctrl.Top
                                        Me.triangle32_3.Left = ctrl.Left - 30
                                        Me.triangle32_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this left-side path. It is
                                        ' never cleared in this handler.
                                        gauche = 1
                                    Else
                                        Me.triangle32_3.Top = Me.triangle32_2.Top
                                        Me.triangle32_3.Left = Me.triangle32_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            'cherche le coul d a droite
            If trg2 = 1 Then
                ' After a left-side snap, this search checks the piece's other side: a placed
                ' piece exactly 30 px further left, compared on its d side with code 1 or 4.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' For example, with the piece at Left 70, Top 200, only a
                                    ' placed piece at Left 40, Top 200 is tested.
                                    If Me.triangle32_3.Left - 30 = ctrl2.Left And ctrl2.Top = Me.triangle32_3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            Me.triangle32_3.Top = Me.triangle32_2.Top
                                            Me.triangle32_3.Left = Me.triangle32_2.Left
                                            Me.triangle32_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            'cherche le h a droite
            If trg2 = 1 Then
                ' The below check is the same as in the first attempt, 53 px down in the same
                ' column. It writes chiffre4h and sets trh2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If Me.triangle32_3.Top + 53 = ctrl3.Top And Me.triangle32_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            Me.triangle32_3.Top = Me.triangle32_2.Top
                                            Me.triangle32_3.Left = Me.triangle32_2.Left
                                            Me.triangle32_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' The same overlap rejection as the first attempt, applied after the left-side
            ' searches and before the window opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If Me.triangle32_3.Top = ctrl4.Top And Me.triangle32_3.Left = ctrl4.Left And ctrl4.Name <> "triangle32_3" Then
                                    Me.triangle32_3.Enabled = True
                                    Me.triangle32_3.Top = Me.triangle32_2.Top
                                    Me.triangle32_3.Left = Me.triangle32_2.Left
                                    Me.triangle32_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for a left-side placement. The first row pairs the anchor's g value
            ' (chiffre2g) with chiffre1d, the reverse of the first attempt's pairing.
            If trg2 = 1 Then
                Dim calcul As calculseul
                calcul = New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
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
                    ' Same random order for multiplication: mul 1 keeps the anchor value first,
                    ' and mul 2 swaps it.
                    Randomize()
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
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' The second row pairs the d value found on the far left (chiffre3d) with
                ' chiffre1g.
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
                ' The third row uses the value found below, in the same way as the first attempt.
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
                ' The empty rows are blanked and disabled with the same rules as in the first
                ' attempt, based on trd2 and trh2.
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
                ' The prefixes follow the same rule, keyed on this attempt's flags.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = CStr(nombrechiffre) + " x"
                    calcul.m2.Text = CStr(nombrechiffre) + " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = CStr(nombrechiffre) + " x"
                        calcul.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = CStr(nombrechiffre) + " x"
                        calcul.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If

            End If
        End If
        ' The third attempt runs only if neither side attempt found an anchor. It places the piece
        ' 53 px above a placed piece and compares the lower piece's h side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (Me.socle1.Top - Me.triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' Adding 53 measures the gap from the spot above the anchor. For
                                ' example, an anchor at Top 300 gives a target of Top 247; a drop
                                ' at Top 250 gives 250 - 300 + 53 = 3, which is within 10, so the
                                ' piece snaps to Top 247 at the anchor's Left.
                                If Me.triangle32_3.Top - ctrl.Top + 53 <= 10 And Me.triangle32_3.Top - ctrl.Top + 53 >= -10 And Me.triangle32_3.Left - ctrl.Left <= 10 And Me.triangle32_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' A colour match moves the piece exactly one 53 px step
                                        ' above the anchor, aligned on Left, and disables it as
                                        ' placed.
                                        Me.triangle32_3.Top = ctrl.Top - 53
                                        Me.triangle32_3.Left = ctrl.Left
                                        Me.triangle32_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        Me.triangle32_3.Top = Me.triangle32_2.Top
                                        Me.triangle32_3.Left = Me.triangle32_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            'cherche le coul d a droite
            If trg3 = 1 Then
                ' Once stacked, the piece's left side is checked: a placed piece exactly 30 px to
                ' the left, with a d side of code 1 or 4.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If Me.triangle32_3.Left - 30 = ctrl2.Left And ctrl2.Top = Me.triangle32_3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            Me.triangle32_3.Top = Me.triangle32_2.Top
                                            Me.triangle32_3.Left = Me.triangle32_2.Left
                                            Me.triangle32_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            'cherche le g a droite
            If trg3 = 1 Then
                ' The right side is checked next: a placed piece exactly 30 px to the right, with
                ' a g side of code 2 or 4. A match here also sets trd3, so both side searches feed
                ' the same second-row flag.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If Me.triangle32_3.Left + 30 = ctrl3.Left And ctrl3.Top = Me.triangle32_3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            Me.triangle32_3.Top = Me.triangle32_2.Top
                                            Me.triangle32_3.Left = Me.triangle32_2.Left
                                            Me.triangle32_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' The same overlap rejection runs before the window for a stacked placement.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If Me.triangle32_3.Top = ctrl4.Top And Me.triangle32_3.Left = ctrl4.Left And ctrl4.Name <> "triangle32_3" Then
                                    Me.triangle32_3.Enabled = True
                                    Me.triangle32_3.Top = Me.triangle32_2.Top
                                    Me.triangle32_3.Left = Me.triangle32_2.Left
                                    Me.triangle32_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for a stacked placement. The first row pairs the lower piece's h value
            ' (chiffre2h) with chiffre1b.
            If trg3 = 1 Then
                Dim calcul As calculseul
                calcul = New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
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
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' The second row is built from chiffre3d and chiffre1g whenever trd3 is 1.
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
                ' The third row depends on trh3, which was reset at the top of the handler.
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
                ' The blanking rules are the same as in the other two attempts, keyed on trd3 and
                ' trh3.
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
                ' The multiplier prefixes follow the same pattern, keyed on this attempt's flags.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = CStr(nombrechiffre) + " x"
                    calcul.m2.Text = CStr(nombrechiffre) + " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = CStr(nombrechiffre) + " x"
                        calcul.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = CStr(nombrechiffre) + " x"
                        calcul.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If
        End If
        ' The counter rises once per release that completed a placement. Every rejection above
        ' exits before this point, so rejected drops are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            Me.compteur.Text = compteurtriangle
        End If

        ' No anchor matched on any path, so the piece never snapped or got disabled. It only needs
        ' to be moved back to triangle32_2's position, and Enabled is left as it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            Me.triangle32_3.Top = Me.triangle32_2.Top
            Me.triangle32_3.Left = Me.triangle32_2.Left
        End If
    End Sub
End Class
