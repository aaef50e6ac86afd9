' Handles a mouse release on the piece triangle36_4 in Panel1. A right click swaps it for
' triangle36_5; any other release tries to snap it next to a piece that is already placed, then
' opens a calculseul form of arithmetic exercises built from the numbers on the edges that touch.
' Placement is tried in a fixed order: first to the right of a placed piece, then to its left,
' then below it, and each attempt also collects the numbers of the other two neighbours.
' Form-level fields carry state between the steps: the tr* flags record which edges touch, couleur
' and the chiffre* values are read back after calls to couleur_triangle and chiffrage, and
' operation picks the sign. A piece that fails a colour test or lands on another piece goes back
' to the spot of triangle36_1.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle36_4. Every early exit below happens before any
    ''' form opens or the counter changes, so a drop either completes fully or leaves
    ''' compteurtriangle untouched.
    ''' </summary>
    Private Sub triangle36_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle36_4.MouseUpEvent
        ' A right click swaps this piece for triangle36_5 and puts it at the front. The placement
        ' checks below do not run for triangle36_4.
        If (e.button = 2) Then
            triangle36_4.Visible = False
            triangle36_5.Visible = True
            triangle36_5.BringToFront()
            ' Leaving here also skips the counter at the end, so a swap is never counted as a
            ' placement.
            Exit Sub
        End If
        ' Only a left release (button 1) clears _mouseDown. A button value other than 1 or 2 still
        ' runs the placement checks below, with _mouseDown left as it was.
        If (e.button = 1) Then
            _mouseDown = False
        End If

        ' All nine flags start at 0 on each release, so a result from an earlier drop cannot leak
        ' in. trg1, trg2 and trg3 mark which of the three placements succeeded (right of, left of,
        ' or below a placed piece). The matching trd* and trh* flags mark the second and third
        ' neighbours found for that placement.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own numbers, one per edge suffix. When the exercises are built, chiffre1g
        ' is paired with a neighbour's d number, chiffre1d with a neighbour's g number and
        ' chiffre1h with a neighbour's b number. They are constants for triangle36_4 and are reset
        ' on every release.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1h = 6

        ' First placement. Look for a placed odd-numbered piece (suffix _1, _3 or _5, numbers 1 to
        ' 61) whose slot 30 px to its right, at the same Top, is within 10 px of the drop point. A
        ' placed piece is recognised by Enabled = False. triangle36_4 has an even suffix, so it
        ' can never match itself in this scan.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Names are built as "triangle" & number & "_" & suffix, so a = 12 and b = 3 give
                ' triangle12_3.
                triangle = "triangle" & a & "_" & b
                ' Every control in Panel1 is compared with the one built name, so each name costs
                ' a full pass over the panel. A name with no control behind it finds nothing and
                ' the loops simply move on.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Snapping is allowed only while the piece's Top is above socle1.Top minus
                        ' the height of triangle1_1. A drop lower than that matches nothing in any
                        ' of the three placements, and the final step sends the piece back to
                        ' triangle36_1's position.
                        If ctrl.Enabled = False And triangle36_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 strips the eight letters of "triangle", so
                            ' triangle12_3 gives couleur1 = "coul12_3d". The length 12 only has to
                            ' reach the end of the name. couleur_triangle is then called with this
                            ' name in couleur1, and the test below reads its outcome from couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' The gap between the drop point and the slot must lie between -10 and
                            ' 10 px on both axes. Example: a neighbour at Left 200, Top 100 gives
                            ' a slot at Left 230. A drop at Left 236, Top 95 gives gaps of 6 and
                            ' -5, so it matches and snaps to exactly 230, 100.
                            If triangle36_4.Top - ctrl.Top <= 10 And triangle36_4.Top - ctrl.Top >= -10 And triangle36_4.Left - (ctrl.Left + 30) <= 10 And triangle36_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' The neighbour's d edge is accepted only for couleur 3 or 4. Any
                                ' other value rejects the drop outright, and the left and below
                                ' placements are not tried.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is called with the same edge name in chiffre, and
                                    ' its number is read from chiffred. It becomes the first
                                    ' operand of row 1, facing this piece's chiffre1g.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping sets exact coordinates. The neighbour scans that
                                    ' follow depend on this because they compare positions with =
                                    ' instead of the 10 px tolerance.
                                    triangle36_4.Top = ctrl.Top
                                    triangle36_4.Left = ctrl.Left + 30
                                    ' Disabling the piece gives it the same Enabled = False mark
                                    ' this code uses to recognise placed pieces.
                                    triangle36_4.Enabled = False
                                    ' The scan is not stopped after a match, so the remaining
                                    ' names are still checked against the new, snapped position.
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece returns to triangle36_1's
                                    ' position and the handler stops, so no form opens and the
                                    ' counter stays as it was.
                                    triangle36_4.Top = triangle36_1.Top
                                    triangle36_4.Left = triangle36_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second neighbour for the first placement. A placed odd-numbered piece exactly 30 px to
        ' the right, at the same Top, meets this piece's d edge with its g edge, which must have
        ' couleur 1 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Same name building as above, this time with suffix g, for
                                ' example "coul12_3g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Exact equality here: only a piece sitting precisely one 30 px
                                ' step to the right, at the same Top, counts as this neighbour.
                                If triangle36_4.Left + 30 = ctrl2.Left And triangle36_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' Becomes the first operand of row 2, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the snap. The piece goes back to
                                        ' triangle36_1's position and is enabled again, so it is
                                        ' no longer treated as placed. trg1 stays 1, but the
                                        ' handler exits before that flag is used.
                                        triangle36_4.Top = triangle36_1.Top
                                        triangle36_4.Left = triangle36_1.Left
                                        triangle36_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third neighbour for the first placement. A placed odd-numbered piece exactly 53 px
        ' higher, at the same Left, meets this piece's h edge with its b edge, which must have
        ' couleur 2 or 4. Throughout this handler, 30 and 53 are the horizontal and vertical steps
        ' between neighbouring slots.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' The upper neighbour must sit exactly 53 px above with an
                                ' identical Left.
                                If triangle36_4.Top - 53 = ctrl3.Top And triangle36_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        ' Row 3 operand, paired with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Same undo as for the right-hand neighbour: the piece
                                        ' returns to triangle36_1's spot, is re-enabled, and the
                                        ' handler stops.
                                        triangle36_4.Top = triangle36_1.Top
                                        triangle36_4.Left = triangle36_1.Left
                                        triangle36_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Collision check. If a placed even-numbered piece (_2, _4 or _6) already sits at exactly
        ' the same spot, the drop is undone. triangle36_4 falls in this range and is already
        ' disabled after a snap, so the name test stops it from colliding with itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle36_4.Top = ctrl4.Top And triangle36_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle36_4" Then
                                ' Undo of a colliding snap: re-enable, move back to triangle36_1's
                                ' position, and stop before any form opens or the counter changes.
                                triangle36_4.Enabled = True
                                triangle36_4.Top = triangle36_1.Top
                                triangle36_4.Left = triangle36_1.Left
                                triangle36_4.Enabled = True
                                Exit Sub
                            Else
                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then
            ' One exercise form is opened per successful placement. Row 1 always exists once trg1
            ' = 1, while rows 2 and 3 depend on trd1 and trh1.
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' Each time a form opens, Timer2 is started and valide.Text is set to "1".
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign. A value outside 1 to 4 leaves row 1's operands and sign
            ' unset here.
            If operation = 1 Then '/////////////////////////////////////addition/////////////////////
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            Else
                If operation = 2 Then '////////////////////////////////////////soustraction///////////
                    ' Subtraction puts the larger number first, so the difference shown is never
                    ' negative. Example: chiffre2d = 4 and chiffre1g = 6 make 4 > 6 false, so row
                    ' 1 reads 6 - 4. With equal numbers the Else branch runs, which shows the same
                    ' pair either way.
                    If chiffre2d > chiffre1g Then
                        calcul1.chiffre1.Text = chiffre2d
                        calcul1.chiffre2.Text = chiffre1g
                    Else
                        calcul1.chiffre1.Text = chiffre1g
                        calcul1.chiffre2.Text = chiffre2d
                    End If
                    calcul1.signe1.Text = "-"
                Else
                    If operation = 3 Then '///////////////////////////////multiplication///////////////////
                        ' Randomize reseeds from the system timer before each toss.
                        Randomize()
                        ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int
                        ' gives 1 or 2. This is a coin toss for which operand comes first; the
                        ' product is the same either way.
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul1.chiffre1.Text = chiffre2d
                            calcul1.chiffre2.Text = chiffre1g
                        Else
                            calcul1.chiffre1.Text = chiffre1g
                            calcul1.chiffre2.Text = chiffre2d
                        End If
                        calcul1.signe1.Text = "x"
                    Else
                        If operation = 4 Then '//////////////////////////////////////division///////////////////
                            ' Division orders its operands like subtraction, larger first. For
                            ' example, chiffre2d = 3 and chiffre1g = 6 show 6 : 3.
                            If chiffre2d > chiffre1g Then
                                calcul1.chiffre1.Text = chiffre2d
                                calcul1.chiffre2.Text = chiffre1g
                            Else
                                calcul1.chiffre1.Text = chiffre1g
                                calcul1.chiffre2.Text = chiffre2d
                            End If
                            calcul1.signe1.Text = ":"
                        Else
                        End If
                    End If
                End If
            End If

            ' Row 2 pairs the right-hand neighbour's g number with this piece's d number, using
            ' the same ordering rules per operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then '/////////////////////////////////////addition/////////////////////
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                Else
                    If operation = 2 Then '////////////////////////////////////////soustraction///////////
                        If chiffre3g > chiffre1d Then
                            calcul1.chiffre3.Text = chiffre3g
                            calcul1.chiffre4.Text = chiffre1d
                        Else
                            calcul1.chiffre3.Text = chiffre1d
                            calcul1.chiffre4.Text = chiffre3g
                        End If
                        calcul1.signe2.Text = "-"
                    Else
                        If operation = 3 Then '///////////////////////////////multiplication///////////////////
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
                        Else
                            If operation = 4 Then '//////////////////////////////////////division///////////////////
                                If chiffre3g > chiffre1d Then
                                    calcul1.chiffre3.Text = chiffre3g
                                    calcul1.chiffre4.Text = chiffre1d
                                Else
                                    calcul1.chiffre3.Text = chiffre1d
                                    calcul1.chiffre4.Text = chiffre3g
                                End If
                                calcul1.signe2.Text = ":"
                            Else
                            End If

                        End If
                    End If
                End If
            End If
            ' Row 3 pairs the upper neighbour's b number with this piece's h number.
            If trh1 = 1 Then
                If operation = 1 Then '/////////////////////////////////////addition/////////////////////
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"
                Else
                    If operation = 2 Then '////////////////////////////////////////soustraction///////////
                        If chiffre4b > chiffre1h Then
                            calcul1.chiffre5.Text = chiffre4b
                            calcul1.chiffre6.Text = chiffre1h
                        Else
                            calcul1.chiffre5.Text = chiffre1h
                            calcul1.chiffre6.Text = chiffre4b
                        End If
                        calcul1.signe3.Text = "-"
                    Else
                        If operation = 3 Then '///////////////////////////////multiplication///////////////////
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
                        Else
                            If operation = 4 Then '//////////////////////////////////////division///////////////////
                                If chiffre4b > chiffre1h Then
                                    calcul1.chiffre5.Text = chiffre4b
                                    calcul1.chiffre6.Text = chiffre1h
                                Else
                                    calcul1.chiffre5.Text = chiffre1h
                                    calcul1.chiffre6.Text = chiffre4b
                                End If
                                calcul1.signe3.Text = ":"
                            Else
                            End If
                        End If
                    End If
                End If
            End If

            ' A row without a neighbour is shown as "/" and its answer box is disabled, so input
            ' stays open only in rows that hold a real pair.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            ' Same treatment for a missing upper neighbour.
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' With neither extra neighbour, the total box is disabled as well, leaving row 1 as
            ' the only exercise.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
            ' followed by " x". Labels of rows without a neighbour are left untouched.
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


        ' Second placement, tried only when the first found nothing. The slot is 30 px to the left
        ' of a placed odd-numbered piece, whose g edge (couleur 1 or 4) meets this piece's d edge.
        ' Example: a neighbour at Left 200, Top 100 gives a slot at Left 170. A drop at Left 163
        ' gives 163 - 170 = -7, inside the tolerance.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle36_4.Top < socle1.Top - triangle1_1.Height Then
                                ' Suffix g here, because the neighbour's left edge faces this
                                ' piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle36_4.Top - ctrl.Top <= 10 And triangle36_4.Top - ctrl.Top >= -10 And triangle36_4.Left - (ctrl.Left - 30) <= 10 And triangle36_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' Row 1 operand for this placement, paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle36_4.Top = ctrl.Top
                                        triangle36_4.Left = ctrl.Left - 30
                                        triangle36_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this left-of placement.
                                        ' Unlike the tr* flags, it is not cleared at the start of
                                        ' the handler.
                                        gauche = 1
                                    Else
                                        triangle36_4.Top = triangle36_1.Top
                                        triangle36_4.Left = triangle36_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left-hand neighbour for the second placement: a placed piece exactly 30 px further
            ' left at the same Top, whose d edge (couleur 3 or 4) meets this piece's g edge. Its
            ' number goes into chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle36_4.Left - 30 = ctrl2.Left And triangle36_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle36_4.Top = triangle36_1.Top
                                            triangle36_4.Left = triangle36_1.Left
                                            triangle36_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Upper neighbour for the second placement, checked as in the first: 53 px up, same
            ' Left, b edge with couleur 2 or 4, number into chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle36_4.Top - 53 = ctrl3.Top And triangle36_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle36_4.Top = triangle36_1.Top
                                            triangle36_4.Left = triangle36_1.Left
                                            triangle36_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same collision check as for the first placement, now against the left-of snap
            ' position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_4.Top = ctrl4.Top And triangle36_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle36_4" Then
                                    triangle36_4.Enabled = True
                                    triangle36_4.Top = triangle36_1.Top
                                    triangle36_4.Left = triangle36_1.Left
                                    triangle36_4.Enabled = True
                                    Exit Sub
                                Else
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Exercise form for the second placement. Its rows pair chiffre2g with chiffre1d,
            ' chiffre3d with chiffre1g, and chiffre4b with chiffre1h, each following the operation
            ' rules of the first form.
            If trg2 = 1 Then
                Dim Calcul2 As New calculseul
                Calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then '/////////////////////////////////////addition/////////////////////
                    Calcul2.chiffre1.Text = chiffre2g
                    Calcul2.chiffre2.Text = chiffre1d
                    Calcul2.signe1.Text = "+"
                Else
                    If operation = 2 Then '////////////////////////////////////////soustraction///////////
                        ' Example: chiffre2g = 5 and chiffre1d = 3 show 5 - 3. With chiffre2g = 2,
                        ' the row shows 3 - 2.
                        If chiffre2g > chiffre1d Then
                            Calcul2.chiffre1.Text = chiffre2g
                            Calcul2.chiffre2.Text = chiffre1d
                        Else
                            Calcul2.chiffre1.Text = chiffre1d
                            Calcul2.chiffre2.Text = chiffre2g
                        End If
                        Calcul2.signe1.Text = "-"
                    Else
                        If operation = 3 Then '///////////////////////////////multiplication///////////////////
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                Calcul2.chiffre1.Text = chiffre2g
                                Calcul2.chiffre2.Text = chiffre1d
                            Else
                                Calcul2.chiffre1.Text = chiffre1d
                                Calcul2.chiffre2.Text = chiffre2g
                            End If
                            Calcul2.signe1.Text = "x"
                        Else
                            If operation = 4 Then '//////////////////////////////////////division///////////////////
                                If chiffre2g > chiffre1d Then
                                    Calcul2.chiffre1.Text = chiffre2g
                                    Calcul2.chiffre2.Text = chiffre1d
                                Else
                                    Calcul2.chiffre1.Text = chiffre1d
                                    Calcul2.chiffre2.Text = chiffre2g
                                End If
                                Calcul2.signe1.Text = ":"
                            Else
                            End If
                        End If
                    End If
                End If

                ' Row 2 here uses the left-hand neighbour's d number against this piece's g
                ' number.
                If trd2 = 1 Then
                    If operation = 1 Then '/////////////////////////////////////addition/////////////////////
                        Calcul2.chiffre3.Text = chiffre3d
                        Calcul2.chiffre4.Text = chiffre1g
                        Calcul2.signe2.Text = "+"
                    Else
                        If operation = 2 Then '////////////////////////////////////////soustraction///////////
                            If chiffre3d > chiffre1g Then
                                Calcul2.chiffre3.Text = chiffre3d
                                Calcul2.chiffre4.Text = chiffre1g
                            Else
                                Calcul2.chiffre3.Text = chiffre1g
                                Calcul2.chiffre4.Text = chiffre3d
                            End If
                            Calcul2.signe2.Text = "-"
                        Else
                            If operation = 3 Then '///////////////////////////////multiplication///////////////////
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    Calcul2.chiffre3.Text = chiffre3d
                                    Calcul2.chiffre4.Text = chiffre1g
                                Else
                                    Calcul2.chiffre3.Text = chiffre1g
                                    Calcul2.chiffre4.Text = chiffre3d
                                End If
                                Calcul2.signe2.Text = "x"
                            Else
                                If operation = 4 Then '//////////////////////////////////////division///////////////////
                                    If chiffre3d > chiffre1g Then
                                        Calcul2.chiffre3.Text = chiffre3d
                                        Calcul2.chiffre4.Text = chiffre1g
                                    Else
                                        Calcul2.chiffre3.Text = chiffre1g
                                        Calcul2.chiffre4.Text = chiffre3d
                                    End If
                                    Calcul2.signe2.Text = ":"
                                Else
                                End If

                            End If
                        End If
                    End If
                End If
                ' Row 3 uses the upper neighbour's b number against this piece's h number, exactly
                ' as in the first form.
                If trh2 = 1 Then
                    If operation = 1 Then '/////////////////////////////////////addition/////////////////////
                        Calcul2.chiffre5.Text = chiffre4b
                        Calcul2.chiffre6.Text = chiffre1h
                        Calcul2.signe3.Text = "+"
                    Else
                        If operation = 2 Then '////////////////////////////////////////soustraction///////////
                            If chiffre4b > chiffre1h Then
                                Calcul2.chiffre5.Text = chiffre4b
                                Calcul2.chiffre6.Text = chiffre1h
                            Else
                                Calcul2.chiffre5.Text = chiffre1h
                                Calcul2.chiffre6.Text = chiffre4b
                            End If
                            Calcul2.signe3.Text = "-"
                        Else
                            If operation = 3 Then '///////////////////////////////multiplication///////////////////
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    Calcul2.chiffre5.Text = chiffre4b
                                    Calcul2.chiffre6.Text = chiffre1h
                                Else
                                    Calcul2.chiffre5.Text = chiffre1h
                                    Calcul2.chiffre6.Text = chiffre4b
                                End If
                                Calcul2.signe3.Text = "x"
                            Else
                                If operation = 4 Then '//////////////////////////////////////division///////////////////
                                    If chiffre4b > chiffre1h Then
                                        Calcul2.chiffre5.Text = chiffre4b
                                        Calcul2.chiffre6.Text = chiffre1h
                                    Else
                                        Calcul2.chiffre5.Text = chiffre1h
                                        Calcul2.chiffre6.Text = chiffre4b
                                    End If
                                    Calcul2.signe3.Text = ":"
                                Else
                                End If
                            End If
                        End If
                    End If
                End If
                ' Missing neighbours are filled with "/" the same way as in the first form.
                If trd2 = 0 Then
                    Calcul2.chiffre3.Text = "/"
                    Calcul2.chiffre4.Text = "/"
                    Calcul2.resultat2.Text = "/"
                    Calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    Calcul2.chiffre5.Text = "/"
                    Calcul2.chiffre6.Text = "/"
                    Calcul2.resultat3.Text = "/"
                    Calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    Calcul2.total.Text = "/"
                    Calcul2.total.Enabled = False
                End If
                ' Same m-label rule as in the first form, tied to trd2 and trh2.
                If chiffremultiple = 1 Then
                    Calcul2.m1.Text = nombrechiffre & " x"
                    Calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        Calcul2.m3.Text = nombrechiffre & " x"
                        Calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        Calcul2.m5.Text = nombrechiffre & " x"
                        Calcul2.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' Third placement, tried only when neither side placement matched. The slot is 53 px below
        ' a placed odd-numbered piece at the same Left, whose b edge (couleur 2 or 4) meets this
        ' piece's h edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle36_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Example: a neighbour at Top 100, Left 200 and a drop at Top 160,
                                ' Left 195 give 160 - 100 - 53 = 7 and 195 - 200 = -5. Both are
                                ' within 10, so the piece snaps to Top 153, Left 200.
                                If triangle36_4.Top - ctrl.Top - 53 <= 10 And triangle36_4.Top - ctrl.Top - 53 >= -10 And triangle36_4.Left - ctrl.Left <= 10 And triangle36_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        ' Row 1 operand for the below placement, paired with
                                        ' chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle36_4.Top = ctrl.Top + 53
                                        triangle36_4.Left = ctrl.Left
                                        triangle36_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle36_4.Top = triangle36_1.Top
                                        triangle36_4.Left = triangle36_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour of the below placement: 30 px left at the same Top, d edge with
            ' couleur 3 or 4, number into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle36_4.Left - 30 = ctrl2.Left And triangle36_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle36_4.Top = triangle36_1.Top
                                            triangle36_4.Left = triangle36_1.Left
                                            triangle36_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right neighbour of the below placement: 30 px right at the same Top, g edge with
            ' couleur 1 or 4. Its flag is trh3 and its number is chiffre4g, so row 3 of this form
            ' holds a side neighbour, not an upper one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle36_4.Left + 30 = ctrl3.Left And triangle36_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle36_4.Top = triangle36_1.Top
                                            triangle36_4.Left = triangle36_1.Left
                                            triangle36_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Collision check against the below snap position, with the same undo as before.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_4.Top = ctrl4.Top And triangle36_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle36_4" Then
                                    triangle36_4.Enabled = True
                                    triangle36_4.Top = triangle36_1.Top
                                    triangle36_4.Left = triangle36_1.Left
                                    triangle36_4.Enabled = True
                                    Exit Sub
                                Else
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Exercise form for the third placement. Its rows pair chiffre2b with chiffre1h,
            ' chiffre3d with chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim Calcul3 As New calculseul
                Calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then '/////////////////////////////////////addition/////////////////////
                    Calcul3.chiffre1.Text = chiffre2b
                    Calcul3.chiffre2.Text = chiffre1h
                    Calcul3.signe1.Text = "+"
                Else
                    If operation = 2 Then '////////////////////////////////////////soustraction///////////
                        ' Example: chiffre2b = 2 and chiffre1h = 6 make the condition false, so
                        ' row 1 reads 6 - 2.
                        If chiffre2b > chiffre1h Then
                            Calcul3.chiffre1.Text = chiffre2b
                            Calcul3.chiffre2.Text = chiffre1h
                        Else
                            Calcul3.chiffre1.Text = chiffre1h
                            Calcul3.chiffre2.Text = chiffre2b
                        End If
                        Calcul3.signe1.Text = "-"
                    Else
                        If operation = 3 Then '///////////////////////////////multiplication///////////////////
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                Calcul3.chiffre1.Text = chiffre2b
                                Calcul3.chiffre2.Text = chiffre1h
                            Else
                                Calcul3.chiffre1.Text = chiffre1h
                                Calcul3.chiffre2.Text = chiffre2b
                            End If
                            Calcul3.signe1.Text = "x"
                        Else
                            If operation = 4 Then '//////////////////////////////////////division///////////////////
                                If chiffre2b > chiffre1h Then
                                    Calcul3.chiffre1.Text = chiffre2b
                                    Calcul3.chiffre2.Text = chiffre1h
                                Else
                                    Calcul3.chiffre1.Text = chiffre1h
                                    Calcul3.chiffre2.Text = chiffre2b
                                End If
                                Calcul3.signe1.Text = ":"
                            Else
                            End If
                        End If
                    End If
                End If

                ' Row 2 uses the left neighbour's d number against this piece's g number.
                If trd3 = 1 Then
                    If operation = 1 Then '/////////////////////////////////////addition/////////////////////
                        Calcul3.chiffre3.Text = chiffre3d
                        Calcul3.chiffre4.Text = chiffre1g
                        Calcul3.signe2.Text = "+"
                    Else
                        If operation = 2 Then '////////////////////////////////////////soustraction///////////
                            If chiffre3d > chiffre1g Then
                                Calcul3.chiffre3.Text = chiffre3d
                                Calcul3.chiffre4.Text = chiffre1g
                            Else
                                Calcul3.chiffre3.Text = chiffre1g
                                Calcul3.chiffre4.Text = chiffre3d
                            End If
                            Calcul3.signe2.Text = "-"
                        Else
                            If operation = 3 Then '///////////////////////////////multiplication///////////////////
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    Calcul3.chiffre3.Text = chiffre3d
                                    Calcul3.chiffre4.Text = chiffre1g
                                Else
                                    Calcul3.chiffre3.Text = chiffre1g
                                    Calcul3.chiffre4.Text = chiffre3d
                                End If
                                Calcul3.signe2.Text = "x"
                            Else
                                If operation = 4 Then '//////////////////////////////////////division///////////////////
                                    If chiffre3d > chiffre1g Then
                                        Calcul3.chiffre3.Text = chiffre3d
                                        Calcul3.chiffre4.Text = chiffre1g
                                    Else
                                        Calcul3.chiffre3.Text = chiffre1g
                                        Calcul3.chiffre4.Text = chiffre3d
                                    End If
                                    Calcul3.signe2.Text = ":"
                                Else
                                End If

                            End If
                        End If
                    End If
                End If
                ' Row 3 here uses the right-hand neighbour's g number against this piece's d
                ' number.
                If trh3 = 1 Then
                    If operation = 1 Then '/////////////////////////////////////addition/////////////////////
                        Calcul3.chiffre5.Text = chiffre4g
                        Calcul3.chiffre6.Text = chiffre1d
                        Calcul3.signe3.Text = "+"
                    Else
                        If operation = 2 Then '////////////////////////////////////////soustraction///////////
                            If chiffre4g > chiffre1d Then
                                Calcul3.chiffre5.Text = chiffre4g
                                Calcul3.chiffre6.Text = chiffre1d
                            Else
                                Calcul3.chiffre5.Text = chiffre1d
                                Calcul3.chiffre6.Text = chiffre4g
                            End If
                            Calcul3.signe3.Text = "-"
                        Else
                            If operation = 3 Then '///////////////////////////////multiplication///////////////////
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    Calcul3.chiffre5.Text = chiffre4g
                                    Calcul3.chiffre6.Text = chiffre1d
                                Else
                                    Calcul3.chiffre5.Text = chiffre1d
                                    Calcul3.chiffre6.Text = chiffre4g
                                End If
                                Calcul3.signe3.Text = "x"
                            Else
                                If operation = 4 Then '//////////////////////////////////////division///////////////////
                                    If chiffre4g > chiffre1d Then
                                        Calcul3.chiffre5.Text = chiffre4g
                                        Calcul3.chiffre6.Text = chiffre1d
                                    Else
                                        Calcul3.chiffre5.Text = chiffre1d
                                        Calcul3.chiffre6.Text = chiffre4g
                                    End If
                                    Calcul3.signe3.Text = ":"
                                Else
                                End If
                            End If
                        End If
                    End If
                End If
                ' Missing side neighbours are shown as "/" with their answer boxes disabled.
                If trd3 = 0 Then
                    Calcul3.chiffre3.Text = "/"
                    Calcul3.chiffre4.Text = "/"
                    Calcul3.resultat2.Text = "/"
                    Calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    Calcul3.chiffre5.Text = "/"
                    Calcul3.chiffre6.Text = "/"
                    Calcul3.resultat3.Text = "/"
                    Calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    Calcul3.total.Text = "/"
                    Calcul3.total.Enabled = False
                End If

                ' The m labels follow the same rule, tied to trd3 and trh3.
                If chiffremultiple = 1 Then
                    Calcul3.m1.Text = nombrechiffre & " x"
                    Calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        Calcul3.m3.Text = nombrechiffre & " x"
                        Calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        Calcul3.m5.Text = nombrechiffre & " x"
                        Calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' This point is reached only when no earlier step exited. With no placement found, the
        ' piece returns to triangle36_1's position; nothing on this path disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle36_4.Top = triangle36_1.Top
            triangle36_4.Left = triangle36_1.Left
        End If
        ' Each successful placement adds one to compteurtriangle, which is shown in compteur. The
        ' three flags cannot all be set together, because the second and third placements run only
        ' while the earlier flags are 0, so the count rises by at most one per release.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
