' Handles the mouse release over the draggable triangle piece triangle34_4 and decides whether it
' snaps against a piece already placed in Panel1. If it snaps, a calculseul window opens showing
' the sums formed by the touching edges. Three anchors are tried in turn: a placed piece whose
' right edge it meets, one whose left edge it meets, then one directly above. For each anchor it
' scans controls by name and calls couleur_triangle for the touching side's colour code and
' chiffrage for that side's number. A colour mismatch or an overlap sends the piece back to
' triangle34_1's position. Once an anchor holds, the remaining neighbours of the snapped spot are
' checked the same way and become rows two and three. The flags, loop counters and couleur/chiffre
' values are declared outside this method and shared with those two helpers, so each helper's
' result is read back from a field right after the call.
Option Explicit On
Option Strict Off
Imports AxTransPicture
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each exit path below leaves the piece either snapped and disabled, or moved to
    ''' triangle34_1's spot. The calculation window and the counter update happen only when the
    ''' method runs to its end with an anchor found.
    ''' </summary>
    Private Sub triangle34_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle34_4.MouseUpEvent
        ' Right button: this piece is hidden and triangle34_5 is shown in its place and brought to
        ' the front. The placement logic below does not run on triangle34_4.
        If e.button = 2 Then
            Call triangle34_4.Hide()
            Call triangle34_5.Show()
            Call triangle34_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A button value other than 1 or 2 leaves it
        ' unchanged but still runs all the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are shared fields, so they keep values from the previous release unless
        ' cleared here. The later tests such as trg1 = 0 And trg2 = 0 rely on them starting at
        ' zero on every call.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own numbers on its g, d and h sides, fixed for triangle34_4. Each
        ' is paired with the number of the neighbour side it touches, e.g. a neighbour d number of
        ' 5 with operation 1 gives the row 5 + 3.
        chiffre1g = 3
        chiffre1d = 8
        chiffre1h = 2
        ' a runs 1 to 61 and b takes 1, 3 and 5, building names such as triangle1_1, triangle1_3
        ' and triangle61_5, so only odd-suffixed controls can serve as anchors. Every name rescans
        ' the whole of Panel1.Controls, and a name with no matching control is simply never
        ' matched.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The drop is considered only
                        ' while this piece is above the line one triangle height over socle1, e.g.
                        ' socle1.Top 400 and height 50 require Top below 350.
                        If ctrl.Enabled = False And triangle34_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from the ninth character drops the eight-letter "triangle"
                            ' prefix, so triangle12_3 yields 12_3 and the key coul12_3d. A length
                            ' of 12 covers every suffix the loops can build.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every placed candidate, before the
                            ' proximity test, and its result is read back from couleur.
                            Call couleur_triangle()
                            ' This accepts a drop within 10 pixels, inclusive, of ctrl.Top
                            ' vertically and of ctrl.Left + 30 horizontally. For example, with
                            ' ctrl at Top 100, Left 200 and the piece at 106, 223, the differences
                            ' are 6 and -7, so the piece snaps to 100, 230.
                            If triangle34_4.Top - ctrl.Top <= 10 And triangle34_4.Top - ctrl.Top >= -10 And triangle34_4.Left - (ctrl.Left + 30) <= 10 And triangle34_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' The touching d side must report colour code 3 or 4. Any other
                                ' code rejects the drop.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    ' chiffrage leaves its result in chiffred, which is kept as
                                    ' the neighbour number for row 1.
                                    chiffre2d = chiffred
                                    ' Snapping sets exact coordinates so the neighbour and overlap
                                    ' passes below can test with plain equality. The scan does not
                                    ' stop here, so later placed controls are still tested against
                                    ' the new position.
                                    triangle34_4.Top = ctrl.Top
                                    triangle34_4.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed. This is why the
                                    ' overlap scans below must exclude it by name.
                                    triangle34_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece returns to triangle34_1's
                                    ' spot and the method ends, skipping the other anchors, the
                                    ' window and the counter. Enabled is not touched on this path.
                                    triangle34_4.Top = triangle34_1.Top
                                    triangle34_4.Left = triangle34_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The right-hand neighbour is looked for only after a snap, because only then is the
        ' position exact enough for equality tests.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The piece to the right meets this one with its g side, so the g
                                ' colour key is built.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The neighbour must sit exactly 30 pixels further right on the
                                ' same Top. A snap at 100, 230 therefore looks for a neighbour at
                                ' 100, 260.
                                If triangle34_4.Left + 30 = ctrl2.Left And triangle34_4.Top = ctrl2.Top Then
                                    ' The g side accepts colour code 1 or 4, and the number goes
                                    ' to chiffre3g for row 2.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was already disabled by the snap, so a
                                        ' mismatch here re-enables it as well as moving it back.
                                        triangle34_4.Top = triangle34_1.Top
                                        triangle34_4.Left = triangle34_1.Left
                                        triangle34_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The piece above is checked the same way, and its number feeds row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' The neighbour must be exactly 53 pixels higher with the same
                                ' Left, so a snap at 100, 230 looks for it at 47, 230.
                                If triangle34_4.Top - 53 = ctrl3.Top And triangle34_4.Left = ctrl3.Left Then
                                    ' The b side accepts colour code 2 or 4, and its number is
                                    ' stored in chiffre4b.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle34_4.Top = triangle34_1.Top
                                        triangle34_4.Left = triangle34_1.Left
                                        triangle34_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap scan looks at even-suffixed names 2, 4 and 6 and rejects a drop landing
        ' exactly on a placed one. It runs even when trg1 is 0, in which case only an exact
        ' coincidence of coordinates triggers it.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle34_4 itself has an even suffix and is disabled after a snap,
                            ' so without the name test it would always match itself.
                            If triangle34_4.Top = ctrl4.Top And triangle34_4.Left = ctrl4.Left And ctrl4.Name <> "triangle34_4" Then
                                ' Rejection restores the piece as movable and sends it back to
                                ' triangle34_1's position.
                                triangle34_4.Enabled = True
                                triangle34_4.Top = triangle34_1.Top
                                triangle34_4.Left = triangle34_1.Left
                                triangle34_4.Enabled = True
                                ' Leaving here means no window opens and compteurtriangle does not
                                ' grow, even though trg1 may be 1.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The window is built only after the neighbour passes and the overlap scan have all
        ' passed.
        If trg1 = 1 Then
            ' A new calculseul instance is created for each successful drop. Timer2 is started and
            ' valide is set to "1" each time one opens.
            Dim calculseu As New calculseul
            Call calculseu.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' Row 1 pairs the anchor's d number with this piece's g number, 3. An operation value
            ' outside 1 to 4 leaves row 1's fields and sign untouched.
            If operation = 1 Then
                calculseu.chiffre1.Text = chiffre2d
                calculseu.chiffre2.Text = chiffre1g
                calculseu.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger value is shown first. For example, chiffre2d 2 against chiffre1g 3
                ' fails the test, giving 3 - 2. Equal values take the Else branch, which shows the
                ' same pair.
                If chiffre2d > chiffre1g Then
                    calculseu.chiffre1.Text = chiffre2d
                    calculseu.chiffre2.Text = chiffre1g
                Else
                    calculseu.chiffre1.Text = chiffre1g
                    calculseu.chiffre2.Text = chiffre2d
                End If
                calculseu.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. This picks the operand order for the product at random.
                Call Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseu.chiffre1.Text = chiffre2d
                    calculseu.chiffre2.Text = chiffre1g
                Else
                    calculseu.chiffre1.Text = chiffre1g
                    calculseu.chiffre2.Text = chiffre2d
                End If
                calculseu.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction, larger first.
                If chiffre2d > chiffre1g Then
                    calculseu.chiffre1.Text = chiffre2d
                    calculseu.chiffre2.Text = chiffre1g
                Else
                    calculseu.chiffre1.Text = chiffre1g
                    calculseu.chiffre2.Text = chiffre2d
                End If
                calculseu.signe1.Text = ":"
            End If

            ' Row 2 exists only when a right-hand neighbour was found. It pairs that neighbour's g
            ' number with this piece's d number, 8.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseu.chiffre3.Text = chiffre3g
                    calculseu.chiffre4.Text = chiffre1d
                    calculseu.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseu.chiffre3.Text = chiffre3g
                        calculseu.chiffre4.Text = chiffre1d
                    Else
                        calculseu.chiffre3.Text = chiffre1d
                        calculseu.chiffre4.Text = chiffre3g
                    End If
                    calculseu.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseu.chiffre3.Text = chiffre3g
                        calculseu.chiffre4.Text = chiffre1d
                    Else
                        calculseu.chiffre3.Text = chiffre1d
                        calculseu.chiffre4.Text = chiffre3g
                    End If
                    calculseu.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseu.chiffre3.Text = chiffre3g
                        calculseu.chiffre4.Text = chiffre1d
                    Else
                        calculseu.chiffre3.Text = chiffre1d
                        calculseu.chiffre4.Text = chiffre3g
                    End If
                    calculseu.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the upper neighbour's b number with this piece's h number, 2.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseu.chiffre5.Text = chiffre4b
                    calculseu.chiffre6.Text = chiffre1h
                    calculseu.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseu.chiffre5.Text = chiffre4b
                        calculseu.chiffre6.Text = chiffre1h
                    Else
                        calculseu.chiffre5.Text = chiffre1h
                        calculseu.chiffre6.Text = chiffre4b
                    End If
                    calculseu.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseu.chiffre5.Text = chiffre4b
                        calculseu.chiffre6.Text = chiffre1h
                    Else
                        calculseu.chiffre5.Text = chiffre1h
                        calculseu.chiffre6.Text = chiffre4b
                    End If
                    calculseu.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseu.chiffre5.Text = chiffre4b
                        calculseu.chiffre6.Text = chiffre1h
                    Else
                        calculseu.chiffre5.Text = chiffre1h
                        calculseu.chiffre6.Text = chiffre4b
                    End If
                    calculseu.signe3.Text = ":"
                End If
            End If

            ' A missing row is filled with "/" and its result box is disabled so nothing can be
            ' typed there.
            If trd1 = 0 Then
                calculseu.chiffre3.Text = "/"
                calculseu.chiffre4.Text = "/"
                calculseu.resultat2.Text = "/"
                calculseu.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseu.chiffre5.Text = "/"
                calculseu.chiffre6.Text = "/"
                calculseu.resultat3.Text = "/"
                calculseu.resultat3.Enabled = False
            End If
            ' The total is disabled only when both extra rows are missing. With even one extra row
            ' present it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseu.total.Text = "/"
                calculseu.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each present row's operand labels get the nombrechiffre
            ' prefix. Labels m3 to m6 are left as they are for absent rows.
            If chiffremultiple = 1 Then
                calculseu.m1.Text = nombrechiffre & " x"
                calculseu.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseu.m3.Text = nombrechiffre & " x"
                    calculseu.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseu.m5.Text = nombrechiffre & " x"
                    calculseu.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' The second anchor is tried only if the first found nothing. Here this piece must sit to
        ' the left of a placed piece, meeting its g side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle34_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's g side is the one touching this piece's d side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The target is ctrl.Left - 30 on the same Top, within 10 pixels.
                                ' For example, ctrl at 100, 200 and the piece at 95, 168 give
                                ' differences -5 and -2, so it snaps to 100, 170.
                                If triangle34_4.Top - ctrl.Top <= 10 And triangle34_4.Top - ctrl.Top >= -10 And triangle34_4.Left - (ctrl.Left - 30) <= 10 And triangle34_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The g side again accepts code 1 or 4, and the number becomes
                                    ' chiffre2g for row 1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle34_4.Top = ctrl.Top
                                        triangle34_4.Left = ctrl.Left - 30
                                        triangle34_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and this method
                                        ' never clears it.
                                        gauche = 1
                                    Else
                                        triangle34_4.Top = triangle34_1.Top
                                        triangle34_4.Left = triangle34_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the anchor on the right, the side neighbour is looked for on the left and must
            ' show its d side.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' A snap at 100, 170 looks for a neighbour exactly at 100,
                                    ' 140.
                                    If triangle34_4.Left - 30 = ctrl2.Left And triangle34_4.Top = ctrl2.Top Then
                                        ' The d side accepts code 3 or 4, and its number becomes
                                        ' chiffre3d for row 2.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle34_4.Top = triangle34_1.Top
                                            triangle34_4.Left = triangle34_1.Left
                                            triangle34_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The upper-neighbour check matches the first attempt's and reuses chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle34_4.Top - 53 = ctrl3.Top And triangle34_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle34_4.Top = triangle34_1.Top
                                            triangle34_4.Left = triangle34_1.Left
                                            triangle34_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap rejection mirrors the one after the first attempt and also ends the
            ' method before any window opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_4.Top = ctrl4.Top And triangle34_4.Left = ctrl4.Left And ctrl4.Name <> "triangle34_4" Then
                                    triangle34_4.Enabled = True
                                    triangle34_4.Top = triangle34_1.Top
                                    triangle34_4.Left = triangle34_1.Left
                                    triangle34_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' For this anchor, row 1 pairs chiffre2g with this piece's d number, 8, and row 2
            ' pairs chiffre3d with its g number, 3.
            If trg2 = 1 Then
                Dim calculseu2 As New calculseul
                Call calculseu2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseu2.chiffre1.Text = chiffre2g
                    calculseu2.chiffre2.Text = chiffre1d
                    calculseu2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseu2.chiffre1.Text = chiffre2g
                        calculseu2.chiffre2.Text = chiffre1d
                    Else
                        calculseu2.chiffre1.Text = chiffre1d
                        calculseu2.chiffre2.Text = chiffre2g
                    End If
                    calculseu2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseu2.chiffre1.Text = chiffre2g
                        calculseu2.chiffre2.Text = chiffre1d
                    Else
                        calculseu2.chiffre1.Text = chiffre1d
                        calculseu2.chiffre2.Text = chiffre2g
                    End If
                    calculseu2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseu2.chiffre1.Text = chiffre2g
                        calculseu2.chiffre2.Text = chiffre1d
                    Else
                        calculseu2.chiffre1.Text = chiffre1d
                        calculseu2.chiffre2.Text = chiffre2g
                    End If
                    calculseu2.signe1.Text = ":"
                End If

                ' Row 2 is filled only when the left neighbour was found. Subtraction and division
                ' put the larger number first.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseu2.chiffre3.Text = chiffre3d
                        calculseu2.chiffre4.Text = chiffre1g
                        calculseu2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseu2.chiffre3.Text = chiffre3d
                            calculseu2.chiffre4.Text = chiffre1g
                        Else
                            calculseu2.chiffre3.Text = chiffre1g
                            calculseu2.chiffre4.Text = chiffre3d
                        End If
                        calculseu2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Call Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseu2.chiffre3.Text = chiffre3d
                            calculseu2.chiffre4.Text = chiffre1g
                        Else
                            calculseu2.chiffre3.Text = chiffre1g
                            calculseu2.chiffre4.Text = chiffre3d
                        End If
                        calculseu2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseu2.chiffre3.Text = chiffre3d
                            calculseu2.chiffre4.Text = chiffre1g
                        Else
                            calculseu2.chiffre3.Text = chiffre1g
                            calculseu2.chiffre4.Text = chiffre3d
                        End If
                        calculseu2.signe2.Text = ":"
                    End If
                End If

                ' Row 3 again pairs the upper neighbour's b number with this piece's h number, 2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseu2.chiffre5.Text = chiffre4b
                        calculseu2.chiffre6.Text = chiffre1h
                        calculseu2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseu2.chiffre5.Text = chiffre4b
                            calculseu2.chiffre6.Text = chiffre1h
                        Else
                            calculseu2.chiffre5.Text = chiffre1h
                            calculseu2.chiffre6.Text = chiffre4b
                        End If
                        calculseu2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Call Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseu2.chiffre5.Text = chiffre4b
                            calculseu2.chiffre6.Text = chiffre1h
                        Else
                            calculseu2.chiffre5.Text = chiffre1h
                            calculseu2.chiffre6.Text = chiffre4b
                        End If
                        calculseu2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseu2.chiffre5.Text = chiffre4b
                            calculseu2.chiffre6.Text = chiffre1h
                        Else
                            calculseu2.chiffre5.Text = chiffre1h
                            calculseu2.chiffre6.Text = chiffre4b
                        End If
                        calculseu2.signe3.Text = ":"
                    End If
                End If

                ' Absent rows and the total are blanked exactly as for the first anchor.
                If trd2 = 0 Then
                    calculseu2.chiffre3.Text = "/"
                    calculseu2.chiffre4.Text = "/"
                    calculseu2.resultat2.Text = "/"
                    calculseu2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseu2.chiffre5.Text = "/"
                    calculseu2.chiffre6.Text = "/"
                    calculseu2.resultat3.Text = "/"
                    calculseu2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseu2.total.Text = "/"
                    calculseu2.total.Enabled = False
                End If

                ' The nombrechiffre prefix is applied only to the rows that exist.
                If chiffremultiple = 1 Then
                    calculseu2.m1.Text = nombrechiffre & " x"
                    calculseu2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseu2.m3.Text = nombrechiffre & " x"
                        calculseu2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseu2.m5.Text = nombrechiffre & " x"
                        calculseu2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The third anchor runs only when neither side anchor held. This piece must sit directly
        ' below a placed piece, meeting its b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle34_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's b side is the one facing this piece's h side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' The target Top is ctrl.Top + 53 with the same Left, within 10
                                ' pixels. For example, ctrl at 100, 200 and the piece at 160, 205
                                ' give 7 and 5, so it snaps to 153, 200.
                                If triangle34_4.Top - ctrl.Top - 53 <= 10 And triangle34_4.Top - ctrl.Top - 53 >= -10 And triangle34_4.Left - ctrl.Left <= 10 And triangle34_4.Left - ctrl.Left >= -10 Then
                                    ' The b side accepts code 2 or 4, and the number becomes
                                    ' chiffre2b for row 1.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle34_4.Top = ctrl.Top + 53
                                        triangle34_4.Left = ctrl.Left
                                        triangle34_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle34_4.Top = triangle34_1.Top
                                        triangle34_4.Left = triangle34_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the anchor above, the remaining neighbours are on the left, showing a d side,
            ' and on the right, showing a g side. The slot above is the anchor itself, so it is
            ' not checked again.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' A snap at 153, 200 looks for the left neighbour at exactly
                                    ' 153, 170.
                                    If triangle34_4.Left - 30 = ctrl2.Left And triangle34_4.Top = ctrl2.Top Then
                                        ' A d side with code 3 or 4 gives chiffre3d for row 2. Any
                                        ' other code re-enables the piece and sends it back.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle34_4.Top = triangle34_1.Top
                                            triangle34_4.Left = triangle34_1.Left
                                            triangle34_4.Enabled = True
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
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    ' The right neighbour must sit at exactly 153, 230 for a snap
                                    ' at 153, 200.
                                    If triangle34_4.Left + 30 = ctrl3.Left And triangle34_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            ' Here row 3 takes the right neighbour's g number,
                                            ' chiffre4g, rather than a b number.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle34_4.Top = triangle34_1.Top
                                            triangle34_4.Left = triangle34_1.Left
                                            triangle34_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap rejection is the same as in the other attempts.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_4.Top = ctrl4.Top And triangle34_4.Left = ctrl4.Left And ctrl4.Name <> "triangle34_4" Then
                                    triangle34_4.Enabled = True
                                    triangle34_4.Top = triangle34_1.Top
                                    triangle34_4.Left = triangle34_1.Left
                                    triangle34_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' For this anchor, row 1 pairs chiffre2b with this piece's h number, 2. Row 2 pairs
            ' chiffre3d with its g number, 3, and row 3 pairs chiffre4g with its d number, 8.
            If trg3 = 1 Then
                Dim calculseu3 As New calculseul
                Call calculseu3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseu3.chiffre1.Text = chiffre2b
                    calculseu3.chiffre2.Text = chiffre1h
                    calculseu3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseu3.chiffre1.Text = chiffre2b
                        calculseu3.chiffre2.Text = chiffre1h
                    Else
                        calculseu3.chiffre1.Text = chiffre1h
                        calculseu3.chiffre2.Text = chiffre2b
                    End If
                    calculseu3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseu3.chiffre1.Text = chiffre2b
                        calculseu3.chiffre2.Text = chiffre1h
                    Else
                        calculseu3.chiffre1.Text = chiffre1h
                        calculseu3.chiffre2.Text = chiffre2b
                    End If
                    calculseu3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseu3.chiffre1.Text = chiffre2b
                        calculseu3.chiffre2.Text = chiffre1h
                    Else
                        calculseu3.chiffre1.Text = chiffre1h
                        calculseu3.chiffre2.Text = chiffre2b
                    End If
                    calculseu3.signe1.Text = ":"
                End If
                ' Row 2 follows the same operation rules as the other windows, larger first for
                ' subtraction and division.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseu3.chiffre3.Text = chiffre3d
                        calculseu3.chiffre4.Text = chiffre1g
                        calculseu3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseu3.chiffre3.Text = chiffre3d
                            calculseu3.chiffre4.Text = chiffre1g
                        Else
                            calculseu3.chiffre3.Text = chiffre1g
                            calculseu3.chiffre4.Text = chiffre3d
                        End If
                        calculseu3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Call Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseu3.chiffre3.Text = chiffre3d
                            calculseu3.chiffre4.Text = chiffre1g
                        Else
                            calculseu3.chiffre3.Text = chiffre1g
                            calculseu3.chiffre4.Text = chiffre3d
                        End If
                        calculseu3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseu3.chiffre3.Text = chiffre3d
                            calculseu3.chiffre4.Text = chiffre1g
                        Else
                            calculseu3.chiffre3.Text = chiffre1g
                            calculseu3.chiffre4.Text = chiffre3d
                        End If
                        calculseu3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 pairs chiffre4g with chiffre1d, 8, using the same four operation branches.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseu3.chiffre5.Text = chiffre4g
                        calculseu3.chiffre6.Text = chiffre1d
                        calculseu3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseu3.chiffre5.Text = chiffre4g
                            calculseu3.chiffre6.Text = chiffre1d
                        Else
                            calculseu3.chiffre5.Text = chiffre1d
                            calculseu3.chiffre6.Text = chiffre4g
                        End If
                        calculseu3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Call Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseu3.chiffre5.Text = chiffre4g
                            calculseu3.chiffre6.Text = chiffre1d
                        Else
                            calculseu3.chiffre5.Text = chiffre1d
                            calculseu3.chiffre6.Text = chiffre4g
                        End If
                        calculseu3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseu3.chiffre5.Text = chiffre4g
                            calculseu3.chiffre6.Text = chiffre1d
                        Else
                            calculseu3.chiffre5.Text = chiffre1d
                            calculseu3.chiffre6.Text = chiffre4g
                        End If
                        calculseu3.signe3.Text = ":"
                    End If
                End If

                ' Absent rows and the total are blanked as for the other anchors.
                If trd3 = 0 Then
                    calculseu3.chiffre3.Text = "/"
                    calculseu3.chiffre4.Text = "/"
                    calculseu3.resultat2.Text = "/"
                    calculseu3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseu3.chiffre5.Text = "/"
                    calculseu3.chiffre6.Text = "/"
                    calculseu3.resultat3.Text = "/"
                    calculseu3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseu3.total.Text = "/"
                    calculseu3.total.Enabled = False
                End If

                ' The prefix is applied only to the rows that exist.
                If chiffremultiple = 1 Then
                    calculseu3.m1.Text = nombrechiffre & " x"
                    calculseu3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseu3.m3.Text = nombrechiffre & " x"
                        calculseu3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseu3.m5.Text = nombrechiffre & " x"
                        calculseu3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No anchor held, including a drop at or below the socle1 limit, so the piece returns to
        ' triangle34_1's spot. Its Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle34_4.Top = triangle34_1.Top
            triangle34_4.Left = triangle34_1.Left
        End If
        ' compteurtriangle counts successful drops only, since every rejection path ends the
        ' method before this point. The count is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
