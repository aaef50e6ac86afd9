' Handles the mouse release on the triangle tile triangle10_4, either swapping it for triangle10_5
' on a right click or trying to lock it against a triangle already placed in Panel1. Three
' attachment cases are tried in order, and each runs only if the earlier ones attached nothing:
' the tile 30 pixels to the right of a placed piece, the tile 30 pixels to its left, then the tile
' 53 pixels below one. Each match gets a side's colour through couleur_triangle and its number
' through chiffrage; both calls are driven by form fields set just before them. Each case also
' sets its trg, trd and trh flags. On success a new calculseul window is filled with one to three
' number pairs and the operator chosen by operation, and compteurtriangle rises by one. A rejected
' colour or an overlap sends the tile back to where triangle10_1 sits.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Works through form-level fields. The trg, trd and trh flags numbered 1 to 3 record which
    ''' case attached and which extra neighbours were found. chiffre1g, chiffre1d and chiffre1h hold
    ''' this tile's own numbers, which are paired with its neighbours' numbers. Every early Return
    ''' leaves compteurtriangle unchanged and opens no calculseul window.
    ''' </summary>
    Private Sub triangle10_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle10_4.MouseUpEvent
        ' The right button hides this tile and brings triangle10_5 forward in its place. The rest of
        ' the handler does not run for triangle10_4.
        If e.button = 2 Then
            triangle10_4.Visible = False
            triangle10_5.Visible = True
            triangle10_5.BringToFront()
            ' This path does not move triangle10_5 or touch _mouseDown, the flags or
            ' compteurtriangle.
            Return
        End If

        ' Only a left-button release (1) clears _mouseDown; other buttons that reach this point
        ' leave it as it was.
        If e.button = 1 Then _mouseDown = False
        ' The nine flags are form fields, so they are reset on every release; otherwise values
        ' left from an earlier call would steer the tests below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the tile's fixed side numbers. The code pairs chiffre1g with a neighbour's d
        ' number, chiffre1d with a g number, and chiffre1h with a b number, in all three cases.
        chiffre1g = 7
        chiffre1d = 3
        chiffre1h = 2

        ' First case: look for a placed piece that the tile was dropped just to the right of.
        ' Neighbour scans visit only names ending in _1, _3 or _5, for rows 1 to 61.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each of the 61 x 3 = 183 candidate names triggers a full pass over
                ' Panel1.Controls with an exact Name match. A name with no matching control is
                ' skipped.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The height test allows
                        ' snapping only when the tile's top is above socle1's top minus one tile
                        ' height (triangle1_1.Height).
                        If ctrl.Enabled = False And triangle10_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle10_3 gives "coul10_3d". couleur1 is set before
                            ' couleur_triangle runs and couleur is tested after it, so the code
                            ' relies on that call to turn the side name into a colour code.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The snap window allows a top within 10 pixels of the piece's top and
                            ' a left within 10 pixels of the piece's left plus 30. Example: a
                            ' piece at Left 100, Top 200 and a tile dropped at Left 135, Top 202
                            ' give differences of 5 and 2, so the tile snaps to Left 130, Top 200.
                            If triangle10_4.Top - ctrl.Top <= 10 And triangle10_4.Top - ctrl.Top >= -10 And triangle10_4.Left - (ctrl.Left + 30) <= 10 And triangle10_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' Colour codes 3 and 4 pass on this side. Code 4 passes every side
                                ' test in the handler.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre is set before chiffrage runs and chiffred is read
                                    ' right after. The number on the placed piece's d side is
                                    ' therefore copied into chiffre2d.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap copies the piece's coordinates plus 30 exactly,
                                    ' which the later exact-equality neighbour tests depend on.
                                    triangle10_4.Top = ctrl.Top
                                    triangle10_4.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the same
                                    ' state the scans test on other pieces.
                                    triangle10_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the tile to triangle10_1's position.
                                    ' Unlike the later rejections, this branch does not restore
                                    ' Enabled; those later scans run only after the snap has
                                    ' disabled the tile.
                                    triangle10_4.Top = triangle10_1.Top
                                    triangle10_4.Left = triangle10_1.Left
                                    Return
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' With the tile snapped, look for a second placed piece exactly 30 pixels to its right at
        ' the same top, read through its g suffix.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: a tile snapped at Left 130, Top 200 matches a piece at
                                ' Left 160, Top 200. That piece's colour must be 2 or 4, and its
                                ' number goes to chiffre3g.
                                If triangle10_4.Left + 30 = ctrl2.Left And triangle10_4.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clash rolls back the whole placement. The tile goes
                                        ' back to triangle10_1's position, and Enabled is restored
                                        ' because the first scan already disabled it.
                                        triangle10_4.Top = triangle10_1.Top
                                        triangle10_4.Left = triangle10_1.Left
                                        triangle10_4.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Third neighbour: a piece exactly 53 pixels above at the same left, read through its b
        ' suffix and accepted for colour 1 or 4. Example: a tile at Top 200, Left 130 matches a
        ' piece at Top 147, Left 130.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle10_4.Top - 53 = ctrl3.Top And triangle10_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle10_4.Top = triangle10_1.Top
                                        triangle10_4.Left = triangle10_1.Left
                                        triangle10_4.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap guard, which runs whether or not the first case attached. Any placed piece named
        ' _2, _4 or _6 at exactly the tile's top and left sends the tile back and ends the
        ' handler. triangle10_4 belongs to this series itself, hence the name test.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle10_4.Top = ctrl4.Top And triangle10_4.Left = ctrl4.Left And ctrl4.Name <> "triangle10_4" Then
                                triangle10_4.Enabled = True
                                triangle10_4.Top = triangle10_1.Top
                                triangle10_4.Left = triangle10_1.Left
                                triangle10_4.Enabled = True
                                Return
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Only a first-case attachment reaches here. calcul1 is a local that is shown before its
        ' fields are filled, and the handler keeps no reference to it afterwards.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul


            calcul1.Show()

            ' operation picks the operator for every row: 1 is addition, 2 subtraction, 3
            ' multiplication and 4 division. Any other value leaves the operand and sign fields as
            ' calculseul created them.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the operand that compares greater goes first. Example: chiffre2d
                ' 4 and chiffre1g 7 display as 7 - 4. A tie falls to the Else branch and puts
                ' chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal chance. The two factors of the product therefore appear in
                ' random order.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction, so the dividend shown
                ' is the operand that compares greater.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour was found. It pairs chiffre3g
            ' with chiffre1d, using the same operand rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so rows of one product window can
                    ' differ in which factor comes first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the piece above was found. It pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If

            ' A missing row shows "/" in its operands and result, and its result field is
            ' disabled.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If

            ' The same rule applies to row 3, so a window can show row 1 alone, row 1 with either
            ' extra row, or all three rows.
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If

            ' total is disabled only when both extra rows are missing, meaning the window holds a
            ' single pair.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If


            ' When chiffremultiple is 1, the two multiplier labels of each filled row get
            ' nombrechiffre followed by " x". m1 and m2 are always set because row 1 always exists
            ' here.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second case, tried only if the first attached nothing: the tile sits just to the left of
        ' a placed piece. It is matched on that piece's g suffix with colour 2 or 4, and the
        ' number goes to chiffre2g.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle10_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The window is centred on the piece's left minus 30. Example: a
                                ' piece at Left 100, Top 200 and a tile dropped at Left 64, Top
                                ' 195 give -6 and -5, so the tile snaps to Left 70, Top 200.
                                If triangle10_4.Top - ctrl.Top <= 10 And triangle10_4.Top - ctrl.Top >= -10 And triangle10_4.Left - (ctrl.Left - 30) <= 10 And triangle10_4.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle10_4.Top = ctrl.Top
                                        triangle10_4.Left = ctrl.Left - 30
                                        triangle10_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' As in the first case, the tile has not been disabled yet
                                        ' when this rejection runs, so only its position is reset.
                                        triangle10_4.Top = triangle10_1.Top
                                        triangle10_4.Left = triangle10_1.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Neighbour exactly 30 pixels to the left, read through its d suffix with colour 3 or
            ' 4; for example, a tile at Left 70 matches a piece at Left 40. The number goes to
            ' chiffre3d and is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle10_4.Left - 30 = ctrl2.Left And triangle10_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' This rejection restores Enabled along with the
                                            ' position because the snap above disabled the tile.
                                            triangle10_4.Top = triangle10_1.Top
                                            triangle10_4.Left = triangle10_1.Left
                                            triangle10_4.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The piece exactly 53 pixels above is checked as in the first case, filling chiffre4b
            ' and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle10_4.Top - 53 = ctrl3.Top And triangle10_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle10_4.Top = triangle10_1.Top
                                            triangle10_4.Left = triangle10_1.Left
                                            triangle10_4.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap guard runs again inside this case, so a snap made here is checked
            ' against placed _2, _4 and _6 pieces before any window opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle10_4.Top = ctrl4.Top And triangle10_4.Left = ctrl4.Left And ctrl4.Name <> "triangle10_4" Then
                                    triangle10_4.Enabled = True
                                    triangle10_4.Top = triangle10_1.Top
                                    triangle10_4.Left = triangle10_1.Left
                                    triangle10_4.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' calcul2 is filled like calcul1 but with this case's pairs: chiffre2g with chiffre1d,
            ' chiffre3d with chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul


                calcul2.Show()

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger-first ordering again applies to subtraction. Here chiffre1d wins a
                    ' tie.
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
                    mul = Int((2 * Rnd()) + 1)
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


                ' Row 2 here holds the left-hand neighbour's number against chiffre1g.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Row 3 uses the piece above, exactly as in the first window.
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' As in the first window, a row with no neighbour shows "/" and has its result
                ' field disabled.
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


                ' The multiplier labels follow the same rule as the first window, keyed on trd2
                ' and trh2.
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

        ' Third case, tried only when neither side case attached: the tile sits 53 pixels below a
        ' placed piece. It is matched on that piece's b suffix with colour 1 or 4, and its number
        ' pairs with chiffre1h.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle10_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: a piece at Top 100, Left 100 and a tile dropped at Top
                                ' 150, Left 104 give 150 - 100 - 53 = -3 and 4, both within 10.
                                ' The tile snaps to Top 153, Left 100.
                                If triangle10_4.Top - ctrl.Top - 53 <= 10 And triangle10_4.Top - ctrl.Top - 53 >= -10 And triangle10_4.Left - ctrl.Left <= 10 And triangle10_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle10_4.Top = ctrl.Top + 53
                                        triangle10_4.Left = ctrl.Left
                                        triangle10_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle10_4.Top = triangle10_1.Top
                                        triangle10_4.Left = triangle10_1.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After the snap, side neighbours are checked at exactly 30 pixels to the left and
            ' then 30 pixels to the right, both at the tile's new top.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Example: a tile at Left 100, Top 153 matches a piece at Left
                                    ' 70, Top 153. The piece's d colour must be 3 or 4, and its
                                    ' number goes to chiffre3d.
                                    If triangle10_4.Left - 30 = ctrl2.Left And triangle10_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle10_4.Top = triangle10_1.Top
                                            triangle10_4.Left = triangle10_1.Left
                                            triangle10_4.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The right-hand neighbour at exactly Left + 30 is read through its g suffix, and its
            ' number goes to chiffre4g. A clash here also undoes the snap and re-enables the tile.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle10_4.Left + 30 = ctrl3.Left And triangle10_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle10_4.Top = triangle10_1.Top
                                            triangle10_4.Left = triangle10_1.Left
                                            triangle10_4.Enabled = True
                                            Return
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap guard runs once more, this time after the third case's snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle10_4.Top = ctrl4.Top And triangle10_4.Left = ctrl4.Left And ctrl4.Name <> "triangle10_4" Then
                                    triangle10_4.Enabled = True
                                    triangle10_4.Top = triangle10_1.Top
                                    triangle10_4.Left = triangle10_1.Left
                                    triangle10_4.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' calcul3 pairs chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g with
            ' chiffre1d. Row 3 here therefore holds the right-hand neighbour rather than a piece
            ' above.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul


                calcul3.Show()

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Subtraction puts the greater operand first, and chiffre1h wins a tie.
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
                    mul = Int((2 * Rnd()) + 1)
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


                ' Row 2 shows the left-hand neighbour's number against chiffre1g.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Row 3 shows the right-hand neighbour's number against chiffre1d.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' A missing side neighbour shows "/" in its row and disables that row's result
                ' field.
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

                ' total stays enabled whenever at least one side neighbour was found.
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as the other windows, keyed on trd3
                ' and trh3.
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
        ' No case attached, either because the tile was too far from every placed piece or fell
        ' below the height limit. The tile moves to triangle10_1's position; no flag was set, so
        ' this call never disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle10_4.Top = triangle10_1.Top
            triangle10_4.Left = triangle10_1.Left
        End If
        ' At most one case can attach, because each later case requires the earlier flags to be 0.
        ' The counter therefore rises by one per successful drop, and compteur shows the new
        ' value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
