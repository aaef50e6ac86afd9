' Handles the release of the triangle43_6 piece in Panel1 by trying to dock it against a piece
' that is already placed (disabled). When the edges match, it opens a calculseul window with one
' to three arithmetic rows built from the touching edges. Three docking spots are tried in a fixed
' order: 30 pixels right of a placed piece, 30 pixels left of one, then 53 pixels below one. Each
' later spot is tried only when the earlier ones found nothing. After a snap, exact-coordinate
' searches look for more neighbors, and any couleur mismatch or overlap sends the piece back to
' triangle43_1's spot and returns. Class-level flags and the chiffre*, couleur and chiffre fields
' carry results between these loops and the helpers couleur_triangle and chiffrage, and a
' completed dock raises the shared compteurtriangle counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only e.button is read from the event arguments. The docking tests use the piece's own Left
    ''' and Top, not the mouse coordinates.
    ''' </summary>
    Private Sub triangle43_6_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle43_6.MouseUpEvent
        ' The right button swaps this piece for triangle43_1. The rest of the handler does not run
        ' against the now hidden piece.
        If e.button = 2 Then
            triangle43_6.Visible = False
            triangle43_1.Visible = True
            ' BringToFront keeps the swapped-in piece above the other controls in Panel1, so it is
            ' not drawn behind a placed piece.
            triangle43_1.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. A release with any button other than 1 or
        ' 2 still runs the docking logic below without touching it.
        If e.button = 1 Then
            _mouseDown = False
        End If

        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed values of this piece's own edges. chiffre1g is always paired with a
        ' neighbor on the left, chiffre1d with a neighbor on the right, and chiffre1h with the
        ' piece directly above. The neighbor's value always comes from its facing edge: "d" for a
        ' left neighbor, "g" for a right one, "b" for the one above.
        chiffre1g = 3
        chiffre1d = 3
        chiffre1h = 4


        ' Case one looks for a placed piece that this one was dropped just to the right of.
        ' Candidate names are triangle<a>_<b>, with a from 1 to 61 and b odd (1, 3, 5). Each name
        ' is matched by scanning all of Panel1's controls, so a name with no control is simply
        ' skipped.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The Top test restricts this first search to drops that clear the base by
                        ' one piece height. For example, with socle1.Top at 500 and
                        ' triangle1_1.Height at 53, only a drop with Top under 447 is considered.
                        ' The follow-up neighbor searches do not repeat this test.
                        If ctrl.Enabled = False And triangle43_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8-letter prefix "triangle", so
                            ' "triangle12_3" yields "coul12_3d". The trailing letter selects the
                            ' edge of the placed piece that faces this one. couleur_triangle runs
                            ' for every disabled candidate, and the couleur read afterwards is the
                            ' one tested for the current control.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            'àlagauche d'un triangle gris déplacé
                            If triangle43_6.Top - ctrl.Top <= 10 And triangle43_6.Top - ctrl.Top >= -10 And triangle43_6.Left - (ctrl.Left + 30) <= 10 And triangle43_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' A "d" edge is accepted with any couleur from 1 to 4. Any other
                                ' value counts as a mismatch and rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage works from the name placed in chiffre. For a "d"
                                    ' edge its result is read from chiffred and kept as chiffre2d,
                                    ' which becomes the first row's neighbor value.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to the exact offset is what lets the later neighbor
                                    ' and overlap searches compare coordinates with strict
                                    ' equality instead of a tolerance. Disabling the piece marks
                                    ' it as placed, the same state these searches look for in
                                    ' other pieces.
                                    triangle43_6.Top = ctrl.Top
                                    triangle43_6.Left = ctrl.Left + 30
                                    triangle43_6.Enabled = False
                                    trg1 = 1
                                Else


                                    ' On a mismatch the piece returns to the spot where
                                    ' triangle43_1 sits and the handler returns at once. No window
                                    ' opens and the counter does not change.
                                    triangle43_6.Top = triangle43_1.Top
                                    triangle43_6.Left = triangle43_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next
        '*********************************************************************





        If trg1 = 1 Then : For c = 1 To 61 Step 1
            ' This is case one's second edge. With the piece now at exact coordinates, the code
            ' looks for a placed piece exactly 30 pixels to its right on the same Top. That piece
            ' is judged by its "g" edge.
            For d = 1 To 5 Step 2
                triangle2 = "triangle" & c & "_" & d
                For Each ctrl2 In Panel1.Controls
                    If ctrl2.Name = triangle2 Then
                        If ctrl2.Enabled = False Then
                            couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                            couleur_triangle()
                            If triangle43_6.Left + 30 = ctrl2.Left And triangle43_6.Top = ctrl2.Top Then
                                ' A "g" edge is accepted only with couleur 1 or 4. On a mismatch
                                ' the piece is re-enabled before being sent back, which undoes the
                                ' disabling done by the snap above.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                    chiffrage()
                                    ' chiffrage's result for a "g" edge is read from chiffreg.
                                    ' Here it becomes chiffre3g, the neighbor value for the second
                                    ' row.
                                    chiffre3g = chiffreg
                                    trd1 = 1
                                Else


                                    triangle43_6.Top = triangle43_1.Top
                                    triangle43_6.Left = triangle43_1.Left
                                    triangle43_6.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next : Next
        End If

        '*****************************************************************************
        If trg1 = 1 Then : For f = 1 To 61 Step 1
            ' This is the third edge: a placed piece exactly 53 pixels higher in the same column,
            ' judged by its "b" edge. Only couleur 2 or 4 is accepted. A match fills chiffre4b for
            ' the third row, and a mismatch undoes the snap and returns.
            For g = 1 To 5 Step 2
                triangle3 = "triangle" & f & "_" & g
                For Each ctrl3 In Panel1.Controls
                    If ctrl3.Name = triangle3 Then
                        If ctrl3.Enabled = False Then : couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                            couleur_triangle()
                            'en-dessus d'un triangle gris en ligne superieure
                            If triangle43_6.Top - 53 = ctrl3.Top And triangle43_6.Left = ctrl3.Left Then
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                    chiffrage()
                                    chiffre4b = chiffreb
                                    trh1 = 1
                                Else

                                    triangle43_6.Top = triangle43_1.Top
                                    triangle43_6.Left = triangle43_1.Left
                                    triangle43_6.Enabled = True
                                    Exit Sub


                                End If
                            End If
                        End If
                    End If
                Next
            Next : Next
        End If
        ' ******************************************************************************
        For h = 1 To 61 Step 1
            ' This is the overlap check. Pieces with even suffixes (2, 4, 6) are compared by exact
            ' position, and if a placed one already sits where this piece was snapped, the drop is
            ' undone before any window or counter change. This piece's own name fits the pattern
            ' (43, 6), and it is disabled after snapping, so the name exclusion keeps it from
            ' matching itself.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle43_6.Top = ctrl4.Top And triangle43_6.Left = ctrl4.Left And Not (ctrl4.Name = "triangle43_6") Then
                                triangle43_6.Enabled = True
                                triangle43_6.Top = triangle43_1.Top
                                triangle43_6.Left = triangle43_1.Left
                                triangle43_6.Enabled = True


                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next : Next


        ' A new calculseul window is created for each completed case-one drop. Show does not
        ' block, so the fields are filled right after the window appears.
        If trg1 = 1 Then
            Dim cpt As New calculseul

            cpt.Show()

            ' operation selects the sign. For 1 (addition) the neighbor value goes first. For 2
            ' (subtraction) and 4 (division) the larger value goes first. For 3 (multiplication)
            ' the order is random.
            If operation = 1 Then
                cpt.chiffre1.Text = chiffre2d
                cpt.chiffre2.Text = chiffre1g
                cpt.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example for subtraction: with chiffre2d at 7 and chiffre1g fixed at 3, the row
                ' reads 7 - 3. With chiffre2d at 2 it reads 3 - 2. On equal values the piece's own
                ' value is placed first.
                If chiffre2d > chiffre1g Then
                    cpt.chiffre1.Text = chiffre2d
                    cpt.chiffre2.Text = chiffre1g
                Else
                    cpt.chiffre1.Text = chiffre1g
                    cpt.chiffre2.Text = chiffre2d
                End If
                cpt.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Randomize seeds the generator from the timer. Because Rnd returns values from 0
                ' up to but not including 1, Int(2 * Rnd() + 1) is 1 or 2, which gives each
                ' operand order an even chance.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    cpt.chiffre1.Text = chiffre2d
                    cpt.chiffre2.Text = chiffre1g
                Else
                    cpt.chiffre1.Text = chiffre1g
                    cpt.chiffre2.Text = chiffre2d
                End If
                cpt.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    cpt.chiffre1.Text = chiffre2d
                    cpt.chiffre2.Text = chiffre1g
                Else
                    cpt.chiffre1.Text = chiffre1g
                    cpt.chiffre2.Text = chiffre2d
                End If
                cpt.signe1.Text = ":"
            End If

            ' The second row uses the same per-operation ordering rules, pairing the right
            ' neighbor's chiffre3g with chiffre1d. It is filled only when that neighbor was found
            ' and accepted.
            If trd1 = 1 Then
                If operation = 1 Then
                    cpt.chiffre3.Text = chiffre3g
                    cpt.chiffre4.Text = chiffre1d
                    cpt.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        cpt.chiffre3.Text = chiffre3g
                        cpt.chiffre4.Text = chiffre1d
                    Else
                        cpt.chiffre3.Text = chiffre1d
                        cpt.chiffre4.Text = chiffre3g
                    End If
                    cpt.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cpt.chiffre3.Text = chiffre3g
                        cpt.chiffre4.Text = chiffre1d
                    Else
                        cpt.chiffre3.Text = chiffre1d
                        cpt.chiffre4.Text = chiffre3g
                    End If
                    cpt.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        cpt.chiffre3.Text = chiffre3g
                        cpt.chiffre4.Text = chiffre1d
                    Else
                        cpt.chiffre3.Text = chiffre1d
                        cpt.chiffre4.Text = chiffre3g
                    End If
                    cpt.signe2.Text = ":"

                End If
            End If
            ' The third row pairs the above neighbor's chiffre4b with chiffre1h under the same
            ' rules, and only when trh1 was set.
            If trh1 = 1 Then

                If operation = 1 Then
                    cpt.chiffre5.Text = chiffre4b
                    cpt.chiffre6.Text = chiffre1h
                    cpt.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        cpt.chiffre5.Text = chiffre4b
                        cpt.chiffre6.Text = chiffre1h
                    Else
                        cpt.chiffre5.Text = chiffre1h
                        cpt.chiffre6.Text = chiffre4b
                    End If
                    cpt.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cpt.chiffre5.Text = chiffre4b
                        cpt.chiffre6.Text = chiffre1h
                    Else
                        cpt.chiffre5.Text = chiffre1h
                        cpt.chiffre6.Text = chiffre4b
                    End If
                    cpt.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        cpt.chiffre5.Text = chiffre4b
                        cpt.chiffre6.Text = chiffre1h
                    Else
                        cpt.chiffre5.Text = chiffre1h
                        cpt.chiffre6.Text = chiffre4b
                    End If
                    cpt.signe3.Text = ":"

                End If

            End If


            ' A row with no neighbor is blanked with "/" and its answer box is disabled, so only
            ' rows holding a real pair can be answered.
            If trd1 = 0 Then
                cpt.chiffre3.Text = "/"
                cpt.chiffre4.Text = "/"
                cpt.resultat2.Text = "/"
                cpt.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                cpt.chiffre5.Text = "/"
                cpt.chiffre6.Text = "/"
                cpt.resultat3.Text = "/"
                cpt.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are empty, which leaves a single
            ' calculation in the window.
            If trd1 = 0 And trh1 = 0 Then
                cpt.total.Text = "/"
                cpt.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label in use gets nombrechiffre followed by
            ' " x". m3 to m6 are set only for rows that were filled, and m1 and m2 are always set
            ' because the first row exists in this branch.
            If chiffremultiple = 1 Then
                cpt.m1.Text = nombrechiffre & " x"
                cpt.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then : cpt.m3.Text = nombrechiffre & " x" : cpt.m4.Text = nombrechiffre & " x" : End If
                If trh1 = 1 Then : cpt.m5.Text = nombrechiffre & " x" : cpt.m6.Text = nombrechiffre & " x" : End If

            End If ' fin de si chiffremultiple

        End If 'fin de trg1=1 colonne gauche

        ' Case two runs only when case one found no anchor. Here the piece was dropped just to the
        ' left of a placed piece.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle43_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                'àladroite d'un triangle gris déplacé
                                If triangle43_6.Top - ctrl.Top <= 10 And triangle43_6.Top - ctrl.Top >= -10 And triangle43_6.Left - (ctrl.Left - 30) <= 10 And triangle43_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle43_6.Top = ctrl.Top
                                        triangle43_6.Left = ctrl.Left - 30
                                        triangle43_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else


                                        ' As in case one, rejecting the first edge returns without
                                        ' re-enabling the piece and without opening a window.
                                        triangle43_6.Top = triangle43_1.Top
                                        triangle43_6.Left = triangle43_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            '*****************************************************************************************************


            If trg2 = 1 Then : For c = 1 To 61 Step 1
                ' Case two's other side is a placed piece exactly 30 pixels to the left of this
                ' piece on the same Top. It is judged by its "d" edge, accepted with couleur 1 to
                ' 4, and yields chiffre3d for the second row.
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()
                                If triangle43_6.Left - 30 = ctrl2.Left And triangle43_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd2 = 1

                                    Else


                                        triangle43_6.Top = triangle43_1.Top
                                        triangle43_6.Left = triangle43_1.Left
                                        triangle43_6.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next : Next
            End If
            '*********************************************************************************************

            If trg2 = 1 Then : For f = 1 To 61 Step 1
                ' The neighbor above is tested exactly as in case one (53 pixels higher, "b" edge,
                ' couleur 2 or 4) and also fills chiffre4b.
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then : couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                'en-dessus d'un triangle gris en ligne superieure
                                If triangle43_6.Top - 53 = ctrl3.Top And triangle43_6.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh2 = 1
                                    Else

                                        triangle43_6.Top = triangle43_1.Top
                                        triangle43_6.Left = triangle43_1.Left
                                        triangle43_6.Enabled = True
                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If
                    Next
                Next : Next
            End If
            '*****************************************************
            For h = 1 To 61 Step 1
                ' This is the same overlap check as in case one. An occupied snap spot undoes the
                ' drop before the window opens.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_6.Top = ctrl4.Top And triangle43_6.Left = ctrl4.Left And Not (ctrl4.Name = "triangle43_6") Then
                                    triangle43_6.Enabled = True
                                    triangle43_6.Top = triangle43_1.Top
                                    triangle43_6.Left = triangle43_1.Left
                                    triangle43_6.Enabled = True


                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next : Next


            ' Case two's window mirrors case one. The first row pairs the right-hand anchor's
            ' chiffre2g with chiffre1d, the second pairs chiffre3d with chiffre1g, and the third
            ' pairs chiffre4b with chiffre1h, each ordered by operation as before.
            If trg2 = 1 Then
                Dim cpt As New calculseul
                cpt.Show()
                If operation = 1 Then
                    cpt.chiffre1.Text = chiffre2g
                    cpt.chiffre2.Text = chiffre1d
                    cpt.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        cpt.chiffre1.Text = chiffre2g
                        cpt.chiffre2.Text = chiffre1d
                    Else
                        cpt.chiffre1.Text = chiffre1d
                        cpt.chiffre2.Text = chiffre2g
                    End If
                    cpt.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cpt.chiffre1.Text = chiffre2g
                        cpt.chiffre2.Text = chiffre1d
                    Else
                        cpt.chiffre1.Text = chiffre1d
                        cpt.chiffre2.Text = chiffre2g
                    End If
                    cpt.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        cpt.chiffre1.Text = chiffre2g
                        cpt.chiffre2.Text = chiffre1d
                    Else
                        cpt.chiffre1.Text = chiffre1d
                        cpt.chiffre2.Text = chiffre2g
                    End If
                    cpt.signe1.Text = ":"
                End If
                ' The second row exists only when the left neighbor was accepted. Subtraction and
                ' division still put the larger value first.
                If trd2 = 1 Then

                    If operation = 1 Then
                        cpt.chiffre3.Text = chiffre3d
                        cpt.chiffre4.Text = chiffre1g
                        cpt.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cpt.chiffre3.Text = chiffre3d
                            cpt.chiffre4.Text = chiffre1g
                        Else
                            cpt.chiffre3.Text = chiffre1g
                            cpt.chiffre4.Text = chiffre3d
                        End If
                        cpt.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            cpt.chiffre3.Text = chiffre3d
                            cpt.chiffre4.Text = chiffre1g
                        Else
                            cpt.chiffre3.Text = chiffre1g
                            cpt.chiffre4.Text = chiffre3d
                        End If
                        cpt.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            cpt.chiffre3.Text = chiffre3d
                            cpt.chiffre4.Text = chiffre1g
                        Else
                            cpt.chiffre3.Text = chiffre1g
                            cpt.chiffre4.Text = chiffre3d
                        End If
                        cpt.signe2.Text = ":"

                    End If
                End If
                If trh2 = 1 Then

                    If operation = 1 Then
                        cpt.chiffre5.Text = chiffre4b
                        cpt.chiffre6.Text = chiffre1h
                        cpt.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            cpt.chiffre5.Text = chiffre4b
                            cpt.chiffre6.Text = chiffre1h
                        Else
                            cpt.chiffre5.Text = chiffre1h
                            cpt.chiffre6.Text = chiffre4b
                        End If
                        cpt.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            cpt.chiffre5.Text = chiffre4b
                            cpt.chiffre6.Text = chiffre1h
                        Else
                            cpt.chiffre5.Text = chiffre1h
                            cpt.chiffre6.Text = chiffre4b
                        End If
                        cpt.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            cpt.chiffre5.Text = chiffre4b
                            cpt.chiffre6.Text = chiffre1h
                        Else
                            cpt.chiffre5.Text = chiffre1h
                            cpt.chiffre6.Text = chiffre4b
                        End If
                        cpt.signe3.Text = ":"

                    End If

                End If

                ' Rows whose flags stayed at zero are blanked and locked, the same way as in case
                ' one.
                If trd2 = 0 Then
                    cpt.chiffre3.Text = "/"
                    cpt.chiffre4.Text = "/"
                    cpt.resultat2.Text = "/"
                    cpt.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    cpt.chiffre5.Text = "/"
                    cpt.chiffre6.Text = "/"
                    cpt.resultat3.Text = "/"
                    cpt.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    cpt.total.Text = "/"
                    cpt.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule as in case one, keyed on trd2 and
                ' trh2.
                If chiffremultiple = 1 Then
                    cpt.m1.Text = nombrechiffre & " x"
                    cpt.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then : cpt.m3.Text = nombrechiffre & " x" : cpt.m4.Text = nombrechiffre & " x" : End If
                    If trh2 = 1 Then : cpt.m5.Text = nombrechiffre & " x" : cpt.m6.Text = nombrechiffre & " x" : End If
                End If ' fin de si chiffremultiple

            End If 'de if trg2 (colonne gauchefin si triangle2 est gauche)
        End If 'de if trg1  (gauche)

        ' Case three runs when neither side case found an anchor. Here the piece was dropped below
        ' a placed piece in the same column.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle43_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                'au-dessus d'un triangle gris déplacé
                                If triangle43_6.Top - ctrl.Top - 53 <= 10 And triangle43_6.Top - ctrl.Top - 53 >= -10 And triangle43_6.Left - ctrl.Left <= 10 And triangle43_6.Left - ctrl.Left >= -10 Then
                                    ' The anchor above is judged by its "b" edge, accepted with
                                    ' couleur 2 or 4, and its value chiffre2b pairs with chiffre1h
                                    ' in the first row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                        chiffrage()
                                        chiffre2b = chiffreb

                                        triangle43_6.Top = ctrl.Top + 53
                                        triangle43_6.Left = ctrl.Left
                                        triangle43_6.Enabled = False
                                        trg3 = 1
                                    Else

                                        triangle43_6.Top = triangle43_1.Top
                                        triangle43_6.Left = triangle43_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            '*******************************************************************************************************

            If trg3 = 1 Then : For c = 1 To 61 Step 1
                ' Case three's second edge is a placed piece exactly 30 pixels to the left, judged
                ' by its "d" edge with couleur 1 to 4. It fills chiffre3d and sets trd3.
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()
                                If triangle43_6.Left - 30 = ctrl2.Left And triangle43_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd3 = 1

                                    Else


                                        triangle43_6.Top = triangle43_1.Top
                                        triangle43_6.Left = triangle43_1.Left
                                        triangle43_6.Enabled = True
                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If
                    Next
                Next : Next
            End If
            '****************************************************************
            If trg3 = 1 Then : For f = 1 To 61 Step 1
                ' Because the spot above is already the anchor, the third row here comes from a
                ' right-hand neighbor instead. That neighbor sits exactly 30 pixels to the right,
                ' is judged by its "g" edge with couleur 1 or 4, and its value is read from
                ' chiffreg into chiffre4g.
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                couleur_triangle()
                                If triangle43_6.Left + 30 = ctrl3.Left And triangle43_6.Top = ctrl3.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                        chiffrage()
                                        chiffre4g = chiffreg
                                        trh3 = 1

                                    Else


                                        triangle43_6.Top = triangle43_1.Top
                                        triangle43_6.Left = triangle43_1.Left
                                        triangle43_6.Enabled = True
                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If
                    Next
                Next : Next
            End If
            '**************************************************************
            For h = 1 To 61 Step 1
                ' This is the same overlap check as in the other cases, run before any window
                ' opens.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_6.Top = ctrl4.Top And triangle43_6.Left = ctrl4.Left And Not (ctrl4.Name = "triangle43_6") Then
                                    triangle43_6.Enabled = True
                                    triangle43_6.Top = triangle43_1.Top
                                    triangle43_6.Left = triangle43_1.Left
                                    triangle43_6.Enabled = True


                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next : Next


            ' Case three's window pairs chiffre2b with chiffre1h in the first row, chiffre3d with
            ' chiffre1g in the second, and chiffre4g with chiffre1d in the third. The ordering
            ' rules per operation are unchanged.
            If trg3 = 1 Then
                Dim cpt As New calculseul

                cpt.Show()

                If operation = 1 Then
                    cpt.chiffre1.Text = chiffre2b
                    cpt.chiffre2.Text = chiffre1h
                    cpt.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        cpt.chiffre1.Text = chiffre2b
                        cpt.chiffre2.Text = chiffre1h
                    Else
                        cpt.chiffre1.Text = chiffre1h
                        cpt.chiffre2.Text = chiffre2b
                    End If
                    cpt.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cpt.chiffre1.Text = chiffre2b
                        cpt.chiffre2.Text = chiffre1h
                    Else
                        cpt.chiffre1.Text = chiffre1h
                        cpt.chiffre2.Text = chiffre2b
                    End If
                    cpt.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        cpt.chiffre1.Text = chiffre2b
                        cpt.chiffre2.Text = chiffre1h
                    Else
                        cpt.chiffre1.Text = chiffre1h
                        cpt.chiffre2.Text = chiffre2b
                    End If
                    cpt.signe1.Text = ":"
                End If
                If trd3 = 1 Then

                    If operation = 1 Then
                        cpt.chiffre3.Text = chiffre3d
                        cpt.chiffre4.Text = chiffre1g
                        cpt.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cpt.chiffre3.Text = chiffre3d
                            cpt.chiffre4.Text = chiffre1g
                        Else
                            cpt.chiffre3.Text = chiffre1g
                            cpt.chiffre4.Text = chiffre3d
                        End If
                        cpt.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            cpt.chiffre3.Text = chiffre3d
                            cpt.chiffre4.Text = chiffre1g
                        Else
                            cpt.chiffre3.Text = chiffre1g
                            cpt.chiffre4.Text = chiffre3d
                        End If
                        cpt.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            cpt.chiffre3.Text = chiffre3d
                            cpt.chiffre4.Text = chiffre1g
                        Else
                            cpt.chiffre3.Text = chiffre1g
                            cpt.chiffre4.Text = chiffre3d
                        End If
                        cpt.signe2.Text = ":"

                    End If
                End If

                ' The third row here uses the right neighbor's chiffre4g against chiffre1d. For
                ' subtraction and division the larger value again goes first.
                If trh3 = 1 Then

                    If operation = 1 Then
                        cpt.chiffre5.Text = chiffre4g
                        cpt.chiffre6.Text = chiffre1d
                        cpt.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            cpt.chiffre5.Text = chiffre4g
                            cpt.chiffre6.Text = chiffre1d
                        Else
                            cpt.chiffre5.Text = chiffre1d
                            cpt.chiffre6.Text = chiffre4g
                        End If
                        cpt.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            cpt.chiffre5.Text = chiffre4g
                            cpt.chiffre6.Text = chiffre1d
                        Else
                            cpt.chiffre5.Text = chiffre1d
                            cpt.chiffre6.Text = chiffre4g
                        End If
                        cpt.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            cpt.chiffre5.Text = chiffre4g
                            cpt.chiffre6.Text = chiffre1d
                        Else
                            cpt.chiffre5.Text = chiffre1d
                            cpt.chiffre6.Text = chiffre4g
                        End If
                        cpt.signe3.Text = ":"

                    End If

                End If

                ' Rows left without a neighbor in case three are blanked with "/" and their answer
                ' boxes are disabled.
                If trd3 = 0 Then
                    cpt.chiffre3.Text = "/"
                    cpt.chiffre4.Text = "/"
                    cpt.resultat2.Text = "/"
                    cpt.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    cpt.chiffre5.Text = "/"
                    cpt.chiffre6.Text = "/"
                    cpt.resultat3.Text = "/"
                    cpt.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    cpt.total.Text = "/"
                    cpt.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    cpt.m1.Text = nombrechiffre & " x"
                    cpt.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then : cpt.m3.Text = nombrechiffre & " x" : cpt.m4.Text = nombrechiffre & " x" : End If
                    If trh3 = 1 Then : cpt.m5.Text = nombrechiffre & " x" : cpt.m6.Text = nombrechiffre & " x" : End If
                End If ' fin de si chiffremultiple

            End If 'de si 'trg3=1 c'est à dire deux colonnes droites condition est dans la colonne droite


        End If 'de trg1=0 et trg2=0 c'est à dire condition est dans la colonne droite
        '*********************************************************************************
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' When no case found an anchor, the piece goes back to triangle43_1's spot. Drops
            ' rejected earlier have already returned and never reach this point.
            triangle43_6.Top = triangle43_1.Top
            triangle43_6.Left = triangle43_1.Left
        End If
        ' The counter grows only for a drop that docked and passed every later check, because each
        ' rejection returns first. compteur then shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
