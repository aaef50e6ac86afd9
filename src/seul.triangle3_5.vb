' Handles the release of the draggable piece triangle3_5 on Panel1. A right-button release swaps
' it for triangle3_6. Otherwise it tries to snap the piece beside an already placed (disabled)
' triangle whose facing side has a matching colour code. Three placements are tried in order
' (anchor to the left, anchor to the right, anchor below), each only if the earlier ones found
' nothing; each then looks for exact neighbours on the other sides and rejects overlap with
' another disabled odd-numbered triangle. Colour and number lookups share the fields
' couleur1/couleur and chiffre with couleur_triangle and chiffrage, so each key must be set just
' before its call. A snap opens a calculseul form with one arithmetic row per touching side and
' raises the placement counter; a rejection moves the piece onto triangle3_2's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' e.button 2 is the right button, as the inline note says. Any value other than 2 falls
    ''' through to the placement logic, whether or not it is 1.
    ''' </summary>
    Private Sub triangle3_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle3_5.MouseUpEvent
        ' After the swap the rest of the handler does not run for triangle3_5.
        If e.button = 2 Then 'clique droit
            ' Visibility is swapped between two controls that share the panel. BringToFront puts
            ' triangle3_6 above any overlapping control.
            triangle3_5.Visible = False
            triangle3_6.Visible = True
            triangle3_6.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only the left button clears _mouseDown. The snapping logic below still runs for any
            ' other non-right button value.
            _mouseDown = False
        End If
        ' The nine flags are read after the scans to choose which form rows to fill and whether
        ' the counter rises. They must start at 0 on every release, or a previous drop's result
        ' would leak into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own side numbers. chiffre1g is paired with a neighbour on the
        ' left, chiffre1d with one on the right, and chiffre1b with one below, in every form row
        ' built further down.
        chiffre1g = 6
        chiffre1d = 1
        chiffre1b = 7
        ' Candidate anchors are the controls named triangleN_2, triangleN_4 and triangleN_6 for N
        ' from 1 to 61, which is 183 names. The whole Panel1 control collection is walked once per
        ' name.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled controls are treated as placed pieces; this handler itself
                        ' disables triangle3_5 when it snaps. The Top test keeps only anchors
                        ' whose top lies above socle1's top by more than triangle1_1's height. For
                        ' example, with socle1.Top 400 and a height of 50, only anchors with Top
                        ' below 350 count.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8 letters of "triangle" and keeps the
                            ' rest. For example, "triangle12_4" gives "coul12_4d", the key for
                            ' that piece's d side, which couleur_triangle turns into couleur.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The drop counts when the piece lies within 10 px, on both axes, of
                            ' the spot 30 px right of the anchor. Example: anchor at Left 100, Top
                            ' 200 and drop at Left 137, Top 195 gives 137-130=7 and 195-200=-5,
                            ' both inside the window, so it matches.
                            If (triangle3_5.Top - ctrl.Top <= 10 And triangle3_5.Top - ctrl.Top >= -10 And triangle3_5.Left - (ctrl.Left + 30) <= 10 And triangle3_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' A d side accepts colour codes 2 and 4. Code 4 is accepted on the
                                ' d, g and h sides throughout this handler.
                                If couleur = 2 Or couleur = 4 Then
                                    ' The same key that chose the colour is passed to chiffrage.
                                    ' The code reads chiffred right after the call, matching the
                                    ' key's final letter d.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps exactly to the anchor's Top and to Left+30.
                                    ' The next scans test neighbours by exact equality, so they
                                    ' depend on this rounding. The loops keep running, so a later
                                    ' anchor is tested against the snapped position.
                                    triangle3_5.Top = ctrl.Top
                                    triangle3_5.Left = ctrl.Left + 30
                                    triangle3_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour on any anchor within range rejects the drop
                                    ' and ends the handler at once. No counter change or form
                                    ' follows.
                                    triangle3_5.Top = triangle3_2.Top
                                    triangle3_5.Left = triangle3_2.Left
                                    Exit Sub 'quitte les boucles
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece snapped, this scan looks for a placed piece exactly 30 px to its right.
        ' Its g side faces this piece's right side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor scan, neighbour scans apply no socle1 height
                            ' limit; only the disabled state matters.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Example: piece snapped at Left 130, Top 200; only a disabled
                                ' candidate at exactly Left 160, Top 200 is examined.
                                If (triangle3_5.Left + 30) = ctrl2.Left And triangle3_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 turns on the second row of the form, pairing
                                        ' chiffre3g with this piece's chiffre1d.
                                        trd1 = 1
                                    Else
                                        ' The piece was disabled when it snapped, so it is
                                        ' re-enabled here as well as moved back, or it would stay
                                        ' locked at triangle3_2's position.
                                        triangle3_5.Top = triangle3_2.Top
                                        triangle3_5.Left = triangle3_2.Left
                                        triangle3_5.Enabled = True
                                        Exit Sub 'quitte les boucles
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This scan looks for a placed piece directly below, at the same Left and 53 px lower. Its
        ' h side is tested against codes 3 and 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' Example: piece at Left 130, Top 200 matches only a candidate at
                                ' Left 130, Top 253.
                                If (triangle3_5.Top + 53) = ctrl3.Top And triangle3_5.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre4h feeds the third form row, paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle3_5.Top = triangle3_2.Top
                                        triangle3_5.Left = triangle3_2.Left
                                        triangle3_5.Enabled = True
                                        Exit Sub 'quitte les boucles
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This overlap check runs whether or not a snap happened. It walks the odd-numbered names
        ' triangleN_1, _3 and _5, and sends the piece back if another disabled one sits at exactly
        ' the same Top and Left.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle3_5 itself, which is disabled after a
                            ' snap and always shares its own position.
                            If triangle3_5.Top = ctrl4.Top And triangle3_5.Left = ctrl4.Left And ctrl4.Name <> "triangle3_5" Then
                                triangle3_5.Enabled = True
                                triangle3_5.Top = triangle3_2.Top
                                triangle3_5.Left = triangle3_2.Left
                                triangle3_5.Enabled = True
                                Exit Sub 'quitte les boucles
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' Each successful left-anchor drop opens a new calculseul form. It is shown first and
            ' its labels are filled afterwards. Timer2 and valide are set on every snap path
            ' alike.
            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign: 1 +, 2 -, 3 x, 4 :. For any other value, no operand or
            ' sign text is written for this row.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction and division put the larger value first by the > comparison.
                ' Example: chiffre2d 3 against chiffre1g 6 shows 6 - 3, so the result is not
                ' negative.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0,1), so 2*Rnd()+1 lies in [1,3) and Int gives 1 or 2.
                ' That chooses the operand order for multiplication at random.
                mul = Int((2) * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' The second row appears only when a right-hand neighbour with a matching colour was
            ' found. It pairs that neighbour's g number with this piece's right side.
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
                    mul = Int((2) * Rnd() + 1)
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
            ' The third row pairs the lower neighbour's h number with this piece's bottom number.
            ' The same ordering rules as above apply.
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
                    mul = Int((2) * Rnd() + 1)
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
            ' Rows without a neighbour show "/" in both operands and the result. The result
            ' control is disabled so it cannot be filled in.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' The total is disabled only when both extra rows are missing, that is, when the form
            ' holds a single calculation.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            Else

            End If
            ' When chiffremultiple is 1, each active row's operand labels are prefixed with
            ' nombrechiffre and " x". For example, nombrechiffre 10 shows "10 x" beside both
            ' operands.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The second placement is tried only when no left anchor matched. Here the anchor is to
        ' the right of the dropped piece and its g side must face this piece's right side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The target spot is 30 px left of the anchor. Example: anchor at
                                ' Left 200, Top 100 and drop at Left 165, Top 108 gives 165-170=-5
                                ' and 108-100=8, so it matches and snaps to Left 170, Top 100.
                                If (triangle3_5.Top - ctrl.Top <= 10 And triangle3_5.Top - ctrl.Top >= -10 And triangle3_5.Left - (ctrl.Left - 30) <= 10 And triangle3_5.Left - (ctrl.Left - 30) >= -10) Then
                                    ' A g side accepts codes 1 and 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle3_5.Top = ctrl.Top
                                        triangle3_5.Left = ctrl.Left - 30
                                        triangle3_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' As in the first placement, a colour mismatch on any
                                        ' anchor in range ends the handler with the piece moved
                                        ' back.
                                        triangle3_5.Top = triangle3_2.Top
                                        triangle3_5.Left = triangle3_2.Left
                                        Exit Sub 'quitte les boucles
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a right-anchor snap, this scan looks for a placed piece exactly 30 px to the
            ' left. Its d side faces this piece's left side and must be 2 or 4.
            If (trg2 = 1) Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle3_5.Left - 30) = ctrl2.Left And triangle3_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' chiffre3d feeds the second form row, paired with
                                            ' this piece's chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle3_5.Top = triangle3_2.Top
                                            triangle3_5.Left = triangle3_2.Left
                                            triangle3_5.Enabled = True
                                            Exit Sub 'quitte les boucles
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-neighbour test is the same as in the first placement: same Left, Top 53 px
            ' lower, h side code 3 or 4.
            If (trg2 = 1) Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If (triangle3_5.Top + 53) = ctrl3.Top And triangle3_5.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle3_5.Top = triangle3_2.Top
                                            triangle3_5.Left = triangle3_2.Left
                                            triangle3_5.Enabled = True
                                            Exit Sub 'quitte les boucles
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap rejection as before is repeated for this placement, against
            ' odd-numbered disabled pieces at the identical position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_5.Top = ctrl4.Top And triangle3_5.Left = ctrl4.Left And ctrl4.Name <> "triangle3_5" Then
                                    triangle3_5.Enabled = True
                                    triangle3_5.Top = triangle3_2.Top
                                    triangle3_5.Left = triangle3_2.Left
                                    triangle3_5.Enabled = True
                                    Exit Sub 'quitte les boucles
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs the right anchor's g number with this piece's chiffre1d. The other
            ' rows follow the same sign and order rules as the first form.
            If trg2 = 1 Then
                Dim calcul2d As New calculseul
                calcul2d.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul2d.chiffre1.Text = chiffre2g
                    calcul2d.chiffre2.Text = chiffre1d
                    calcul2d.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2d.chiffre1.Text = chiffre2g
                        calcul2d.chiffre2.Text = chiffre1d
                    Else
                        calcul2d.chiffre1.Text = chiffre1d
                        calcul2d.chiffre2.Text = chiffre2g
                    End If
                    calcul2d.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        calcul2d.chiffre1.Text = chiffre2g
                        calcul2d.chiffre2.Text = chiffre1d
                    Else
                        calcul2d.chiffre1.Text = chiffre1d
                        calcul2d.chiffre2.Text = chiffre2g
                    End If
                    calcul2d.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2d.chiffre1.Text = chiffre2g
                        calcul2d.chiffre2.Text = chiffre1d
                    Else
                        calcul2d.chiffre1.Text = chiffre1d
                        calcul2d.chiffre2.Text = chiffre2g
                    End If
                    calcul2d.signe1.Text = ":"
                End If
                ' Row two uses the left neighbour's d number against this piece's chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2d.chiffre3.Text = chiffre3d
                        calcul2d.chiffre4.Text = chiffre1g
                        calcul2d.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2d.chiffre3.Text = chiffre3d
                            calcul2d.chiffre4.Text = chiffre1g
                        Else
                            calcul2d.chiffre3.Text = chiffre1g
                            calcul2d.chiffre4.Text = chiffre3d
                        End If
                        calcul2d.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calcul2d.chiffre3.Text = chiffre3d
                            calcul2d.chiffre4.Text = chiffre1g
                        Else
                            calcul2d.chiffre3.Text = chiffre1g
                            calcul2d.chiffre4.Text = chiffre3d
                        End If
                        calcul2d.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2d.chiffre3.Text = chiffre3d
                            calcul2d.chiffre4.Text = chiffre1g
                        Else
                            calcul2d.chiffre3.Text = chiffre1g
                            calcul2d.chiffre4.Text = chiffre3d
                        End If
                        calcul2d.signe2.Text = ":"
                    End If
                End If
                ' Row three uses the lower neighbour's h number against chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2d.chiffre5.Text = chiffre4h
                        calcul2d.chiffre6.Text = chiffre1b
                        calcul2d.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2d.chiffre5.Text = chiffre4h
                            calcul2d.chiffre6.Text = chiffre1b
                        Else
                            calcul2d.chiffre5.Text = chiffre1b
                            calcul2d.chiffre6.Text = chiffre4h
                        End If
                        calcul2d.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calcul2d.chiffre5.Text = chiffre4h
                            calcul2d.chiffre6.Text = chiffre1b
                        Else
                            calcul2d.chiffre5.Text = chiffre1b
                            calcul2d.chiffre6.Text = chiffre4h
                        End If
                        calcul2d.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2d.chiffre5.Text = chiffre4h
                            calcul2d.chiffre6.Text = chiffre1b
                        Else
                            calcul2d.chiffre5.Text = chiffre1b
                            calcul2d.chiffre6.Text = chiffre4h
                        End If
                        calcul2d.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked with "/" and their result disabled, as in the first
                ' form.
                If trd2 = 0 Then
                    calcul2d.chiffre3.Text = "/"
                    calcul2d.chiffre4.Text = "/"
                    calcul2d.resultat2.Text = "/"
                    calcul2d.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2d.chiffre5.Text = "/"
                    calcul2d.chiffre6.Text = "/"
                    calcul2d.resultat3.Text = "/"
                    calcul2d.resultat3.Enabled = False
                End If
                ' With neither extra neighbour present, the total is blanked and disabled too.
                If trd2 = 0 And trh2 = 0 Then
                    calcul2d.total.Text = "/"
                    calcul2d.total.Enabled = False
                Else

                End If
                ' Multiplier prefixes are written only for rows that have a neighbour.
                If chiffremultiple = 1 Then
                    calcul2d.m1.Text = nombrechiffre & " x"
                    calcul2d.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2d.m3.Text = nombrechiffre & " x"
                        calcul2d.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2d.m5.Text = nombrechiffre & " x"
                        calcul2d.m6.Text = nombrechiffre & " x"
                    End If
                Else

                End If
            End If
        End If

        ' The third placement is tried only when neither side anchor matched. The anchor lies
        ' below the dropped piece and its h side must face this piece's bottom.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The window centres on a spot 53 px above the anchor. Example:
                                ' anchor at Left 300, Top 300 and drop at Left 296, Top 250 gives
                                ' 250-300+53=3 and -4, so it matches and snaps to Left 300, Top
                                ' 247.
                                If (triangle3_5.Top - ctrl.Top + 53 <= 10 And triangle3_5.Top - ctrl.Top + 53 >= -10 And triangle3_5.Left - ctrl.Left <= 10 And triangle3_5.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snapping sets Top exactly 53 px above the anchor, so the
                                        ' later side scans can compare positions exactly.
                                        triangle3_5.Top = ctrl.Top - 53
                                        triangle3_5.Left = ctrl.Left
                                        triangle3_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle3_5.Top = triangle3_2.Top
                                        triangle3_5.Left = triangle3_2.Left
                                        Exit Sub 'quitte les boucles
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a bottom-anchor snap, this scan looks for a left neighbour 30 px away whose d
            ' side is 2 or 4. A match stores chiffre3d for row two.
            If (trg3 = 1) Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle3_5.Left - 30) = ctrl2.Left And triangle3_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle3_5.Top = triangle3_2.Top
                                            triangle3_5.Left = triangle3_2.Left
                                            triangle3_5.Enabled = True
                                            Exit Sub 'quitte les boucles
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This scan looks for a right neighbour 30 px away whose g side is 1 or 4. A mismatch
            ' sends the piece back re-enabled and ends the handler.
            If (trg3 = 1) Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If (triangle3_5.Left + 30) = ctrl3.Left And triangle3_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle3_5.Top = triangle3_2.Top
                                            triangle3_5.Left = triangle3_2.Left
                                            triangle3_5.Enabled = True
                                            Exit Sub 'quitte les boucles
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap rejection is repeated once more for the bottom-anchored position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_5.Top = ctrl4.Top And triangle3_5.Left = ctrl4.Left And ctrl4.Name <> "triangle3_5" Then
                                    triangle3_5.Enabled = True
                                    triangle3_5.Top = triangle3_2.Top
                                    triangle3_5.Left = triangle3_2.Left
                                    triangle3_5.Enabled = True
                                    Exit Sub 'quitte les boucles
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs the lower anchor's h number with this piece's chiffre1b.
            If trg3 = 1 Then
                Dim calcul3d As New calculseul
                calcul3d.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul3d.chiffre1.Text = chiffre2h
                    calcul3d.chiffre2.Text = chiffre1b
                    calcul3d.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3d.chiffre1.Text = chiffre2h
                        calcul3d.chiffre2.Text = chiffre1b
                    Else
                        calcul3d.chiffre1.Text = chiffre1b
                        calcul3d.chiffre2.Text = chiffre2h
                    End If
                    calcul3d.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        calcul3d.chiffre1.Text = chiffre2h
                        calcul3d.chiffre2.Text = chiffre1b
                    Else
                        calcul3d.chiffre1.Text = chiffre1b
                        calcul3d.chiffre2.Text = chiffre2h
                    End If
                    calcul3d.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3d.chiffre1.Text = chiffre2h
                        calcul3d.chiffre2.Text = chiffre1b
                    Else
                        calcul3d.chiffre1.Text = chiffre1b
                        calcul3d.chiffre2.Text = chiffre2h
                    End If
                    calcul3d.signe1.Text = ":"
                End If
                ' Row two pairs the left neighbour's d number with chiffre1g, using the same
                ' ordering rules.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3d.chiffre3.Text = chiffre3d
                        calcul3d.chiffre4.Text = chiffre1g
                        calcul3d.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3d.chiffre3.Text = chiffre3d
                            calcul3d.chiffre4.Text = chiffre1g
                        Else
                            calcul3d.chiffre3.Text = chiffre1g
                            calcul3d.chiffre4.Text = chiffre3d
                        End If
                        calcul3d.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calcul3d.chiffre3.Text = chiffre3d
                            calcul3d.chiffre4.Text = chiffre1g
                        Else
                            calcul3d.chiffre3.Text = chiffre1g
                            calcul3d.chiffre4.Text = chiffre3d
                        End If
                        calcul3d.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3d.chiffre3.Text = chiffre3d
                            calcul3d.chiffre4.Text = chiffre1g
                        Else
                            calcul3d.chiffre3.Text = chiffre1g
                            calcul3d.chiffre4.Text = chiffre3d
                        End If
                        calcul3d.signe2.Text = ":"
                    End If
                End If
                ' Row three is filled only when trh3 is 1. Otherwise the block at the end blanks
                ' it.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3d.chiffre5.Text = chiffre4h
                        calcul3d.chiffre6.Text = chiffre1b
                        calcul3d.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3d.chiffre5.Text = chiffre4h
                            calcul3d.chiffre6.Text = chiffre1b
                        Else
                            calcul3d.chiffre5.Text = chiffre1b
                            calcul3d.chiffre6.Text = chiffre4h
                        End If
                        calcul3d.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calcul3d.chiffre5.Text = chiffre4h
                            calcul3d.chiffre6.Text = chiffre1b
                        Else
                            calcul3d.chiffre5.Text = chiffre1b
                            calcul3d.chiffre6.Text = chiffre4h
                        End If
                        calcul3d.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3d.chiffre5.Text = chiffre4h
                            calcul3d.chiffre6.Text = chiffre1b
                        Else
                            calcul3d.chiffre5.Text = chiffre1b
                            calcul3d.chiffre6.Text = chiffre4h
                        End If
                        calcul3d.signe3.Text = ":"
                    End If
                End If
                ' Rows without data are blanked with "/" and their result controls disabled.
                If trd3 = 0 Then
                    calcul3d.chiffre3.Text = "/"
                    calcul3d.chiffre4.Text = "/"
                    calcul3d.resultat2.Text = "/"
                    calcul3d.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3d.chiffre5.Text = "/"
                    calcul3d.chiffre6.Text = "/"
                    calcul3d.resultat3.Text = "/"
                    calcul3d.resultat3.Enabled = False
                End If
                ' The total is blanked only when both extra rows are missing.
                If trd3 = 0 And trh3 = 0 Then
                    calcul3d.total.Text = "/"
                    calcul3d.total.Enabled = False
                Else

                End If
                ' Multiplier prefixes follow the same per-row rule as in the other two forms.
                If chiffremultiple = 1 Then
                    calcul3d.m1.Text = nombrechiffre & " x"
                    calcul3d.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3d.m3.Text = nombrechiffre & " x"
                        calcul3d.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3d.m5.Text = nombrechiffre & " x"
                        calcul3d.m6.Text = nombrechiffre & " x"
                    End If
                Else

                End If
            End If
        End If
        ' When no placement matched and no early exit happened, the piece goes back onto
        ' triangle3_2's position. An unmatched drop never leaves it floating where it was
        ' released.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle3_5.Top = triangle3_2.Top
            triangle3_5.Left = triangle3_2.Left
        End If
        ' At most one of the three flags can be 1, because each placement runs only if the earlier
        ' ones failed. So each successful drop adds exactly one to compteurtriangle, which is then
        ' shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
