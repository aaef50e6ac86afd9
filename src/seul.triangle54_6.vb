' Handles dropping the triangle54_6 piece inside Panel1. The piece snaps next to a piece already
' placed there, and the numbers on the touching edges become a calculseul arithmetic exercise.
' Control goes through at most one of three placement branches: right of an anchor, left of one,
' or below one. Each branch snaps the piece, checks the two remaining edges against placed
' neighbours, rejects overlaps, and then fills one exercise window. The handler shares state with
' the rest of the form through fields: the trg/trd/trh flags, the chiffre values, couleur1/couleur
' and chiffre. couleur1 and chiffre are set just before calls to couleur_triangle and chiffrage,
' and couleur and chiffred/chiffreg/chiffreb are read just after. The form-level operation and
' chiffremultiple values choose the signs and the multiplier labels.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the drop of piece triangle54_6. A right click swaps it for triangle54_1, and the
    ''' attach logic below does not run for triangle54_6. On drop, the piece tries three placements
    ''' in order: to the right of a placed piece, to the left of one, or below one. It then checks
    ''' its other touching edges and opens one exercise window if it sticks. A piece counts as
    ''' placed while Enabled is False, and every scan below relies on that.
    ''' </summary>
    Private Sub triangle54_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle54_6.MouseUpEvent
        ' The right-button path returns before any flag or chiffre field is reset, so those fields
        ' keep whatever the previous drop left in them. It also leaves _mouseDown untouched and
        ' does not update the placed-piece counter.
        If e.button = 2 Then
            triangle54_6.Visible = False
            triangle54_1.Visible = True
            triangle54_1.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears _mouseDown. Any button other than 1 or 2 still runs
        ' the whole attach logic below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine placement flags are zeroed on every drop because the branch gates and the
        ' exercise windows test them for 0 or 1. Stale values from an earlier drop would unlock
        ' the wrong branch or fill exercise rows that have no neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own numbers. In every branch, chiffre1g is paired with whatever
        ' touches the piece on its left, chiffre1d with whatever touches it on its right, and
        ' chiffre1h with whatever sits directly above it.
        chiffre1g = 2
        chiffre1d = 9
        chiffre1h = 3
        ' First placement: only names with suffix 1, 3 or 5 in rows 1 to 61 are tried as anchors.
        ' Each name is looked up by walking all of Panel1.Controls, so a name that has no control
        ' in the panel is simply skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate counts only when it is already placed and the dragged piece
                        ' is higher than socle1's top minus one triangle1_1 height. A drop at or
                        ' below that line finds no anchor in any branch, and the piece goes back
                        ' to triangle54_1's spot at the end.
                        If ctrl.Enabled = False And triangle54_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives coul12_3d; the length 12 only caps the suffix.
                            ' couleur1 must be set before couleur_triangle runs because couleur is
                            ' tested right after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is ±10 pixels around the spot 30 pixels right of the
                            ' anchor, at the same height. Example: anchor at Left 100, Top 200,
                            ' drop at Left 137, Top 195 gives offsets 7 and -5, both inside, so
                            ' the piece snaps to Left 130, Top 200. A drop at Left 142 is 12 off
                            ' and this anchor is ignored.
                            If triangle54_6.Top - ctrl.Top <= 10 And triangle54_6.Top - ctrl.Top >= -10 And triangle54_6.Left - (ctrl.Left + 30) <= 10 And triangle54_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's right edge accepts couleur values 1 to 4. Any other
                                ' value for an anchor inside the window rejects the drop at once,
                                ' without looking at the remaining anchors.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffre is set before chiffrage in the same set-then-call
                                    ' way as couleur1. The result is copied into chiffre2d right
                                    ' away, before a later chiffrage call can change chiffred
                                    ' again.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle54_6.Top = ctrl.Top
                                    triangle54_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, and the neighbour
                                    ' checks and overlap scan below rely on that. The loops keep
                                    ' running after a snap, so another anchor within range of the
                                    ' new position can move the piece again; trg1 stays 1 either
                                    ' way.
                                    triangle54_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection: the piece returns to the position of
                                    ' triangle54_1, the piece it is swapped with on right click.
                                    ' The handler then ends without opening an exercise or
                                    ' counting the drop.
                                    triangle54_6.Top = triangle54_1.Top
                                    triangle54_6.Left = triangle54_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Right-hand neighbour check, run only after a first-placement snap. It looks for a placed
        ' piece exactly 30 pixels to the right at the same Top. Exact equality is used rather than
        ' a window because the piece now holds snapped coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's left edge is the one that touches this
                                ' piece, so the name built for couleur1 and chiffre ends in g
                                ' rather than d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle54_6.Left + 30 = ctrl2.Left And triangle54_6.Top = ctrl2.Top Then
                                    ' A left edge accepts only couleur 1 or 4, a narrower set than
                                    ' a right edge's 1 to 4. Any other value undoes the snap, and
                                    ' re-enabling the piece stops it from counting as placed.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second exercise row and is paired
                                        ' there with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle54_6.Top = triangle54_1.Top
                                        triangle54_6.Left = triangle54_1.Left
                                        triangle54_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next
                Next
            Next
        End If
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Upper neighbour: a placed piece whose Top is exactly 53 pixels
                                ' above this one and whose Left is equal. Its bottom edge is the
                                ' touching one, hence the b suffix.
                                If triangle54_6.Top - 53 = ctrl3.Top And triangle54_6.Left = ctrl3.Left Then

                                    ' A bottom edge accepts couleur 3 or 4. The value is stored in
                                    ' chiffre4b for the third row, paired with chiffre1h, and any
                                    ' other value undoes the snap as above.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle54_6.Top = triangle54_1.Top
                                        triangle54_6.Left = triangle54_1.Left
                                        triangle54_6.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' Overlap scan over pieces with suffix 2, 4 or 6: a placed one at exactly this position
        ' rejects the drop. The name test excludes triangle54_6 itself, which has an even suffix
        ' and may have just been disabled, so it would otherwise always match its own position.
        ' This scan runs whether or not the first placement snapped.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls


                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle54_6.Top = ctrl4.Top And triangle54_6.Left = ctrl4.Left And ctrl4.Name <> "triangle54_6" Then
                                triangle54_6.Enabled = True
                                triangle54_6.Top = triangle54_1.Top
                                triangle54_6.Left = triangle54_1.Left
                                triangle54_6.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If

                Next
            Next

        Next
        ' Exercise for the first placement; it is reached only when no check above exited. Each
        ' successful drop creates its own calculseul form, starts Timer2 and sets valide.Text to
        ' "1" before the rows are filled.
        If trg1 = 1 Then
            Dim calcul5c As New calculseul
            calcul5c.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' Row 1 pairs the anchor's chiffre2d with chiffre1g. Operation 1 keeps that order with
            ' a + sign. Operations 2 and 4 put the larger value first so the subtraction or
            ' division reads larger over smaller, and a tie puts the piece's own number first.
            ' Operation 3 picks the order at random.
            If operation = 1 Then
                calcul5c.chiffre1.Text = chiffre2d
                calcul5c.chiffre2.Text = chiffre1g
                calcul5c.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example for operation 2: chiffre2d 7 against chiffre1g 2 shows 7 - 2. With
                ' chiffre2d 1, the Else branch shows 2 - 1 instead.
                If chiffre2d > chiffre1g Then
                    calcul5c.chiffre1.Text = chiffre2d
                    calcul5c.chiffre2.Text = chiffre1g
                Else
                    calcul5c.chiffre1.Text = chiffre1g
                    calcul5c.chiffre2.Text = chiffre2d
                End If
                calcul5c.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) gives 1 or 2 because
                ' Rnd lies in [0,1). For instance, Rnd 0.73 gives Int(2.46) = 2, which puts
                ' chiffre1g first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul5c.chiffre1.Text = chiffre2d
                    calcul5c.chiffre2.Text = chiffre1g
                Else
                    calcul5c.chiffre1.Text = chiffre1g
                    calcul5c.chiffre2.Text = chiffre2d
                End If
                calcul5c.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul5c.chiffre1.Text = chiffre2d
                    calcul5c.chiffre2.Text = chiffre1g
                Else
                    calcul5c.chiffre1.Text = chiffre1g
                    calcul5c.chiffre2.Text = chiffre2d
                End If
                calcul5c.signe1.Text = ":"

            End If
            ' Row 2 is filled only when the right-hand neighbour was found. It uses the same
            ' per-operation ordering with chiffre3g against chiffre1d and its own random draw for
            ' multiplication.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul5c.chiffre3.Text = chiffre3g
                    calcul5c.chiffre4.Text = chiffre1d
                    calcul5c.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul5c.chiffre3.Text = chiffre3g
                        calcul5c.chiffre4.Text = chiffre1d
                    Else
                        calcul5c.chiffre3.Text = chiffre1d
                        calcul5c.chiffre4.Text = chiffre3g
                    End If
                    calcul5c.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul5c.chiffre3.Text = chiffre3g
                        calcul5c.chiffre4.Text = chiffre1d
                    Else
                        calcul5c.chiffre3.Text = chiffre1d
                        calcul5c.chiffre4.Text = chiffre3g
                    End If
                    calcul5c.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul5c.chiffre3.Text = chiffre3g
                        calcul5c.chiffre4.Text = chiffre1d
                    Else
                        calcul5c.chiffre3.Text = chiffre1d
                        calcul5c.chiffre4.Text = chiffre3g
                    End If
                    calcul5c.signe2.Text = ":"
                End If

            End If
            ' Row 3 is filled only when the upper neighbour was found, using chiffre4b against
            ' chiffre1h under the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul5c.chiffre5.Text = chiffre4b
                    calcul5c.chiffre6.Text = chiffre1h
                    calcul5c.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul5c.chiffre5.Text = chiffre4b
                        calcul5c.chiffre6.Text = chiffre1h
                    Else
                        calcul5c.chiffre5.Text = chiffre1h
                        calcul5c.chiffre6.Text = chiffre4b
                    End If
                    calcul5c.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul5c.chiffre5.Text = chiffre4b
                        calcul5c.chiffre6.Text = chiffre1h
                    Else
                        calcul5c.chiffre5.Text = chiffre1h
                        calcul5c.chiffre6.Text = chiffre4b
                    End If
                    calcul5c.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul5c.chiffre5.Text = chiffre4b
                        calcul5c.chiffre6.Text = chiffre1h
                    Else
                        calcul5c.chiffre5.Text = chiffre1h
                        calcul5c.chiffre6.Text = chiffre4b
                    End If
                    calcul5c.signe3.Text = ":"
                End If

            End If
            ' A missing neighbour's operands and result show "/", and the result box is disabled
            ' so nothing can be entered for a row that does not exist.
            If trd1 = 0 Then
                calcul5c.chiffre3.Text = "/"
                calcul5c.chiffre4.Text = "/"
                calcul5c.resultat2.Text = "/"
                calcul5c.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul5c.chiffre5.Text = "/"
                calcul5c.chiffre6.Text = "/"
                calcul5c.resultat3.Text = "/"
                calcul5c.resultat3.Enabled = False
            End If
            ' The total is blanked and disabled only when both extra rows are missing. With at
            ' least one neighbour present it stays editable.
            If trd1 = 0 And trh1 = 0 Then
                calcul5c.total.Text = "/"
                calcul5c.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each operand of a present row gets a label made of
            ' nombrechiffre followed by " x". m1 and m2 are always set because row 1 exists
            ' whenever this window opens, while m3 to m6 follow trd1 and trh1.
            If chiffremultiple = 1 Then

                calcul5c.m1.Text = nombrechiffre & " x"

                calcul5c.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul5c.m3.Text = nombrechiffre & " x"
                    calcul5c.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then
                    calcul5c.m5.Text = nombrechiffre & " x"
                    calcul5c.m6.Text = nombrechiffre & " x"

                End If

            End If


        End If
        ' Second placement, tried only when the first found no anchor. The piece is matched to the
        ' spot 30 pixels left of a placed piece with suffix 1, 3 or 5, using that piece's left
        ' edge, so couleur must be 1 or 4. Example: anchor Left 100 means target Left 70, so drops
        ' from Left 60 to 80 snap, given Top is within ±10.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle54_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle54_6.Top - ctrl.Top <= 10 And triangle54_6.Top - ctrl.Top >= -10 And triangle54_6.Left - (ctrl.Left - 30) <= 10 And triangle54_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle54_6.Top = ctrl.Top
                                        triangle54_6.Left = ctrl.Left - 30
                                        triangle54_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and is not reset at
                                        ' the start of this handler.
                                        gauche = 1
                                    Else
                                        triangle54_6.Top = triangle54_1.Top
                                        triangle54_6.Left = triangle54_1.Left
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour check for the second placement: a placed piece exactly 30 pixels
            ' to the left, same Top, is tested on its right edge with couleur 1 to 4. Its number
            ' becomes chiffre3d, which row 2 later pairs with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle54_6.Left - 30 = ctrl2.Left And triangle54_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle54_6.Top = triangle54_1.Top
                                            triangle54_6.Left = triangle54_1.Left
                                            triangle54_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If



                                End If
                            End If


                        Next
                    Next
                Next
            End If

            ' This upper neighbour check is the same as in the first placement and writes the same
            ' chiffre4b field. It cannot clash with the first branch's use of chiffre4b, because
            ' that check runs only when trg1 is 1 and this one only when trg1 is 0.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle54_6.Top - 53 = ctrl3.Top And triangle54_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle54_6.Top = triangle54_1.Top
                                            triangle54_6.Left = triangle54_1.Left
                                            triangle54_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap scan for the second placement, with the same rule: any other placed piece
            ' with suffix 2, 4 or 6 at exactly this position undoes the snap and ends the handler.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle54_6.Top = ctrl4.Top And triangle54_6.Left = ctrl4.Left And ctrl4.Name <> "triangle54_6" Then
                                    triangle54_6.Enabled = True
                                    triangle54_6.Top = triangle54_1.Top
                                    triangle54_6.Left = triangle54_1.Left
                                    triangle54_6.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If


                    Next
                Next

            Next


            ' Exercise for the second placement. Row 1 pairs the anchor on the right, chiffre2g,
            ' with chiffre1d. Row 2 pairs the left neighbour's chiffre3d with chiffre1g, and row 3
            ' pairs chiffre4b with chiffre1h. All rows follow the same per-operation ordering as
            ' the first window.
            If trg2 = 1 Then
                Dim calcul25c As New calculseul
                calcul25c.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul25c.chiffre1.Text = chiffre2g
                    calcul25c.chiffre2.Text = chiffre1d
                    calcul25c.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul25c.chiffre1.Text = chiffre2g
                        calcul25c.chiffre2.Text = chiffre1d
                    Else
                        calcul25c.chiffre1.Text = chiffre1d
                        calcul25c.chiffre2.Text = chiffre2g
                    End If
                    calcul25c.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Same coin flip as the first window: 1 keeps the anchor's number first, 2
                    ' puts the piece's own chiffre1d first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul25c.chiffre1.Text = chiffre2g
                        calcul25c.chiffre2.Text = chiffre1d
                    Else
                        calcul25c.chiffre1.Text = chiffre1d
                        calcul25c.chiffre2.Text = chiffre2g
                    End If
                    calcul25c.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul25c.chiffre1.Text = chiffre2g
                        calcul25c.chiffre2.Text = chiffre1d
                    Else
                        calcul25c.chiffre1.Text = chiffre1d
                        calcul25c.chiffre2.Text = chiffre2g
                    End If
                    calcul25c.signe1.Text = ":"

                End If
                ' Row 2 appears only when the left-hand neighbour matched; trd2 gates it exactly
                ' as trd1 did for the first placement.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul25c.chiffre3.Text = chiffre3d
                        calcul25c.chiffre4.Text = chiffre1g
                        calcul25c.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul25c.chiffre3.Text = chiffre3d
                            calcul25c.chiffre4.Text = chiffre1g
                        Else
                            calcul25c.chiffre3.Text = chiffre1g
                            calcul25c.chiffre4.Text = chiffre3d
                        End If
                        calcul25c.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul25c.chiffre3.Text = chiffre3d
                            calcul25c.chiffre4.Text = chiffre1g
                        Else
                            calcul25c.chiffre3.Text = chiffre1g
                            calcul25c.chiffre4.Text = chiffre3d
                        End If
                        calcul25c.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul25c.chiffre3.Text = chiffre3d
                            calcul25c.chiffre4.Text = chiffre1g
                        Else
                            calcul25c.chiffre3.Text = chiffre1g
                            calcul25c.chiffre4.Text = chiffre3d
                        End If
                        calcul25c.signe2.Text = ":"
                    End If

                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul25c.chiffre5.Text = chiffre4b
                        calcul25c.chiffre6.Text = chiffre1h
                        calcul25c.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul25c.chiffre5.Text = chiffre4b
                            calcul25c.chiffre6.Text = chiffre1h
                        Else
                            calcul25c.chiffre5.Text = chiffre1h
                            calcul25c.chiffre6.Text = chiffre4b
                        End If
                        calcul25c.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul25c.chiffre5.Text = chiffre4b
                            calcul25c.chiffre6.Text = chiffre1h
                        Else
                            calcul25c.chiffre5.Text = chiffre1h
                            calcul25c.chiffre6.Text = chiffre4b
                        End If
                        calcul25c.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul25c.chiffre5.Text = chiffre4b
                            calcul25c.chiffre6.Text = chiffre1h
                        Else
                            calcul25c.chiffre5.Text = chiffre1h
                            calcul25c.chiffre6.Text = chiffre4b
                        End If
                        calcul25c.signe3.Text = ":"
                    End If

                End If
                ' The blanking and disabling rules match the first window, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    calcul25c.chiffre3.Text = "/"
                    calcul25c.chiffre4.Text = "/"
                    calcul25c.resultat2.Text = "/"
                    calcul25c.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul25c.chiffre5.Text = "/"
                    calcul25c.chiffre6.Text = "/"
                    calcul25c.resultat3.Text = "/"
                    calcul25c.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul25c.total.Text = "/"
                    calcul25c.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as the first window, with m3 to m6
                ' keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    calcul25c.m1.Text = nombrechiffre & " x"

                    calcul25c.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul25c.m3.Text = nombrechiffre & " x"
                        calcul25c.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        calcul25c.m5.Text = nombrechiffre & " x"
                        calcul25c.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If
        End If
        ' Third placement, tried only when neither side placement snapped. The piece is matched to
        ' the spot 53 pixels below a placed anchor, using the anchor's bottom edge with couleur 3
        ' or 4. Example: anchor at Top 200, Left 100 gives target Top 253; a drop at Top 245, Left
        ' 106 yields offsets -8 and 6 and snaps to Top 253, Left 100.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle54_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle54_6.Top - ctrl.Top - 53 <= 10 And triangle54_6.Top - ctrl.Top - 53 >= -10 And triangle54_6.Left - ctrl.Left <= 10 And triangle54_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle54_6.Top = ctrl.Top + 53
                                        triangle54_6.Left = ctrl.Left
                                        triangle54_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle54_6.Top = triangle54_1.Top
                                        triangle54_6.Left = triangle54_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour for the third placement: a placed piece exactly 30 pixels to the left
            ' is tested on its right edge, and its number goes to chiffre3d. There is no upper
            ' check here because the anchor itself occupies that side.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle54_6.Left - 30 = ctrl2.Left And triangle54_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle54_6.Top = triangle54_1.Top
                                            triangle54_6.Left = triangle54_1.Left
                                            triangle54_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right neighbour for the third placement: a placed piece exactly 30 pixels to the
            ' right is tested on its left edge with couleur 1 or 4. Its number goes to chiffre4g,
            ' which row 3 pairs with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle54_6.Left + 30 = ctrl3.Left And triangle54_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle54_6.Top = triangle54_1.Top
                                            triangle54_6.Left = triangle54_1.Left
                                            triangle54_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' Overlap scan for the third placement, with the same rule as in the other two
            ' branches.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle54_6.Top = ctrl4.Top And triangle54_6.Left = ctrl4.Left And ctrl4.Name <> "triangle54_6" Then
                                    triangle54_6.Enabled = True
                                    triangle54_6.Top = triangle54_1.Top
                                    triangle54_6.Left = triangle54_1.Left
                                    triangle54_6.Enabled = True
                                    Exit Sub


                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' Exercise for the third placement. Row 1 is the anchor's chiffre2b against chiffre1h,
            ' row 2 the left neighbour's chiffre3d against chiffre1g, and row 3 the right
            ' neighbour's chiffre4g against chiffre1d. trd3 and trh3 decide which of rows 2 and 3
            ' are shown.
            If trg3 = 1 Then
                Dim calcul45c As New calculseul
                calcul45c.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul45c.chiffre1.Text = chiffre2b
                    calcul45c.chiffre2.Text = chiffre1h
                    calcul45c.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul45c.chiffre1.Text = chiffre2b
                        calcul45c.chiffre2.Text = chiffre1h
                    Else
                        calcul45c.chiffre1.Text = chiffre1h
                        calcul45c.chiffre2.Text = chiffre2b
                    End If
                    calcul45c.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul45c.chiffre1.Text = chiffre2b
                        calcul45c.chiffre2.Text = chiffre1h
                    Else
                        calcul45c.chiffre1.Text = chiffre1h
                        calcul45c.chiffre2.Text = chiffre2b
                    End If
                    calcul45c.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul45c.chiffre1.Text = chiffre2b
                        calcul45c.chiffre2.Text = chiffre1h
                    Else
                        calcul45c.chiffre1.Text = chiffre1h
                        calcul45c.chiffre2.Text = chiffre2b
                    End If
                    calcul45c.signe1.Text = ":"

                End If
                ' The row 2 ordering rules are the same as in the other windows; on a tie under
                ' operation 2 or 4, chiffre1g goes first.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul45c.chiffre3.Text = chiffre3d
                        calcul45c.chiffre4.Text = chiffre1g
                        calcul45c.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul45c.chiffre3.Text = chiffre3d
                            calcul45c.chiffre4.Text = chiffre1g
                        Else
                            calcul45c.chiffre3.Text = chiffre1g
                            calcul45c.chiffre4.Text = chiffre3d
                        End If
                        calcul45c.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul45c.chiffre3.Text = chiffre3d
                            calcul45c.chiffre4.Text = chiffre1g
                        Else
                            calcul45c.chiffre3.Text = chiffre1g
                            calcul45c.chiffre4.Text = chiffre3d
                        End If
                        calcul45c.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul45c.chiffre3.Text = chiffre3d
                            calcul45c.chiffre4.Text = chiffre1g
                        Else
                            calcul45c.chiffre3.Text = chiffre1g
                            calcul45c.chiffre4.Text = chiffre3d
                        End If
                        calcul45c.signe2.Text = ":"
                    End If

                End If
                ' Row 3 uses the right neighbour here, not an upper one, so its pair is chiffre4g
                ' with chiffre1d rather than chiffre4b with chiffre1h.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul45c.chiffre5.Text = chiffre4g
                        calcul45c.chiffre6.Text = chiffre1d
                        calcul45c.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul45c.chiffre5.Text = chiffre4g
                            calcul45c.chiffre6.Text = chiffre1d
                        Else
                            calcul45c.chiffre5.Text = chiffre1d
                            calcul45c.chiffre6.Text = chiffre4g
                        End If
                        calcul45c.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul45c.chiffre5.Text = chiffre4g
                            calcul45c.chiffre6.Text = chiffre1d
                        Else
                            calcul45c.chiffre5.Text = chiffre1d
                            calcul45c.chiffre6.Text = chiffre4g
                        End If
                        calcul45c.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul45c.chiffre5.Text = chiffre4g
                            calcul45c.chiffre6.Text = chiffre1d
                        Else
                            calcul45c.chiffre5.Text = chiffre1d
                            calcul45c.chiffre6.Text = chiffre4g
                        End If
                        calcul45c.signe3.Text = ":"
                    End If

                End If
                ' The blanking and disabling rules are the same as the other windows, keyed on
                ' trd3 and trh3.
                If trd3 = 0 Then
                    calcul45c.chiffre3.Text = "/"
                    calcul45c.chiffre4.Text = "/"
                    calcul45c.resultat2.Text = "/"
                    calcul45c.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul45c.chiffre5.Text = "/"
                    calcul45c.chiffre6.Text = "/"
                    calcul45c.resultat3.Text = "/"
                    calcul45c.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul45c.total.Text = "/"
                    calcul45c.total.Enabled = False

                End If

                ' The multiplier labels follow the same rule, with m3 to m6 keyed on trd3 and
                ' trh3.
                If chiffremultiple = 1 Then

                    calcul45c.m1.Text = nombrechiffre & " x"

                    calcul45c.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul45c.m3.Text = nombrechiffre & " x"
                        calcul45c.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        calcul45c.m5.Text = nombrechiffre & " x"
                        calcul45c.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If
        End If
        ' No placement matched, so the piece returns to triangle54_1's position. No branch
        ' disabled it on this drop, so it still counts as unplaced.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle54_6.Top = triangle54_1.Top
            triangle54_6.Left = triangle54_1.Left
        End If
        ' The counter grows only for drops that reach this point after a snap. Every rejection
        ' path exits earlier, so a rejected drop is never counted, and a drop counts once even if
        ' its branch snapped more than once.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub


End Class
