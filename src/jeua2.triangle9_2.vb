' Handles dropping the triangle9_2 tile on Panel1. The tile tries to snap next to, or under, an
' odd-numbered tile that is already placed. It checks the colour codes of the touching edges
' through couleur_triangle. Once placed, it opens a calculseul window whose operand rows pair this
' tile's own edge values with the neighbours' values read through chiffrage. Three placement cases
' are tried in order: right of an anchor, left of it, then under it, and each later case runs only
' if the earlier ones did not snap. A colour mismatch at a matched position, or overlap with a
' placed even-suffixed tile, sends the tile back to triangle9_1's position and leaves before any
' window opens. Data passes through class-level fields: couleur1 and chiffre are set before
' couleur_triangle and chiffrage are called, and couleur, chiffred, chiffreg and chiffreb are read
' afterwards.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over the tile, and e.button chooses between the swap
    ''' behaviour and the drop-and-place logic. Every path that rejects a drop copies triangle9_1's
    ''' Top and Left into this tile, so triangle9_1 serves as its return position.
    ''' </summary>
    Private Sub triangle9_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle9_2.MouseUpEvent


        ' Button value 2 hides this tile and brings triangle9_3 to the front. The placement logic
        ' below does not run for triangle9_2 on the same release.
        If e.button = 2 Then
            triangle9_2.Visible = False
            triangle9_3.Visible = True
            triangle9_3.BringToFront()
            Exit Sub

        End If
        ' Any button value other than 2 reaches the placement code. Only button 1 clears
        ' _mouseDown, so other values leave that flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' trg1/trd1/trh1 belong to the right-of case, trg2/trd2/trh2 to the left-of case and
        ' trg3/trd3/trh3 to the under case. The g flag records the snap itself, and the d and h
        ' flags record the second and third neighbour found after it. Resetting all nine here
        ' keeps results of an earlier drop out of this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This tile's own edge values. Each is the second operand paired with a neighbour's value
        ' in a calculseul row; for example, the anchor value chiffre2d is paired with chiffre1g in
        ' the right-of case.
        chiffre1g = 5
        chiffre1d = 9
        chiffre1h = 4
        ' Right-of case. The anchor scan builds the names triangle1_1 to triangle61_5 with odd
        ' suffixes 1, 3 and 5. That is 183 names, each compared with every control in Panel1, so
        ' only odd-suffixed tiles can serve as anchors.
        For a = 1 To 61


            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A candidate counts only when it is already placed (disabled). The
                        ' dragged tile's top must also be above socle1.Top minus one tile height
                        ' (triangle1_1.Height), so a tile dropped lower than that finds no anchor.
                        If ctrl.Enabled = False And triangle9_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight characters of "triangle", so
                            ' "triangle12_3" becomes "coul12_3d". The trailing letter chooses
                            ' which edge entry of the anchor is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is tested right after this call, so couleur1 has to be
                            ' assigned before it. The call is made for every placed odd tile, even
                            ' before the position test.
                            couleur_triangle()

                            ' Snap window: the tile must be within 10 px, in both directions, of
                            ' the point 30 px right of the anchor. With the anchor at Left 200,
                            ' Top 100 and the tile dropped at Left 235, Top 95, the checks give
                            ' 235 - 230 = 5 and 95 - 100 = -5, both inside, so the tile snaps to
                            ' Left 230, Top 100.
                            If triangle9_2.Top - ctrl.Top <= 10 And triangle9_2.Top - ctrl.Top >= -10 And triangle9_2.Left - (ctrl.Left + 30) <= 10 And triangle9_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Across this handler, code 4 is accepted on every edge letter. A
                                ' d edge also accepts 1, a g edge 3 and a b edge 2.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage is driven the same way as couleur_triangle:
                                    ' chiffre gets the same key as couleur1, and the value
                                    ' produced for a d edge is read from chiffred and kept as the
                                    ' row-1 operand.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The snap writes exact anchor-derived coordinates, and the
                                    ' neighbour checks below compare them with = and no tolerance.
                                    ' Disabling the tile makes the scans that look for disabled
                                    ' controls see it as placed.
                                    triangle9_2.Top = ctrl.Top
                                    triangle9_2.Left = ctrl.Left + 30
                                    triangle9_2.Enabled = False
                                    trg1 = 1


                                Else
                                    ' On a wrong colour the tile goes back and the handler ends,
                                    ' so the left-of and under cases are not tried. The tile was
                                    ' not disabled on this path, so Enabled is left alone.
                                    triangle9_2.Top = triangle9_1.Top
                                    triangle9_2.Left = triangle9_1.Left
                                    Exit Sub
                                End If

                            End If

                        End If
                    End If

                Next
            Next

        Next

        ' Second neighbour for the right-of case: a placed odd tile exactly 30 px further right at
        ' the same Top, checked on its g edge. In the example above it must sit at Left 260, Top
        ' 100.
        If trg1 = 1 Then
            For c = 1 To 61


                For d = 1 To 5 Step 2


                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                If (triangle9_2.Left + 30) = ctrl2.Left And triangle9_2.Top = ctrl2.Top Then
                                    ' Codes 3 or 4 accept this g edge. Its value becomes chiffre3g
                                    ' for row 2, and trd1 turns that row on. If no tile is at that
                                    ' spot, trd1 stays 0 and the drop is still accepted.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejecting after the snap must undo the Enabled = False
                                        ' set by the snap. Otherwise the tile would be back at
                                        ' triangle9_1 but still disabled, and scans for disabled
                                        ' tiles would count it as placed.
                                        triangle9_2.Top = triangle9_1.Top
                                        triangle9_2.Left = triangle9_1.Left
                                        triangle9_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next
                Next

            Next
        End If
        ' Third neighbour for the right-of case: a placed odd tile exactly 53 px higher (Top - 53)
        ' at the same Left, checked on its b edge with codes 2 or 4. In the example it must be at
        ' Left 230, Top 47. Its value becomes chiffre4b for row 3.
        If trg1 = 1 Then
            For f = 1 To 61


                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If (triangle9_2.Top - 53) = ctrl3.Top And triangle9_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle9_2.Top = triangle9_1.Top
                                        triangle9_2.Left = triangle9_1.Left
                                        triangle9_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next
                Next

            Next
        End If
        ' Overlap guard, which runs whether or not a snap happened. A placed even-suffixed tile
        ' (suffix 2, 4 or 6) at exactly the same Top and Left rejects the drop. The name test
        ' stops triangle9_2, which this scan builds at h = 9, i = 2, from matching its own
        ' position.
        For h = 1 To 61

            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle9_2.Top = ctrl4.Top And triangle9_2.Left = ctrl4.Left And ctrl4.Name <> "triangle9_2" Then
                                triangle9_2.Enabled = True
                                triangle9_2.Top = triangle9_1.Top
                                triangle9_2.Left = triangle9_1.Left
                                triangle9_2.Enabled = True
                                ' Leaving here happens before any calculseul is created and before
                                ' the counter update at the end, so a rejected drop opens no
                                ' window and is not counted.
                                Exit Sub

                            End If

                        End If

                    End If
                Next
            Next

        Next

        ' Only a successful right-of snap opens a calculation window. Row 1 comes from the anchor,
        ' row 2 from the g-edge neighbour and row 3 from the tile above.
        If trg1 = 1 Then



            ' A new calculseul is created for each accepted drop. It is shown before its fields
            ' are filled, so the values appear in a window that is already visible.
            Dim calcul9 As calculseul = New calculseul()
            calcul9.Show()
            ' operation chooses the sign: 1 is +, 2 is -, 3 is x and 4 is :. Any other value
            ' leaves row 1's operands and sign as calculseul sets them.
            If operation = 1 Then
                calcul9.chiffre1.Text = chiffre2d
                calcul9.chiffre2.Text = chiffre1g
                calcul9.signe1.Text = "+"
            Else
                If operation = 2 Then

                    ' For subtraction, the operand that compares greater is written first. With
                    ' chiffre2d = 7 and chiffre1g = 5 the row reads 7 - 5; with chiffre2d = 3 it
                    ' reads 5 - 3. Equal values take the Else branch, which gives the same pair
                    ' either way.
                    If chiffre2d > chiffre1g Then


                        calcul9.chiffre1.Text = chiffre2d
                        calcul9.chiffre2.Text = chiffre1g

                    Else


                        calcul9.chiffre1.Text = chiffre1g
                        calcul9.chiffre2.Text = chiffre2d
                    End If
                    calcul9.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1),
                        ' so Int(2 * Rnd() + 1) is 1 or 2 with equal chance and decides which
                        ' operand comes first for multiplication.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul9.chiffre1.Text = chiffre2d
                            calcul9.chiffre2.Text = chiffre1g
                        Else
                            calcul9.chiffre1.Text = chiffre1g
                            calcul9.chiffre2.Text = chiffre2d
                        End If


                        calcul9.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division uses the same greater-first order as subtraction.
                            If chiffre2d > chiffre1g Then


                                calcul9.chiffre1.Text = chiffre2d
                                calcul9.chiffre2.Text = chiffre1g
                            Else


                                calcul9.chiffre1.Text = chiffre1g
                                calcul9.chiffre2.Text = chiffre2d

                            End If
                            calcul9.signe1.Text = ":"

                        End If
                    End If
                End If
            End If
            ' Row 2 is filled only when the g-edge neighbour was found. The same operation mapping
            ' applies, pairing chiffre3g with this tile's chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then

                    calcul9.chiffre3.Text = chiffre3g
                    calcul9.chiffre4.Text = chiffre1d

                    calcul9.signe2.Text = "+"
                Else
                    If operation = 2 Then

                        If chiffre3g > chiffre1d Then


                            calcul9.chiffre3.Text = chiffre3g
                            calcul9.chiffre4.Text = chiffre1d

                        Else


                            calcul9.chiffre3.Text = chiffre1d
                            calcul9.chiffre4.Text = chiffre3g
                        End If

                        calcul9.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul9.chiffre3.Text = chiffre3g
                                calcul9.chiffre4.Text = chiffre1d
                            Else
                                calcul9.chiffre3.Text = chiffre1d
                                calcul9.chiffre4.Text = chiffre3g
                            End If

                            calcul9.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then


                                    calcul9.chiffre3.Text = chiffre3g
                                    calcul9.chiffre4.Text = chiffre1d

                                Else


                                    calcul9.chiffre3.Text = chiffre1d
                                    calcul9.chiffre4.Text = chiffre3g
                                End If

                                calcul9.signe2.Text = ":"
                            End If

                        End If
                    End If
                End If
            End If

            ' Row 3 works like row 2 but uses the tile above: chiffre4b against chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then

                    calcul9.chiffre5.Text = chiffre4b
                    calcul9.chiffre6.Text = chiffre1h

                    calcul9.signe3.Text = "+"
                Else
                    If operation = 2 Then

                        If chiffre4b > chiffre1h Then


                            calcul9.chiffre5.Text = chiffre4b
                            calcul9.chiffre6.Text = chiffre1h

                        Else


                            calcul9.chiffre5.Text = chiffre1h
                            calcul9.chiffre6.Text = chiffre4b
                        End If
                        calcul9.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul9.chiffre5.Text = chiffre4b
                                calcul9.chiffre6.Text = chiffre1h
                            Else
                                calcul9.chiffre5.Text = chiffre1h
                                calcul9.chiffre6.Text = chiffre4b
                            End If

                            calcul9.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then


                                    calcul9.chiffre5.Text = chiffre4b
                                    calcul9.chiffre6.Text = chiffre1h

                                Else


                                    calcul9.chiffre5.Text = chiffre1h
                                    calcul9.chiffre6.Text = chiffre4b
                                End If
                                calcul9.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' A row without a neighbour is marked with "/" and its answer box is disabled, so only
            ' rows that have operands can be answered.
            If trd1 = 0 Then
                calcul9.chiffre3.Text = "/"
                calcul9.chiffre4.Text = "/"
                calcul9.resultat2.Text = "/"
                calcul9.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul9.chiffre5.Text = "/"
                calcul9.chiffre6.Text = "/"
                calcul9.resultat3.Text = "/"
                calcul9.resultat3.Enabled = False
            End If

            ' With neither extra neighbour only row 1 is left, so the total box is blanked and
            ' disabled too. If either extra row exists, total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul9.total.Text = "/"
                calcul9.total.Enabled = False


            End If

            ' When chiffremultiple is 1, each active row gets a nombrechiffre & " x" label on both
            ' operands; for example, a nombrechiffre of 3 gives "3 x". Rows marked "/" get no
            ' label.
            If chiffremultiple = 1 Then
                calcul9.m1.Text = nombrechiffre & " x"
                calcul9.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul9.m3.Text = nombrechiffre & " x"
                    calcul9.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul9.m5.Text = nombrechiffre & " x"
                    calcul9.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Left-of case, tried only when the right-of case did not snap. It uses the same anchor
        ' scan, but the tile must land 30 px left of an odd tile and the anchor's g edge is looked
        ' up.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle9_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"


                                couleur_triangle()
                                ' This window mirrors the right-of one, centred on ctrl.Left - 30.
                                ' An anchor at Left 200, Top 100 accepts drops with Left 160 to
                                ' 180 and Top 90 to 110, and the tile snaps to Left 170, Top 100.
                                If triangle9_2.Top - ctrl.Top <= 10 And triangle9_2.Top - ctrl.Top >= -10 And triangle9_2.Left - (ctrl.Left - 30) <= 10 And triangle9_2.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Codes 3 or 4 accept the anchor's g edge. Its value becomes
                                    ' chiffre2g, the row-1 operand paired with chiffre1d.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle9_2.Top = ctrl.Top
                                        triangle9_2.Left = ctrl.Left - 30
                                        triangle9_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path, and nothing in this
                                        ' handler clears it.
                                        gauche = 1

                                    Else
                                        ' The tile was not disabled yet on this path, so only its
                                        ' position is restored.
                                        triangle9_2.Top = triangle9_1.Top
                                        triangle9_2.Left = triangle9_1.Left
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next
                Next

            Next

            ' Second neighbour for the left-of case: a placed odd tile exactly 30 px further left
            ' at the same Top (Left 140, Top 100 in the example). It is checked on its d edge with
            ' codes 1 or 4, and its value becomes chiffre3d for row 2.
            If trg2 = 1 Then

                For c = 1 To 61


                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle9_2.Left - 30) = ctrl2.Left And triangle9_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle9_2.Top = triangle9_1.Top
                                            triangle9_2.Left = triangle9_1.Left
                                            triangle9_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next
                    Next

                Next
            End If

            ' Third neighbour: a placed odd tile at Top - 53 and the same Left (Left 170, Top 47
            ' in the example), checked on its b edge. Its value goes into chiffre4b, the same
            ' field the right-of case uses for row 3.
            If trg2 = 1 Then
                For f = 1 To 61


                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If (triangle9_2.Top - 53) = ctrl3.Top And triangle9_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle9_2.Top = triangle9_1.Top
                                            triangle9_2.Left = triangle9_1.Left
                                            triangle9_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next

                Next
            End If
            ' Same overlap guard as in the right-of case. It sits inside the trg1 = 0 branch, so
            ' it runs only when the right-of case found no anchor.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle9_2.Top = ctrl4.Top And triangle9_2.Left = ctrl4.Left And ctrl4.Name <> "triangle9_2" Then
                                    triangle9_2.Enabled = True
                                    triangle9_2.Top = triangle9_1.Top
                                    triangle9_2.Left = triangle9_1.Left
                                    triangle9_2.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If
                    Next
                Next

            Next

            ' Window for the left-of case. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g and row 3 pairs chiffre4b with chiffre1h, with the same
            ' operator rules as the right-of window.
            If trg2 = 1 Then



                Dim calcul10 As calculseul = New calculseul()
                calcul10.Show()
                If operation = 1 Then
                    calcul10.chiffre1.Text = chiffre2g
                    calcul10.chiffre2.Text = chiffre1d
                    calcul10.signe1.Text = "+"
                Else
                    If operation = 2 Then

                        ' Greater-first ordering for subtraction, as in the right-of case.
                        If chiffre2g > chiffre1d Then


                            calcul10.chiffre1.Text = chiffre2g
                            calcul10.chiffre2.Text = chiffre1d

                        Else


                            calcul10.chiffre1.Text = chiffre1d
                            calcul10.chiffre2.Text = chiffre2g
                        End If
                        calcul10.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul10.chiffre1.Text = chiffre2g
                                calcul10.chiffre2.Text = chiffre1d
                            Else
                                calcul10.chiffre1.Text = chiffre1d
                                calcul10.chiffre2.Text = chiffre2g
                            End If


                            calcul10.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then


                                    calcul10.chiffre1.Text = chiffre2g
                                    calcul10.chiffre2.Text = chiffre1d
                                Else


                                    calcul10.chiffre1.Text = chiffre1d
                                    calcul10.chiffre2.Text = chiffre2g

                                End If
                                calcul10.signe1.Text = ":"

                            End If
                        End If
                    End If

                End If
                ' Row 2 appears only when the d-edge neighbour on the left was found (trd2).
                If trd2 = 1 Then
                    If operation = 1 Then

                        calcul10.chiffre3.Text = chiffre3d
                        calcul10.chiffre4.Text = chiffre1g

                        calcul10.signe2.Text = "+"
                    Else
                        If operation = 2 Then

                            If chiffre3d > chiffre1g Then


                                calcul10.chiffre3.Text = chiffre3d
                                calcul10.chiffre4.Text = chiffre1g

                            Else


                                calcul10.chiffre3.Text = chiffre1g
                                calcul10.chiffre4.Text = chiffre3d
                            End If

                            calcul10.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul10.chiffre3.Text = chiffre3d
                                    calcul10.chiffre4.Text = chiffre1g
                                Else
                                    calcul10.chiffre3.Text = chiffre1g
                                    calcul10.chiffre4.Text = chiffre3d
                                End If
                                calcul10.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then


                                        calcul10.chiffre3.Text = chiffre3d
                                        calcul10.chiffre4.Text = chiffre1g

                                    Else


                                        calcul10.chiffre3.Text = chiffre1g
                                        calcul10.chiffre4.Text = chiffre3d
                                    End If
                                    calcul10.signe2.Text = ":"
                                End If

                            End If
                        End If
                    End If
                End If

                ' Row 3 uses the tile above and appears only when trh2 is set.
                If trh2 = 1 Then
                    If operation = 1 Then

                        calcul10.chiffre5.Text = chiffre4b
                        calcul10.chiffre6.Text = chiffre1h

                        calcul10.signe3.Text = "+"
                    Else
                        If operation = 2 Then

                            If chiffre4b > chiffre1h Then


                                calcul10.chiffre5.Text = chiffre4b
                                calcul10.chiffre6.Text = chiffre1h

                            Else


                                calcul10.chiffre5.Text = chiffre1h
                                calcul10.chiffre6.Text = chiffre4b
                            End If
                            calcul10.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul10.chiffre5.Text = chiffre4b
                                    calcul10.chiffre6.Text = chiffre1h
                                Else
                                    calcul10.chiffre5.Text = chiffre1h
                                    calcul10.chiffre6.Text = chiffre4b
                                End If

                                calcul10.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then


                                        calcul10.chiffre5.Text = chiffre4b
                                        calcul10.chiffre6.Text = chiffre1h

                                    Else


                                        calcul10.chiffre5.Text = chiffre1h
                                        calcul10.chiffre6.Text = chiffre4b
                                    End If
                                    calcul10.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Missing rows are blanked and disabled as in the right-of case, now keyed on trd2
                ' and trh2.
                If trd2 = 0 Then
                    calcul10.chiffre3.Text = "/"
                    calcul10.chiffre4.Text = "/"
                    calcul10.resultat2.Text = "/"
                    calcul10.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul10.chiffre5.Text = "/"
                    calcul10.chiffre6.Text = "/"
                    calcul10.resultat3.Text = "/"
                    calcul10.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul10.total.Text = "/"
                    calcul10.total.Enabled = False


                End If

                ' Multiplier labels follow the same rule, only for rows that are present.
                If chiffremultiple = 1 Then
                    calcul10.m1.Text = nombrechiffre & " x"
                    calcul10.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul10.m3.Text = nombrechiffre & " x"
                        calcul10.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul10.m5.Text = nombrechiffre & " x"
                        calcul10.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If





        End If
        ' Under case, tried only when neither side case snapped. The tile must hang 53 px below an
        ' odd anchor and is matched on the anchor's b edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle9_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Top - ctrl.Top - 53 and Left - ctrl.Left must both lie in [-10,
                                ' 10]. An anchor at Left 200, Top 100 accepts a drop at Left 205,
                                ' Top 148, since 148 - 100 - 53 = -5 and 205 - 200 = 5, and the
                                ' tile then snaps to Left 200, Top 153.
                                If triangle9_2.Top - ctrl.Top - 53 <= 10 And triangle9_2.Top - ctrl.Top - 53 >= -10 And (triangle9_2.Left - ctrl.Left <= 10 And triangle9_2.Left - ctrl.Left >= -10) Then
                                    ' Codes 2 or 4 accept the b edge. Its value becomes chiffre2b,
                                    ' paired with this tile's chiffre1h in row 1.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle9_2.Top = ctrl.Top + 53
                                        triangle9_2.Left = ctrl.Left
                                        triangle9_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        ' As in the side cases, a colour mismatch here returns the
                                        ' tile without touching Enabled and ends the handler.
                                        triangle9_2.Top = triangle9_1.Top
                                        triangle9_2.Left = triangle9_1.Left
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next
                Next

            Next
            ' Second neighbour in the under case: a placed odd tile exactly 30 px to the left at
            ' the same Top (Left 170, Top 153 in the example), checked on its d edge. This case
            ' reuses chiffre3d for row 2.
            If trg3 = 1 Then


                For c = 1 To 61


                    For d = 1 To 5 Step 2


                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle9_2.Left - 30) = ctrl2.Left And triangle9_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle9_2.Top = triangle9_1.Top
                                            triangle9_2.Left = triangle9_1.Left
                                            triangle9_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next
                    Next

                Next
            End If

            ' Third neighbour: a placed odd tile exactly 30 px to the right (Left 230, Top 153 in
            ' the example), checked on its g edge with codes 3 or 4, giving chiffre4g for row 3.
            If trg3 = 1 Then
                For f = 1 To 61


                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If (triangle9_2.Left + 30) = ctrl3.Left And triangle9_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle9_2.Top = triangle9_1.Top
                                            triangle9_2.Left = triangle9_1.Left
                                            triangle9_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next
                    Next

                Next
            End If
            ' Overlap guard again, reached only when neither side case found an anchor.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle9_2.Top = ctrl4.Top And triangle9_2.Left = ctrl4.Left And ctrl4.Name <> "triangle9_2" Then
                                    triangle9_2.Enabled = True
                                    triangle9_2.Top = triangle9_1.Top
                                    triangle9_2.Left = triangle9_1.Left
                                    triangle9_2.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If
                    Next
                Next

            Next


            ' Window for the under case. Row 1 pairs chiffre2b with chiffre1h, row 2 pairs
            ' chiffre3d with chiffre1g and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul11 As calculseul = New calculseul()




                calcul11.Show()
                If operation = 1 Then
                    calcul11.chiffre1.Text = chiffre2b
                    calcul11.chiffre2.Text = chiffre1h
                    calcul11.signe1.Text = "+"
                Else
                    If operation = 2 Then


                        If chiffre2b > chiffre1h Then


                            calcul11.chiffre1.Text = chiffre2b
                            calcul11.chiffre2.Text = chiffre1h

                        Else


                            calcul11.chiffre1.Text = chiffre1h
                            calcul11.chiffre2.Text = chiffre2b
                        End If
                        calcul11.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul11.chiffre1.Text = chiffre2b
                                calcul11.chiffre2.Text = chiffre1h
                            Else
                                calcul11.chiffre1.Text = chiffre1h
                                calcul11.chiffre2.Text = chiffre2b
                            End If


                            calcul11.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then


                                    calcul11.chiffre1.Text = chiffre2b
                                    calcul11.chiffre2.Text = chiffre1h
                                Else


                                    calcul11.chiffre1.Text = chiffre1h
                                    calcul11.chiffre2.Text = chiffre2b

                                End If
                                calcul11.signe1.Text = ":"

                            End If
                        End If
                    End If

                End If
                ' Row 2 comes from the left neighbour and appears only when trd3 is set.
                If trd3 = 1 Then
                    If operation = 1 Then

                        calcul11.chiffre3.Text = chiffre3d
                        calcul11.chiffre4.Text = chiffre1g

                        calcul11.signe2.Text = "+"
                    Else
                        If operation = 2 Then

                            If chiffre3d > chiffre1g Then


                                calcul11.chiffre3.Text = chiffre3d
                                calcul11.chiffre4.Text = chiffre1g

                            Else


                                calcul11.chiffre3.Text = chiffre1g
                                calcul11.chiffre4.Text = chiffre3d
                            End If

                            calcul11.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul11.chiffre3.Text = chiffre3d
                                    calcul11.chiffre4.Text = chiffre1g
                                Else
                                    calcul11.chiffre3.Text = chiffre1g
                                    calcul11.chiffre4.Text = chiffre3d
                                End If
                                calcul11.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then


                                        calcul11.chiffre3.Text = chiffre3d
                                        calcul11.chiffre4.Text = chiffre1g

                                    Else


                                        calcul11.chiffre3.Text = chiffre1g
                                        calcul11.chiffre4.Text = chiffre3d
                                    End If
                                    calcul11.signe2.Text = ":"
                                End If

                            End If
                        End If
                    End If
                End If

                ' Row 3 comes from the right neighbour (trh3) and uses chiffre1d as this tile's
                ' operand.
                If trh3 = 1 Then
                    If operation = 1 Then

                        calcul11.chiffre5.Text = chiffre4g
                        calcul11.chiffre6.Text = chiffre1d

                        calcul11.signe3.Text = "+"
                    Else
                        If operation = 2 Then

                            If chiffre4g > chiffre1d Then


                                calcul11.chiffre5.Text = chiffre4g
                                calcul11.chiffre6.Text = chiffre1d

                            Else


                                calcul11.chiffre5.Text = chiffre1d
                                calcul11.chiffre6.Text = chiffre4g
                            End If
                            calcul11.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul11.chiffre5.Text = chiffre4g
                                    calcul11.chiffre6.Text = chiffre1d
                                Else
                                    calcul11.chiffre5.Text = chiffre1d
                                    calcul11.chiffre6.Text = chiffre4g
                                End If

                                calcul11.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then


                                        calcul11.chiffre5.Text = chiffre4g
                                        calcul11.chiffre6.Text = chiffre1d

                                    Else


                                        calcul11.chiffre5.Text = chiffre1d
                                        calcul11.chiffre6.Text = chiffre4g
                                    End If
                                    calcul11.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Missing rows are blanked and disabled, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calcul11.chiffre3.Text = "/"
                    calcul11.chiffre4.Text = "/"
                    calcul11.resultat2.Text = "/"
                    calcul11.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul11.chiffre5.Text = "/"
                    calcul11.chiffre6.Text = "/"
                    calcul11.resultat3.Text = "/"
                    calcul11.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul11.total.Text = "/"
                    calcul11.total.Enabled = False


                End If

                ' Multiplier labels for the under case, limited to the rows that are present.
                If chiffremultiple = 1 Then
                    calcul11.m1.Text = nombrechiffre & " x"
                    calcul11.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul11.m3.Text = nombrechiffre & " x"
                        calcul11.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul11.m5.Text = nombrechiffre & " x"
                        calcul11.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No case snapped, so the tile goes back to triangle9_1's position. Nothing in this call
        ' disabled it, so Enabled is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle9_2.Top = triangle9_1.Top
            triangle9_2.Left = triangle9_1.Left
        End If

        ' Every rejection after a snap has already left through Exit Sub. Reaching here with a g
        ' flag set therefore means the tile stayed placed, so only accepted drops raise
        ' compteurtriangle, and compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
