' Handles the release of the tile triangle7_6 on Panel1 by trying to snap it against a disabled
' tile whose name ends in an odd suffix (1, 3 or 5), and disabled here means placed, since a
' snapped tile is disabled. The handler tries three spots in turn: first on that tile's right,
' then on its left, then below it. A snap is kept only when couleur_triangle() reports a matching
' code for the touched side. After a snap, the tile's other two sides are checked the same way,
' and the drop is undone if a placed even-suffixed tile already sits at exactly the same spot. An
' undone or unmatched drop sends the tile back to triangle7_1's position; an accepted one opens a
' calculseul form with one exercise per touching side and raises the placed-tile counter, all
' through form-level state such as the tr flags, the chiffre values, couleur and operation.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' e.button is the numeric button code of the ActiveX picture control's mouse-up event;
    ''' everything after the right-button branch runs for any other code.
    ''' </summary>
    Private Sub triangle7_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle7_6.MouseUpEvent
        ' At most one of these forms is created per release, because the second path runs only
        ' when trg1 is 0 and the third only when trg1 and trg2 are both 0.
        Dim calcul1, calcul2, calcul3 As calculseul
        ' The right button (2) swaps in triangle7_1 in place of this tile, and the left button (1)
        ' ends the drag. The rest of the handler does not run after a right release.
        If e.button = 2 Then
            triangle7_6.Visible = False
            triangle7_1.Visible = True
            triangle7_1.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; any other non-right code still runs the placement
        ' code below with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Every flag is cleared on each release. The trg flags record which of the three paths
        ' anchored the tile, and the trd and trh flags record whether that path's second and third
        ' sides found a matching neighbour; the end of the handler reads them to choose the form
        ' rows, the '/' placeholders and the counter update.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers on this tile's g, d and h sides; each exercise pairs one of them with the
        ' number chiffrage() yields for the neighbouring side it touches.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1h = 5

        ' First path: walk the names triangle1_1 to triangle61_5 with suffixes 1, 3 and 5,
        ' matching each name by scanning all of Panel1.Controls. The scan does not stop after a
        ' snap, so later candidates are tested against the snapped coordinates.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' socle1.Top minus triangle1_1.Height is a ceiling on this tile's Top:
                        ' with socle1 at 500 and a height of 50, a release at Top 460 matches no
                        ' candidate, and the tile ends up back at triangle7_1's position.
                        If ctrl.Enabled = False And triangle7_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the eight-letter prefix 'triangle', so
                            ' for triangle7_1 couleur1 becomes 'coul7_1d'. couleur1 is set before
                            ' couleur_triangle() is called, and couleur is tested after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window of 10 px in each axis around the spot 30 px right of the
                            ' candidate. Example: candidate at Left 100, Top 200 and a release at
                            ' Left 137, Top 195 give 137 - 130 = 7 and 195 - 200 = -5, both
                            ' inside, so the tile snaps to Left 130, Top 200.
                            If triangle7_6.Top - ctrl.Top <= 10 And triangle7_6.Top - ctrl.Top >= -10 And triangle7_6.Left - (ctrl.Left + 30) <= 10 And triangle7_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 2 and 4 accept the candidate's d side. Any other code
                                ' sends the tile back and leaves the handler, so no form or
                                ' counter update happens for that drop.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage() is called with chiffre set to the same side key,
                                    ' and its result is read from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle7_6.Top = ctrl.Top
                                    triangle7_6.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed under the same Enabled =
                                    ' False test these scans use, and it makes the tile's own name
                                    ' pass that test in the overlap check below.
                                    triangle7_6.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle7_6.Top = triangle7_1.Top
                                    triangle7_6.Left = triangle7_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' With the tile now right of its anchor, look for a placed odd tile exactly 30 px further
        ' right at the same Top. Exact equality is usable because the snap set exact coordinates.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' The neighbour to the right touches with its g side, so the key
                                ' ends in 'g'.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle7_6.Left + 30 = ctrl2.Left And triangle7_6.Top = ctrl2.Top Then
                                    ' Codes 1 and 4 accept; otherwise the snap is undone, and
                                    ' Enabled is restored because the first scan had disabled the
                                    ' tile.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' This value is paired with chiffre1d in the second
                                        ' exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle7_6.Top = triangle7_1.Top
                                        triangle7_6.Left = triangle7_1.Left
                                        triangle7_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If


        ' Third side: a placed odd tile exactly 53 px above at the same Left, for example at Top
        ' 147 when this tile sits at Top 200, is matched on its b side.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle7_6.Top - 53 = ctrl3.Top And triangle7_6.Left = ctrl3.Left Then
                                    ' Codes 3 and 4 accept the b side, and the value is paired
                                    ' with chiffre1h in the third row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle7_6.Top = triangle7_1.Top
                                        triangle7_6.Left = triangle7_1.Left
                                        triangle7_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' Overlap check over even suffixes 2, 4 and 6. It runs even when trg1 is 0, and it undoes
        ' the drop if another placed even tile has exactly this Top and Left.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the tile from matching itself, since after a
                            ' snap it is disabled and carries an even suffix.
                            If triangle7_6.Top = ctrl4.Top And triangle7_6.Left = ctrl4.Left And ctrl4.Name <> "triangle7_6" Then
                                triangle7_6.Enabled = True

                                triangle7_6.Top = triangle7_1.Top
                                triangle7_6.Left = triangle7_1.Left
                                triangle7_6.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If
                Next

            Next
        Next
        ' The form is shown before its fields are filled. The anchor row pairs chiffre2d with
        ' chiffre1g, because this tile's g side touches the candidate's d side.
        If trg1 = 1 Then
            calcul1 = New calculseul
            calcul1.Show()

            ' operation picks the sign: 1 is '+' with the neighbour's number first, 2 is '-' and 4
            ' is ':' with the larger number first, and 3 is 'x' with a random order.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' Example: chiffre2d 7 and chiffre1g 3 show 7 - 3, while chiffre2d 2 shows 3 - 2.
                ' A tie takes the Else branch, and the operands are equal either way.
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
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3), and Int yields 1
                ' or 2. Rnd 0.3 gives 1.6 and then 1; Rnd 0.8 gives 2.6 and then 2.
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


                ' Division also puts the larger number first: 6 and 3 show 6 : 3 whichever side
                ' holds the 6.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = ":"

            End If

            ' The second row is filled only when the right neighbour matched; otherwise the '/'
            ' block below fills it.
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


            ' The third row pairs the upper neighbour's b value with chiffre1h, by the same
            ' operation rules.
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

            ' An unused row shows '/' in both operands and in its result box, and the result box
            ' is disabled.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If


            ' With only the anchor row in use, the total box also gets '/' and is disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the operand labels of each row in use get nombrechiffre
            ' followed by ' x', for example '10 x' for 10. The anchor row's m1 and m2 are always
            ' set.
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

        ' Second path, reached only when the first anchored nothing: the tile goes left of a
        ' candidate, within 10 px of the spot 30 px to its left. Example: a candidate at Left 100
        ' accepts releases at Left 60 to 80 and snaps the tile to 70.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle7_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle7_6.Top - ctrl.Top <= 10 And triangle7_6.Top - ctrl.Top >= -10 And triangle7_6.Left - (ctrl.Left - 30) <= 10 And triangle7_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 1 and 4 accept the candidate's g side, which touches
                                    ' this tile's d side.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle7_6.Top = ctrl.Top
                                        triangle7_6.Left = ctrl.Left - 30
                                        triangle7_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and is never
                                        ' cleared in this handler.
                                        gauche = 1
                                    Else
                                        triangle7_6.Top = triangle7_1.Top
                                        triangle7_6.Left = triangle7_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Neighbour exactly 30 px to the left at the same Top, matched on its d side with
            ' codes 2 or 4, gives chiffre3d for pairing with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle7_6.Left - 30 = ctrl2.Left And triangle7_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle7_6.Top = triangle7_1.Top
                                            triangle7_6.Left = triangle7_1.Left
                                            triangle7_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If


            ' Upper neighbour exactly 53 px above, matched on its b side with codes 3 or 4. It
            ' fills the same chiffre4b that the first path uses.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle7_6.Top - 53 = ctrl3.Top And triangle7_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle7_6.Top = triangle7_1.Top
                                            triangle7_6.Left = triangle7_1.Left
                                            triangle7_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Same overlap check as the first path, now against the left-hand snap position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle7_6.Top = ctrl4.Top And triangle7_6.Left = ctrl4.Left And ctrl4.Name <> "triangle7_6" Then
                                    triangle7_6.Enabled = True

                                    triangle7_6.Top = triangle7_1.Top
                                    triangle7_6.Left = triangle7_1.Left
                                    triangle7_6.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' The second form mirrors the first: the anchor row pairs chiffre2g with chiffre1d,
            ' the second row chiffre3d with chiffre1g, and the third chiffre4b with chiffre1h.
            If trg2 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Example: chiffre2g 1 against chiffre1d 2 takes the Else branch and shows 2 -
                    ' 1.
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
                    ' Same 1-or-2 draw as above; 1 puts the neighbour's number first.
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

                ' Placeholders and disabled boxes for the rows this path did not fill, following
                ' the first form's rules.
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

                ' Operand labels for the second form, set only for rows in use.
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

        ' Third path, reached only when neither side path anchored: the tile goes 53 px below a
        ' candidate, within 10 px in each axis. Example: a candidate at Top 200 and a release at
        ' Top 250 give 250 - 200 - 53 = -3, so the tile snaps to Top 253.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle7_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle7_6.Top - ctrl.Top - 53 <= 10 And triangle7_6.Top - ctrl.Top - 53 >= -10 And triangle7_6.Left - ctrl.Left <= 10 And triangle7_6.Left - ctrl.Left >= -10 Then
                                    ' Codes 3 and 4 accept the candidate's b side; the value is
                                    ' paired with this tile's chiffre1h.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle7_6.Top = ctrl.Top + 53
                                        triangle7_6.Left = ctrl.Left
                                        triangle7_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle7_6.Top = triangle7_1.Top
                                        triangle7_6.Left = triangle7_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Left neighbour exactly 30 px to the left at the same Top, d side, codes 2 or 4; its
            ' value is paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle7_6.Left - 30 = ctrl2.Left And triangle7_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle7_6.Top = triangle7_1.Top
                                            triangle7_6.Left = triangle7_1.Left
                                            triangle7_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If


            ' Right neighbour exactly 30 px to the right at the same Top, g side, codes 1 or 4;
            ' its value goes to chiffre4g for pairing with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle7_6.Left + 30 = ctrl3.Left And triangle7_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle7_6.Top = triangle7_1.Top
                                            triangle7_6.Left = triangle7_1.Left
                                            triangle7_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Same overlap check, now against the position below the anchor.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle7_6.Top = ctrl4.Top And triangle7_6.Left = ctrl4.Left And ctrl4.Name <> "triangle7_6" Then
                                    triangle7_6.Enabled = True

                                    triangle7_6.Top = triangle7_1.Top
                                    triangle7_6.Left = triangle7_1.Left
                                    triangle7_6.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Third form: the anchor row pairs chiffre2b with chiffre1h, the second row pairs
            ' chiffre3d with chiffre1g, and the third pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                calcul3 = New calculseul
                calcul3.Show()

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Example: chiffre2b 9 against chiffre1h 5 gives 9 - 5; chiffre2b 4 gives 5 -
                    ' 4.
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

                ' Placeholders and disabled boxes for the rows this path did not fill.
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

                ' Operand labels for the third form, set only for rows in use.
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

        ' No path anchored the tile, for instance when it was released below the socle1 line, so
        ' it returns to triangle7_1's position. It is still enabled, because only a snap disables
        ' it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle7_6.Top = triangle7_1.Top
            triangle7_6.Left = triangle7_1.Left

        End If

        ' Reached only if no check above left the handler, so each accepted drop adds exactly one
        ' to compteurtriangle, which is then shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
