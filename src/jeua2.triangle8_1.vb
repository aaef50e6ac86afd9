' Handles the release of the draggable piece triangle8_1 on Panel1: a right click swaps it for
' triangle8_2, and any other button tests the drop against the disabled pieces already placed
' there. It tries three placements in turn and stops at the first that snaps: beside a placed
' piece on one side, then on the other side, then above one. For each touching edge it sets
' couleur1, calls couleur_triangle and tests couleur, then sets chiffre, calls chiffrage and reads
' chiffred, chiffreg or chiffreh. Once the piece has snapped, its other edges are checked the same
' way. A colour clash, or a placed piece already at the same spot, sends the piece back to where
' triangle8_2 sits. A successful drop opens a calculseul window with one operation row per
' touching edge, shaped by the shared operation, chiffremultiple and nombrechiffre values, and
' raises compteurtriangle by one.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Every early Exit Sub leaves compteurtriangle unchanged and opens no calculseul window. The
    ''' right-click exit happens before any test, and each rejection exit comes before its case
    ''' builds a window.
    ''' </summary>
    Private Sub triangle8_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle8_1.MouseUpEvent
        ' There is one calculseul variable per placement case. At most one window is created per
        ' drop, because the second case runs only when the first did not snap, and the third only
        ' when neither did.
        Dim messal As calculseul
        Dim mesdal As calculseul
        Dim measl As calculseul
        ' Button 2 swaps the pieces: triangle8_1 is hidden and triangle8_2 is shown on top of it,
        ' with no snapping or counting.
        If e.button = 2 Then
            triangle8_1.Visible = False
            triangle8_2.Visible = True
            triangle8_2.BringToFront()
            Exit Sub
        End If

        ' Button 1 clears _mouseDown, which the drag code elsewhere in the class uses. The snap
        ' logic below runs for every button except 2.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags record which edges matched in this drop. trg1, trd1 and trh1 belong to
        ' the first case, trg2, trd2 and trh2 to the second, and trg3, trd3 and trh3 to the third.
        ' They are cleared first because the case guards, the windows and the final counter test
        ' all read them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        'non adjacent
        chiffre1g = 1
        ' These fixed values, together with chiffre1g = 1 just above, are the operands this piece
        ' brings. chiffre1g is paired with the number of a piece touching its Left side, chiffre1d
        ' with one touching its other side, and chiffre1b with one 53 pixels below it.
        chiffre1d = 2
        chiffre1b = 7
        'recherche triangle de gauche commun
        For a = 1 To 61
            ' Case one: the scan builds names triangle1_2 to triangle61_6 with even suffixes only,
            ' such as triangle12_4. It looks for a placed piece whose far side the drop is near.
            ' Each name is matched by walking all Panel1 controls, so the scan makes 183 full
            ' passes over the panel.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece. The Top test keeps only
                        ' pieces sitting higher than one piece height above socle1.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives coul12_4d. couleur_triangle is then called, and
                            ' couleur is tested for that edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window reaches 10 pixels each way around the spot 30 pixels
                            ' to the right of the placed piece, at the same Top. Example: a placed
                            ' piece at Left 100, Top 50 and a drop at Left 137, Top 45 give 137 -
                            ' 130 = 7 and 45 - 50 = -5. Both are inside, so the piece snaps to
                            ' Left 130, Top 50.
                            If triangle8_1.Top - ctrl.Top <= 10 And triangle8_1.Top - ctrl.Top >= -10 And triangle8_1.Left - (ctrl.Left + 30) <= 10 And triangle8_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 2 or 4 accepts a piece on this edge. Any other
                                ' value sends the piece back to triangle8_2's spot and ends the
                                ' handler.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with chiffre naming the edge, and this
                                    ' edge's number is then taken from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle8_1.Top = ctrl.Top
                                    triangle8_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which the overlap
                                    ' scan below relies on. The scan keeps going after a match, so
                                    ' another matching piece later in the scan would move the
                                    ' piece again.
                                    triangle8_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Only the position is reset in this branch. The rejection
                                    ' branches of the follow-up searches also re-enable the piece,
                                    ' because by then the snap has disabled it.
                                    triangle8_1.Top = triangle8_2.Top
                                    triangle8_1.Left = triangle8_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next ctrl
            Next b
        Next a
        ' With the piece snapped, look for a placed piece exactly 30 pixels to its right at the
        ' same Top. Exact equality works here because the piece now sits on coordinates copied
        ' from a placed piece.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g edge is the one read here, and couleur 3 or 4
                                ' accepts it.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle8_1.Left + 30 = ctrl2.Left And triangle8_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' This value is the operand for row two, paired with
                                        ' chiffre1d when the window is filled.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle8_1.Top = triangle8_2.Top
                                        triangle8_1.Left = triangle8_2.Left
                                        ' The piece is re-enabled because the snap above disabled
                                        ' it, and the overlap scans treat disabled pieces as
                                        ' placed.
                                        triangle8_1.Enabled = True
                                        Exit Sub
                                    End If
                                    'affichage droite
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Next, look for a placed piece exactly 53 pixels below at the
                                ' same Left, read through its h edge. couleur 1 or 4 accepts it
                                ' and fills chiffre4h for row three.
                                If triangle8_1.Top + 53 = ctrl3.Top And triangle8_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle8_1.Top = triangle8_2.Top
                                        triangle8_1.Left = triangle8_2.Left
                                        triangle8_1.Enabled = True
                                        Exit Sub
                                    End If
                                    'affichage droite
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If
        'recherche triangle de gauche
        For h = 1 To 61
            ' Overlap check over the odd-suffixed names triangle1_1 to triangle61_5; it runs
            ' whether or not case one snapped. If a placed piece sits exactly at this piece's
            ' spot, the drop is undone. The name test leaves out triangle8_1 itself: it is
            ' odd-suffixed and, after a snap, disabled at its own position, so without that test
            ' it would always match.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i ' numéro du triangle recherché
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle8_1.Top = ctrl4.Top And triangle8_1.Left = ctrl4.Left And ctrl4.Name <> "triangle8_1" Then
                                ' Enabled is set both before and after the move. Either way, the
                                ' piece leaves this branch enabled and back at triangle8_2's spot.
                                triangle8_1.Enabled = True
                                triangle8_1.Top = triangle8_2.Top
                                triangle8_1.Left = triangle8_2.Left
                                triangle8_1.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        If trg1 = 1 Then
            ' Each row pairs a neighbour's number with this piece's fixed operand, and operation
            ' picks the row's shape. A value of 1 gives addition in fixed order, 2 gives
            ' subtraction and 4 division with the larger number first, and 3 gives multiplication
            ' in random order. Any other value leaves the row's labels as the new window has them.
            messal = New calculseul
            messal.Show()
            'chiffre 1 et 3
            If operation = 1 Then
                messal.chiffre1.Text = chiffre2d
                messal.chiffre2.Text = chiffre1g
                messal.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger number goes first. Example: chiffre2d = 5 with chiffre1g = 1 shows 5
                ' - 1, while chiffre2d = 0 takes the Else branch and shows 1 - 0. Equal values
                ' also take the Else branch, which shows the same two numbers.
                If chiffre2d > chiffre1g Then
                    messal.chiffre1.Text = chiffre2d
                    messal.chiffre2.Text = chiffre1g
                Else
                    messal.chiffre1.Text = chiffre1g
                    messal.chiffre2.Text = chiffre2d
                End If
                messal.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2 and the two factors appear in either order.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    messal.chiffre1.Text = chiffre2d
                    messal.chiffre2.Text = chiffre1g
                Else
                    messal.chiffre1.Text = chiffre1g
                    messal.chiffre2.Text = chiffre2d
                End If
                messal.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction, larger number first.
                If chiffre2d > chiffre1g Then
                    messal.chiffre1.Text = chiffre2d
                    messal.chiffre2.Text = chiffre1g
                Else
                    messal.chiffre1.Text = chiffre1g
                    messal.chiffre2.Text = chiffre2d
                End If
                messal.signe1.Text = ":"
            End If

            ' Row two is filled only when the neighbour on the right matched; otherwise it gets
            ' the "/" placeholders further down.
            If trd1 = 1 Then
                If operation = 1 Then
                    messal.chiffre3.Text = chiffre3g
                    messal.chiffre4.Text = chiffre1d
                    messal.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        messal.chiffre3.Text = chiffre3g
                        messal.chiffre4.Text = chiffre1d
                    Else
                        messal.chiffre3.Text = chiffre1d
                        messal.chiffre4.Text = chiffre3g

                    End If
                    messal.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        messal.chiffre3.Text = chiffre3g
                        messal.chiffre4.Text = chiffre1d
                    Else
                        messal.chiffre3.Text = chiffre1d
                        messal.chiffre4.Text = chiffre3g
                    End If
                    messal.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        messal.chiffre3.Text = chiffre3g
                        messal.chiffre4.Text = chiffre1d
                    Else
                        messal.chiffre3.Text = chiffre1d
                        messal.chiffre4.Text = chiffre3g
                    End If
                    messal.signe2.Text = ":"
                End If
            End If

            ' Row three pairs chiffre4h, the number of the piece below, with chiffre1b, using the
            ' same rules for each operation.
            If trh1 = 1 Then
                If operation = 1 Then
                    messal.chiffre5.Text = chiffre4h
                    messal.chiffre6.Text = chiffre1b
                    messal.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        messal.chiffre5.Text = chiffre4h
                        messal.chiffre6.Text = chiffre1b
                    Else
                        messal.chiffre5.Text = chiffre1b
                        messal.chiffre6.Text = chiffre4h
                    End If
                    messal.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        messal.chiffre5.Text = chiffre4h
                        messal.chiffre6.Text = chiffre1b
                    Else
                        messal.chiffre5.Text = chiffre1b
                        messal.chiffre6.Text = chiffre4h
                    End If
                    messal.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        messal.chiffre5.Text = chiffre4h
                        messal.chiffre6.Text = chiffre1b
                    Else
                        messal.chiffre5.Text = chiffre1b
                        messal.chiffre6.Text = chiffre4h
                    End If
                    messal.signe3.Text = ":"
                End If
            End If

            ' A row with no match shows "/" in its operands and result box, and that result box is
            ' disabled.
            If trd1 = 0 Then
                messal.chiffre3.Text = "/"
                messal.chiffre4.Text = "/"
                messal.resultat2.Text = "/"
                messal.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                messal.chiffre5.Text = "/"
                messal.chiffre6.Text = "/"
                messal.resultat3.Text = "/"
                messal.resultat3.Enabled = False
            End If
            ' When only row one is filled, total is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                messal.total.Text = "/"
                messal.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand of a filled row gets a label made of
            ' nombrechiffre followed by " x". For example, nombrechiffre 3 gives "3 x". Row one's
            ' labels are always set in this mode, because this window exists only when row one
            ' matched.
            If chiffremultiple = 1 Then
                messal.m1.Text = nombrechiffre & " x"
                messal.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    messal.m3.Text = nombrechiffre & " x"
                    messal.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    messal.m5.Text = nombrechiffre & " x"
                    messal.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        'recherche triangle de droite
        If trg1 = 0 Then
            ' Case two, tried only when case one did not snap. The drop is near the spot 30 pixels
            ' left of a placed piece, so the placed piece sits on this piece's other side. That
            ' piece's g edge is read, and couleur 3 or 4 accepts it.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same 10-pixel window, now centred 30 pixels left of the
                                ' placed piece. Example: a placed piece at Left 200, Top 80 and a
                                ' drop at Left 165, Top 88 give 165 - 170 = -5 and 88 - 80 = 8.
                                ' The piece snaps to Left 170, Top 80.
                                If triangle8_1.Top - ctrl.Top <= 10 And triangle8_1.Top - ctrl.Top >= -10 And triangle8_1.Left - (ctrl.Left - 30) <= 10 And triangle8_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle8_1.Top = ctrl.Top
                                        triangle8_1.Left = ctrl.Left - 30
                                        triangle8_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle8_1.Top = triangle8_2.Top
                                        triangle8_1.Left = triangle8_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' Then look for a neighbour exactly 30 pixels to the left, read through its d edge.
            ' couleur 2 or 4 accepts it and gives chiffre3d for row two.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle8_1.Left - 30 = ctrl2.Left And triangle8_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle8_1.Top = triangle8_2.Top
                                            triangle8_1.Left = triangle8_2.Left
                                            triangle8_1.Enabled = True
                                            Exit Sub
                                        End If

                                        'affichage droite
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' A neighbour exactly 53 pixels below is handled as in case one and fills chiffre4h
            ' and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle8_1.Top + 53 = ctrl3.Top And triangle8_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle8_1.Top = triangle8_2.Top
                                            triangle8_1.Left = triangle8_2.Left
                                            triangle8_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next
            End If
            'recherche triangle de gauche
            For h = 1 To 61
                ' The same overlap check as after case one, run again because this case may have
                ' moved the piece.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i ' numéro du triangle recherché
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle8_1.Top = ctrl4.Top And triangle8_1.Left = ctrl4.Left And ctrl4.Name <> "triangle8_1" Then
                                    triangle8_1.Enabled = True
                                    triangle8_1.Top = triangle8_2.Top
                                    triangle8_1.Left = triangle8_2.Left
                                    triangle8_1.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next ctrl4
                Next i
            Next h
            ' This window mirrors case one with the sides swapped: chiffre2g pairs with chiffre1d
            ' and chiffre3d pairs with chiffre1g. Row three is built the same way as in case one.
            If trg2 = 1 Then
                mesdal = New calculseul
                mesdal.Show()
                'chiffre 1 et 3
                If operation = 1 Then
                    mesdal.chiffre1.Text = chiffre2g
                    mesdal.chiffre2.Text = chiffre1d
                    mesdal.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        mesdal.chiffre1.Text = chiffre2g
                        mesdal.chiffre2.Text = chiffre1d
                    Else
                        mesdal.chiffre1.Text = chiffre1d
                        mesdal.chiffre2.Text = chiffre2g
                    End If
                    mesdal.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        mesdal.chiffre1.Text = chiffre2g
                        mesdal.chiffre2.Text = chiffre1d
                    Else
                        mesdal.chiffre1.Text = chiffre1d
                        mesdal.chiffre2.Text = chiffre2g
                    End If
                    mesdal.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        mesdal.chiffre1.Text = chiffre2g
                        mesdal.chiffre2.Text = chiffre1d
                    Else
                        mesdal.chiffre1.Text = chiffre1d
                        mesdal.chiffre2.Text = chiffre2g
                    End If
                    mesdal.signe1.Text = ":"
                End If

                ' Row two here pairs chiffre3d, the number of the left neighbour, with this
                ' piece's chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then
                        mesdal.chiffre3.Text = chiffre3d
                        mesdal.chiffre4.Text = chiffre1g
                        mesdal.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            mesdal.chiffre3.Text = chiffre3d
                            mesdal.chiffre4.Text = chiffre1g
                        Else
                            mesdal.chiffre3.Text = chiffre1g
                            mesdal.chiffre4.Text = chiffre3d
                        End If
                        mesdal.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            mesdal.chiffre3.Text = chiffre3d
                            mesdal.chiffre4.Text = chiffre1g
                        Else
                            mesdal.chiffre3.Text = chiffre1g
                            mesdal.chiffre4.Text = chiffre3d
                        End If
                        mesdal.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            mesdal.chiffre3.Text = chiffre3d
                            mesdal.chiffre4.Text = chiffre1g
                        Else
                            mesdal.chiffre3.Text = chiffre1g
                            mesdal.chiffre4.Text = chiffre3d
                        End If
                        mesdal.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then

                    If operation = 1 Then
                        mesdal.chiffre5.Text = chiffre4h
                        mesdal.chiffre6.Text = chiffre1b
                        mesdal.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            mesdal.chiffre5.Text = chiffre4h
                            mesdal.chiffre6.Text = chiffre1b
                        Else
                            mesdal.chiffre5.Text = chiffre1b
                            mesdal.chiffre6.Text = chiffre4h
                        End If
                        mesdal.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            mesdal.chiffre5.Text = chiffre4h
                            mesdal.chiffre6.Text = chiffre1b
                        Else
                            mesdal.chiffre5.Text = chiffre1b
                            mesdal.chiffre6.Text = chiffre4h
                        End If
                        mesdal.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            mesdal.chiffre5.Text = chiffre4h
                            mesdal.chiffre6.Text = chiffre1b
                        Else
                            mesdal.chiffre5.Text = chiffre1b
                            mesdal.chiffre6.Text = chiffre4h
                        End If
                        mesdal.signe3.Text = ":"
                    End If
                End If


                ' Placeholders for unmatched rows, the disabled total and the multiplier labels
                ' follow the same rules as in the first window.
                If trd2 = 0 Then
                    mesdal.chiffre3.Text = "/"
                    mesdal.chiffre4.Text = "/"
                    mesdal.resultat2.Text = "/"
                    mesdal.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    mesdal.chiffre5.Text = "/"
                    mesdal.chiffre6.Text = "/"
                    mesdal.resultat3.Text = "/"
                    mesdal.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    mesdal.total.Text = "/"
                    mesdal.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    mesdal.m1.Text = nombrechiffre & " x"
                    mesdal.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        mesdal.m3.Text = nombrechiffre & " x"
                        mesdal.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        mesdal.m5.Text = nombrechiffre & " x"
                        mesdal.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' Case three, tried only when neither side snapped. The piece is dropped above a placed
        ' piece and snaps 53 pixels over it, read through that piece's h edge. couleur 1 or 4
        ' accepts it.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 measures the drop against the spot 53 pixels above the
                                ' placed piece. Example: a placed piece at Top 300, Left 60 and a
                                ' drop at Top 250, Left 64 give 250 - 300 + 53 = 3 and 64 - 60 =
                                ' 4. The piece snaps to Top 247, Left 60.
                                If triangle8_1.Top - ctrl.Top + 53 <= 10 And triangle8_1.Top - ctrl.Top + 53 >= -10 And triangle8_1.Left - ctrl.Left <= 10 And triangle8_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece's Top is set 53 pixels above the placed piece,
                                        ' which puts the placed piece directly below it.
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
                        End If
                    Next ctrl
                Next b
            Next a

            ' A neighbour exactly 30 pixels to the left, read through its d edge with couleur 2 or
            ' 4, fills chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle8_1.Left - 30 = ctrl2.Left And triangle8_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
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
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' A neighbour exactly 30 pixels to the right, read through its g edge with couleur 3
            ' or 4, stores chiffre3g and sets the same trd3 flag. The window below reads only
            ' chiffre3d for row two.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle8_1.Left + 30 = ctrl3.Left And triangle8_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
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
                            End If
                        Next ctrl3
                    Next g
                Next
            End If
            ' Overlap check again, now after the vertical snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i ' numéro du triangle recherché
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle8_1.Top = ctrl4.Top And triangle8_1.Left = ctrl4.Left And ctrl4.Name <> "triangle8_1" Then
                                    triangle8_1.Enabled = True
                                    triangle8_1.Top = triangle8_2.Top
                                    triangle8_1.Left = triangle8_2.Left
                                    triangle8_1.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Row one pairs chiffre2h, the number of the piece below, with chiffre1b, using the
            ' same operation rules as the other windows.
            If trg3 = 1 Then
                measl = New calculseul
                measl.Show()
                'chiffre 1 et 3
                If operation = 1 Then
                    measl.chiffre1.Text = chiffre2h
                    measl.chiffre2.Text = chiffre1b
                    measl.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        measl.chiffre1.Text = chiffre2h
                        measl.chiffre2.Text = chiffre1b
                    Else
                        measl.chiffre1.Text = chiffre1b
                        measl.chiffre2.Text = chiffre2h
                    End If
                    measl.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        measl.chiffre1.Text = chiffre2h
                        measl.chiffre2.Text = chiffre1b
                    Else
                        measl.chiffre1.Text = chiffre1b
                        measl.chiffre2.Text = chiffre2h
                    End If
                    measl.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        measl.chiffre1.Text = chiffre2h
                        measl.chiffre2.Text = chiffre1b
                    Else
                        measl.chiffre1.Text = chiffre1b
                        measl.chiffre2.Text = chiffre2h
                    End If
                    measl.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        measl.chiffre3.Text = chiffre3d
                        measl.chiffre4.Text = chiffre1g
                        measl.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            measl.chiffre3.Text = chiffre3d
                            measl.chiffre4.Text = chiffre1g
                        Else
                            measl.chiffre3.Text = chiffre1g
                            measl.chiffre4.Text = chiffre3d

                        End If
                        measl.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            measl.chiffre3.Text = chiffre3d
                            measl.chiffre4.Text = chiffre1g
                        Else
                            measl.chiffre3.Text = chiffre1g
                            measl.chiffre4.Text = chiffre3d
                        End If
                        measl.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            measl.chiffre3.Text = chiffre3d
                            measl.chiffre4.Text = chiffre1g
                        Else
                            measl.chiffre3.Text = chiffre1g
                            measl.chiffre4.Text = chiffre3d
                        End If
                        measl.signe2.Text = ":"
                    End If
                End If

                ' Row three reads trh3. This case has no search below the piece, so the only
                ' assignment to trh3 in this handler is the reset at the top.
                If trh3 = 1 Then
                    If operation = 1 Then
                        measl.chiffre5.Text = chiffre4h
                        measl.chiffre6.Text = chiffre1b
                        measl.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            measl.chiffre5.Text = chiffre4h
                            measl.chiffre6.Text = chiffre1b
                        Else
                            measl.chiffre5.Text = chiffre1b
                            measl.chiffre6.Text = chiffre4h

                        End If
                        measl.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            measl.chiffre5.Text = chiffre4h
                            measl.chiffre6.Text = chiffre1b
                        Else
                            measl.chiffre5.Text = chiffre1b
                            measl.chiffre6.Text = chiffre4h
                        End If
                        measl.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            measl.chiffre5.Text = chiffre4h
                            measl.chiffre6.Text = chiffre1b
                        Else
                            measl.chiffre5.Text = chiffre1b
                            measl.chiffre6.Text = chiffre4h
                        End If
                        measl.signe3.Text = ":"
                    End If
                End If

                ' Placeholders for unmatched rows, the disabled total and the multiplier labels
                ' follow the same rules as in the other two windows.
                If trd3 = 0 Then
                    measl.chiffre3.Text = "/"
                    measl.chiffre4.Text = "/"
                    measl.resultat2.Text = "/"
                    measl.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    measl.chiffre5.Text = "/"
                    measl.chiffre6.Text = "/"
                    measl.resultat3.Text = "/"
                    measl.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    measl.total.Text = "/"
                    measl.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    measl.m1.Text = nombrechiffre & " x"
                    measl.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        measl.m3.Text = nombrechiffre & " x"
                        measl.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        measl.m5.Text = nombrechiffre & " x"
                        measl.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Any case that snapped counts as one placed piece: compteurtriangle rises by one and is
        ' shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no case snapped, the piece returns to triangle8_2's spot. It stays enabled, since
        ' nothing in this handler disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle8_1.Top = triangle8_2.Top
            triangle8_1.Left = triangle8_2.Left

        End If


    End Sub
End Class
