' Handles the release of the triangle7_4 piece on Panel1. A right click swaps it for triangle7_5.
' Any other release tries to attach it to a disabled odd-numbered triangle in one of three
' positions: to the right of it, then to the left of it, then below it, where each later position
' is tried only if no earlier one snapped. Each test builds a control name such as "triangle12_3",
' turns it into a key, and passes the key to couleur_triangle and chiffrage through the shared
' fields couleur1/couleur and chiffre/chiffreg/chiffred/chiffreb. After a snap, the piece looks
' for two more neighbours at exact offsets of 30 px sideways or 53 px up. It undoes the drop if
' the couleur test fails or if an even-numbered disabled triangle already sits on the same spot. A
' kept drop opens a new calculseul form with one operand pair per touching edge, using the
' operator held in the shared operation field, and raises the compteurtriangle counter.
Imports AxTransPicture
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Every flag, operand and key used below is a field not declared in this handler, so values
    ''' persist between releases and are shared with couleur_triangle and chiffrage.
    ''' </summary>
    Private Sub triangle7_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle7_4.MouseUpEvent
        ' A right click swaps in triangle7_5 in place of this piece. The rest of the handler does
        ' not run for triangle7_4.
        If e.button = 2 Then
            triangle7_4.Visible = False
            triangle7_5.Visible = True
            ' BringToFront puts triangle7_5 above any sibling controls that overlap it, so the
            ' swapped-in piece is the one that is seen and clicked.
            triangle7_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; a button other than 1 or 2 skips this line but
        ' still runs all the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags must be cleared on each release because they outlive the call.
        ' trg1/trg2/trg3 record which anchor position snapped, and trd/trh record whether a second
        ' and third neighbour was found for it. Left over from an earlier drop, they would open a
        ' calculseul form or fill rows that this drop never matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the three numbers this piece carries on its g, d and h edges, and each is
        ' paired with the number of the neighbour edge that touches it. For example, when the
        ' piece snaps to the right of an anchor, 5 (g) is paired with that anchor's d number.
        chiffre1g = 5
        chiffre1d = 3
        chiffre1h = 2

        '1er triangle
        For a = 1 To 61
            ' Only odd-numbered triangles (_1, _3, _5 for each prefix 1 to 61) can be anchors.
            ' Each of the 183 generated names triggers a full pass over Panel1.Controls.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The handler marks a snapped piece by disabling it, so only disabled
                        ' controls count as anchors. The second test allows a snap only while the
                        ' piece's Top is above socle1.Top minus triangle1_1's height. For example,
                        ' with socle1.Top = 500 and a height of 50, a Top of 449 qualifies and 450
                        ' does not.
                        If ctrl.Enabled = False And triangle7_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the 8-character "triangle" prefix, so
                            ' "triangle12_3" gives "coul12_3d". The d suffix picks the anchor edge
                            ' that faces this piece when the piece sits to the anchor's right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' No arguments are passed: couleur1 is set just before this call and
                            ' couleur is tested right after it, so these three steps must stay in
                            ' this order.
                            couleur_triangle()
                            ' This is a tolerance box of ±10 px around the anchor's Top and its
                            ' Left + 30. For example, with an anchor at Left 100, Top 200, a
                            ' release at Left 125, Top 207 differs by -5 and 7 from (130, 200), so
                            ' the piece snaps to Left 130, Top 200.
                            If triangle7_4.Top - ctrl.Top <= 10 And triangle7_4.Top - ctrl.Top >= -10 And triangle7_4.Left - (ctrl.Left + 30) <= 10 And triangle7_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' The position already matched, so the couleur value now decides:
                                ' 3 or 4 accepts this edge and any other value rejects the whole
                                ' drop.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre gets the same key just before this call and chiffred
                                    ' is read just after it, matching the d suffix of the key.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap must land exactly on the offset, because the
                                    ' neighbour searches that follow compare positions with =
                                    ' rather than with a tolerance.
                                    triangle7_4.Top = ctrl.Top
                                    triangle7_4.Left = ctrl.Left + 30
                                    ' Disabling the piece puts it in the same state the anchor
                                    ' search tests for.
                                    triangle7_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' With a matched position but a rejected couleur value, the
                                    ' piece goes back to triangle7_1's location and the handler
                                    ' ends. No calculseul form opens and the counter is not
                                    ' raised.
                                    triangle7_4.Top = triangle7_1.Top
                                    triangle7_4.Left = triangle7_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        'mettre le résultat de 5 dans la bonne case de 3+2 et tester les autres triangles

        If trg1 = 1 Then
            ' This is the right-hand neighbour search. From the exact snapped spot, a disabled odd
            ' triangle exactly 30 px further right on the same Top supplies the second operand
            ' pair.
            For c = 1 To 61

                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' This neighbour touches the piece with its g edge, hence the g
                                ' suffix on the key and the use of chiffreg below.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The test uses exact equality: a piece at Left 130, Top 200
                                ' matches only a neighbour at Left 160, Top 200.
                                If triangle7_4.Left + 30 = ctrl2.Left And triangle7_4.Top = ctrl2.Top Then
                                    ' Each edge accepts different couleur values: 3 or 4 for d, 2
                                    ' or 4 for g, and 1 or 4 for b. Only 4 is accepted on every
                                    ' edge.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejected neighbour undoes the snap. The piece returns
                                        ' to triangle7_1's location and is re-enabled, and the
                                        ' handler exits before trg1 is read again.
                                        triangle7_4.Top = triangle7_1.Top
                                        triangle7_4.Left = triangle7_1.Left
                                        triangle7_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next


        End If

        ' triangle nombre 2
        If trg1 = 1 Then
            ' This is the upper neighbour search. A disabled odd triangle exactly 53 px above, at
            ' the same Left, contributes its b edge (couleur 1 or 4), and its number becomes
            ' chiffre4b for row 3 of the form.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle7_4.Top - 53 = ctrl3.Top And triangle7_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle7_4.Top = triangle7_1.Top
                                        triangle7_4.Left = triangle7_1.Left
                                        triangle7_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' triangle nombre 2
        For h = 1 To 61

            ' Even-numbered triangles (_2, _4, _6) are never anchors. This pass only rejects a
            ' drop that lands exactly on a disabled one, and it runs whether or not an anchor was
            ' found.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from matching itself, since
                            ' triangle7_4 is even-numbered and, once snapped, disabled. On a
                            ' clash, the exit skips the calculseul form and the counter even
                            ' though trg1 and the other flags may already be set.
                            If triangle7_4.Top = ctrl4.Top And triangle7_4.Left = ctrl4.Left And ctrl4.Name <> "triangle7_4" Then
                                triangle7_4.Enabled = True
                                triangle7_4.Top = triangle7_1.Top
                                triangle7_4.Left = triangle7_1.Left
                                triangle7_4.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next

            Next

        Next


        ' A new calculseul form is created and shown on each kept drop, and its boxes are filled
        ' after Show. Row 1 always gets the anchor pair: chiffre2d against this piece's g number,
        ' 5.
        If trg1 = 1 Then
            Dim calculseul As New calculseul
            calculseul.Show()
            ' operation is not set here and selects the sign for all rows: 1 gives "+", 2 gives
            ' "-", 3 gives "x" and 4 gives ":". For any other value, none of this handler's
            ' operand or sign writes happen for any row, but the "/" blanking below still runs.
            If operation = 1 Then

                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the operand that compares greater under > is written first. For example,
                ' chiffre2d = 2 against 5 shows 5 then 2, and a tie writes chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' With no argument, Randomize reseeds from the system timer before each draw.
                Randomize()
                ' Rnd is in [0, 1), so 2 * Rnd() + 1 is in [1, 3) and Int gives 1 or 2 with equal
                ' chance. A result of 1 keeps the neighbour's number first and 2 swaps the order
                ' of the product.
                mul = CInt(Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                ' Division uses the same greater-first rule as subtraction.
                calculseul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour was found. It pairs that
            ' neighbour's g number, chiffre3g, with this piece's d number, 3, using the same
            ' ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If

            End If
            ' Row 3 pairs the upper neighbour's b number, chiffre4b, with this piece's h number,
            ' 2, only when trh1 is set.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour is blanked with "/" and its answer box, resultat2 or
            ' resultat3, is disabled so it takes no input.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' The total box is blanked and disabled only when both extra rows are missing. For
            ' example, trd1 = 1 with trh1 = 0 leaves total usable.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of an active row shows nombrechiffre
            ' followed by " x". m1/m2 are always set because row 1 exists whenever this block
            ' runs, while m3 to m6 are set only for rows whose neighbour was found.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"

                End If
            End If
        End If



        ' 2eme triangle 

        If trg1 = 0 Then
            ' This second placement attempt runs only when the first search set no trg1. The piece
            ' may instead sit 30 px to the left of a disabled odd triangle, which mirrors the
            ' first block.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle7_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor now touches the piece with its g edge, so the key
                                ' ends in g and couleur must be 2 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same ±10 px box is now centred on the anchor's Left - 30.
                                ' For example, with an anchor at Left 100, Top 200, a release at
                                ' Left 64, Top 195 differs by -6 and -5 from (70, 200), so the
                                ' piece snaps to Left 70, Top 200.
                                If triangle7_4.Top - ctrl.Top <= 10 And triangle7_4.Top - ctrl.Top >= -10 And triangle7_4.Left - (ctrl.Left - 30) <= 10 And triangle7_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle7_4.Top = ctrl.Top
                                        triangle7_4.Left = ctrl.Left - 30
                                        triangle7_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this left-side snap and is not
                                        ' read anywhere in this handler.
                                        gauche = 1
                                    Else
                                        ' A rejected couleur value sends the piece back to
                                        ' triangle7_1's location and ends the handler before any
                                        ' form opens.
                                        triangle7_4.Top = triangle7_1.Top
                                        triangle7_4.Left = triangle7_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            'mettre le résultat de 5 dans la bonne case de 3+2 et tester les autres triangles
            If trg2 = 1 Then
                ' The second neighbour is now on the piece's left, exactly 30 px away. It
                ' contributes its d edge (couleur 3 or 4) as chiffre3d.
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The equality here is against the piece's Left - 30: a piece
                                    ' at Left 70, Top 200 matches only a neighbour at Left 40, Top
                                    ' 200.
                                    If triangle7_4.Left - 30 = ctrl2.Left And triangle7_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle7_4.Top = triangle7_1.Top
                                            triangle7_4.Left = triangle7_1.Left
                                            triangle7_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If


            ' triangle nombre 2
            If trg2 = 1 Then
                ' The upper neighbour check is the same as in the first block: 53 px above at the
                ' same Left, b edge, stored in the shared chiffre4b field.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle7_4.Top - 53 = ctrl3.Top And triangle7_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle7_4.Top = triangle7_1.Top
                                            triangle7_4.Left = triangle7_1.Left
                                            triangle7_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' triangle nombre 2
            For h = 1 To 61
                ' The clash check against disabled even triangles is repeated because this block
                ' may have moved the piece to a new spot.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle7_4.Top = ctrl4.Top And triangle7_4.Left = ctrl4.Left And ctrl4.Name <> "triangle7_4" Then
                                    triangle7_4.Enabled = True
                                    triangle7_4.Top = triangle7_1.Top
                                    triangle7_4.Left = triangle7_1.Left
                                    triangle7_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next

                Next

            Next


            ' The pairs run the other way from the first block. The anchor's g number, chiffre2g,
            ' meets this piece's d number, 3, and the left neighbour's d number, chiffre3d, meets
            ' its g number, 5.
            If trg2 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then

                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' This is the same 1-or-2 draw as above; it decides which factor of the
                    ' product is written first.
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If

                End If
                ' Row 3 is built exactly as in the first block, from chiffre4b and this piece's h
                ' number, 2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and their answer boxes disabled by the same rules as in
                ' the first block, now driven by trd2 and trh2.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                ' The nombrechiffre prefixes follow the same row rules, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If

        End If

        ' 3eme triangle 


        If trg1 = 0 And trg2 = 0 Then
            ' This third placement attempt runs only when neither side placement snapped. The
            ' piece may sit 53 px below a disabled odd triangle, with the anchor's b edge touching
            ' it.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle7_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The b suffix reads the anchor's lower edge, and couleur must be
                                ' 1 or 4 for the snap to be kept.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The tolerance applies to Top - anchor Top - 53, that is, around
                                ' the anchor's Top + 53, and to Left around the anchor's own Left.
                                ' For example, with an anchor at Left 100, Top 200, a release at
                                ' Left 104, Top 249 gives 4 and -4, so the piece snaps to Left
                                ' 100, Top 253.
                                If triangle7_4.Top - ctrl.Top - 53 <= 10 And triangle7_4.Top - ctrl.Top - 53 >= -10 And (triangle7_4.Left - ctrl.Left <= 10 And triangle7_4.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle7_4.Top = ctrl.Top + 53
                                        triangle7_4.Left = ctrl.Left
                                        triangle7_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' On a rejected couleur value the piece returns to
                                        ' triangle7_1's location and the handler ends.
                                        triangle7_4.Top = triangle7_1.Top
                                        triangle7_4.Left = triangle7_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            'mettre le résultat de 5 dans la bonne case de 3+2 et tester les autres triangles
            If trg3 = 1 Then
                ' From the lower position, a disabled odd triangle exactly 30 px to the left
                ' supplies its d edge (couleur 3 or 4) as chiffre3d for row 2.
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle7_4.Left - 30 = ctrl2.Left And triangle7_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle7_4.Top = triangle7_1.Top
                                            triangle7_4.Left = triangle7_1.Left
                                            triangle7_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If


            ' triangle nombre 2
            If trg3 = 1 Then
                ' A disabled odd triangle exactly 30 px to the right supplies its g edge (couleur
                ' 2 or 4) as chiffre4g. In this block it fills row 3, and no upper neighbour is
                ' looked for.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle7_4.Left + 30 = ctrl3.Left And triangle7_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle7_4.Top = triangle7_1.Top
                                            triangle7_4.Left = triangle7_1.Left
                                            triangle7_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' triangle nombre 2
            For h = 1 To 61
                ' The overlap check against disabled even triangles is repeated for this block's
                ' snapped position.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle7_4.Top = ctrl4.Top And triangle7_4.Left = ctrl4.Left And ctrl4.Name <> "triangle7_4" Then
                                    triangle7_4.Enabled = True
                                    triangle7_4.Top = triangle7_1.Top
                                    triangle7_4.Left = triangle7_1.Left
                                    triangle7_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next

                Next

            Next


            ' Row 1 pairs the anchor's b number, chiffre2b, with this piece's h number, 2. Row 2
            ' pairs chiffre3d with g, 5, and row 3 pairs chiffre4g with d, 3.
            If trg3 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then

                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = ":"
                End If
                ' Row 2 uses the left neighbour's d number against this piece's g number, with the
                ' same per-operation ordering as row 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If

                End If
                ' Row 3 here comes from the right-hand neighbour (chiffre4g against d, 3) and not
                ' from chiffre4b.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' Blanking follows trd3 and trh3, so with only the anchor found, rows 2 and 3 and
                ' the total box are all disabled.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                ' The nombrechiffre prefixes follow the same rules, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If


        End If

        ' When no anchor matched in any position, the position is assigned to itself, so the piece
        ' stays where it was released.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle7_4.Top = triangle7_4.Top
            triangle7_4.Left = triangle7_4.Left
        End If
        ' A drop reaches this point with a trg flag set only after a kept snap, because every
        ' rejection above exits first. So each kept drop raises compteurtriangle by exactly one
        ' and shows the new value in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = CStr(compteurtriangle)
        End If




    End Sub
End Class
