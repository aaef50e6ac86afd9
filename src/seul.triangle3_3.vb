' Handles the mouse release on the puzzle piece triangle3_3. A right click swaps it for
' triangle3_4. Any other release tries to snap it against an already placed piece, first on its
' right-side slot, then its left-side slot, then above it. Placed pieces are recognised by Enabled
' being False and are looked up by name among Panel1's controls. The colour code of the touching
' edge, passed in through couleur1 and read back from couleur, decides whether the contact is
' allowed. An accepted snap also checks the other edges and exact overlap with odd-suffix pieces,
' and any failed check sends the piece back to triangle3_2's position and leaves the method. Only
' after every check passes does it open a calculseul window with up to three exercises built from
' chiffrage's edge values and the current operation, then raise the placement counter.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs on every button release over triangle3_3, and e.button holds the button code tested
    ''' below. The method can leave through several Exit Sub points after a rejection has put the
    ''' piece back, so the final counter step runs only for a drop that passed every check on its
    ''' branch.
    ''' </summary>
    Private Sub triangle3_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle3_3.MouseUpEvent

        ' The right button hides this piece and brings triangle3_4 to the front. The placement
        ' checks below do not run for triangle3_3.
        If e.button = 2 Then
            triangle3_3.Visible = False
            triangle3_4.Visible = True
            triangle3_4.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' _mouseDown is cleared only for code 1. Any code other than 1 or 2 still reaches the
            ' placement logic below with _mouseDown left as it was.
            _mouseDown = False
        End If

        ' Three window variables exist, one per attachment branch. At most one window opens per
        ' drop, because the left branch runs only when trg1 is 0 and the top branch only when trg1
        ' and trg2 are both 0.
        Dim calcul As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul
        ' All nine flags are reset on every drop. Each digit names a branch: 1 for the right-side
        ' slot, 2 for the left-side slot, 3 for the slot above. g marks that the branch's anchor
        ' was accepted, d marks the second edge and h the bottom contact. Together they choose the
        ' branches that run and the exercise rows that are shown.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge values. chiffre1g is paired with a neighbour's d-edge
        ' value, chiffre1d with a g-edge value, and chiffre1b with an h-edge value, as the
        ' exercise rows below show.
        chiffre1g = 1
        chiffre1d = 7
        chiffre1b = 6
        ' Candidate names run from triangle1_2 to triangle61_6 and use even suffixes only. Each
        ' name is matched by scanning every control in Panel1, so a name with no matching control
        ' is simply skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If (ctrl.Name = triangle) Then
                        ' Enabled False marks a placed piece, since this method disables
                        ' triangle3_3 when it snaps. Only pieces whose Top is less than socle1.Top
                        ' minus triangle1_1's height can serve as an anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives coul12_4d. The trailing d, g or h selects which
                            ' edge of that neighbour is consulted.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is ±10 on both axes around the slot 30 to the right
                            ' of the neighbour. Example: a neighbour at Left 100, Top 200 and a
                            ' drop at Left 137, Top 205 give 137 - 130 = 7 and 205 - 200 = 5. Both
                            ' are inside the window, so the piece moves to Left 130, Top 200.
                            If triangle3_3.Top - ctrl.Top <= 10 And triangle3_3.Top - ctrl.Top >= -10 And triangle3_3.Left - (ctrl.Left + 30) <= 10 And triangle3_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' The neighbour's d edge must carry code 1 or 4. Any other code
                                ' sends the piece back to triangle3_2's position and ends the
                                ' handler before any window is created.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage takes the same kind of coul name through chiffre.
                                    ' For a d edge its result is read from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping copies the neighbour's coordinates plus the fixed
                                    ' 30 offset. Snapped pieces therefore sit on exact
                                    ' coordinates, which the exact-equality tests in the later
                                    ' passes rely on.
                                    triangle3_3.Top = ctrl.Top
                                    triangle3_3.Left = ctrl.Left + 30
                                    ' Disabling the piece is how every search in this method
                                    ' recognises a placed piece.
                                    triangle3_3.Enabled = False
                                    trg1 = 1
                                Else : triangle3_3.Top = triangle3_2.Top
                                    triangle3_3.Left = triangle3_2.Left
                                    ' Leaving here skips the counter and opens no window.
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This second pass runs only after a right-side snap. It looks for a placed even-suffix
        ' piece sitting exactly 30 to the right at the same Top, on the opposite side from the
        ' anchor.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If (ctrl2.Name = triangle2) Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle3_3.Left + 30 = ctrl2.Left And triangle3_3.Top = ctrl2.Top Then
                                    ' That neighbour's g edge must carry code 3 or 4. On a
                                    ' mismatch the snap is undone, and the piece is re-enabled
                                    ' because the first pass had disabled it.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the left operand of the second
                                        ' exercise row, and trd1 switches that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else : triangle3_3.Top = triangle3_2.Top
                                        triangle3_3.Left = triangle3_2.Left
                                        triangle3_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This third pass finds the bottom contact: a placed even-suffix piece exactly 53 lower at
        ' the same Left, whose h edge must carry 2 or 4. Example: a piece snapped at Left 130, Top
        ' 200 matches a neighbour at Left 130, Top 253.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If (ctrl3.Name = triangle3) Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle3_3.Top + 53 = ctrl3.Top And triangle3_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds the third exercise row. The left branch
                                        ' writes to the same variable.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else : triangle3_3.Top = triangle3_2.Top
                                        triangle3_3.Left = triangle3_2.Left
                                        triangle3_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap guard scans odd-suffix pieces (1, 3, 5). If a placed one occupies exactly
        ' this position, the drop is undone. It runs even when nothing snapped, and the name test
        ' stops triangle3_3, itself an odd-suffix piece, from matching itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If (ctrl4.Name = triangle4) Then
                        If ctrl4.Enabled = False Then

                            ' Exact equality is used here rather than the ±10 window, because only
                            ' a piece at the very same slot counts as a clash.
                            If triangle3_3.Top = ctrl4.Top And triangle3_3.Left = ctrl4.Left And ctrl4.Name <> "triangle3_3" Then
                                triangle3_3.Enabled = True
                                triangle3_3.Top = triangle3_2.Top
                                triangle3_3.Left = triangle3_2.Left
                                triangle3_3.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next

        'origine sur la droite
        If trg1 = 1 Then
            ' Every check that could undo the right-side snap has already run, so the window is
            ' created and filled only now. A rejection can therefore never leave a half-filled
            ' window on screen.
            calcul = New calculseul()
            calcul.Show()
            ' Timer2 is started and valide.Text is set to "1" together with each opened window, in
            ' all three branches.
            Timer2.Enabled = True
            valide.Text = "1"

            '****trg1 et retenu
            If operation = 1 Then
                ' operation picks the exercise. 1 is addition with the neighbour's value first. 2
                ' (subtraction) and 4 (division) put the value that compares greater first. 3 is
                ' multiplication in random order.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Example for operation 2: a neighbour value of 3 and chiffre1g of 1 show 3 - 1.
                ' When the two compare equal, chiffre1g is shown first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else : calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with even odds. The result picks which operand is shown first. Randomize
                ' reseeds from the system timer first.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else : calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else : calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"

            End If

            '****trd1 et retenu
            If trd1 = 1 Then
                If operation = 1 Then
                    ' The second row pairs the right-hand neighbour's g value, chiffre3g, with
                    ' this piece's chiffre1d, using the same ordering rules as the first row.
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    ' Example for operation 2 or 4: with chiffre3g 2 and chiffre1d 7, the test 2 >
                    ' 7 fails, so 7 is shown first and 2 second.
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else : calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else : calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else : calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If


            '****trh1 et retenu
            If trh1 = 1 Then
                If operation = 1 Then
                    ' The third row pairs the bottom contact's value, chiffre4h, with chiffre1b.
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    ' The same rule as the other rows applies: on equal values the piece's own
                    ' chiffre1b comes first.
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else : calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else : calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else : calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If


            ' A row with no second contact shows "/" in both operands and the result, and its
            ' result box is disabled.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            ' The third row is blanked in the same way when no bottom contact was accepted.
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' When only the first row is active, total is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row's operand labels get nombrechiffre
            ' followed by " x". For example, a nombrechiffre of 10 gives the text "10 x". Labels
            ' of inactive rows are left untouched.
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


        'origine sur la gauche
        If trg1 = 0 Then
            ' The left branch is tried only when no right-side snap happened. It uses the same
            ' scan, but the slot is 30 to the left of the neighbour, and the neighbour's g edge
            ' must carry 3 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If (ctrl.Name = triangle) Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a neighbour at Left 200, Top 100 and a drop at Left
                                ' 165, Top 96 give 165 - 170 = -5 and 96 - 100 = -4. Both are
                                ' inside ±10, so the piece snaps to Left 170, Top 100.
                                If triangle3_3.Top - ctrl.Top <= 10 And triangle3_3.Top - ctrl.Top >= -10 And triangle3_3.Left - (ctrl.Left - 30) <= 10 And triangle3_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle3_3.Top = ctrl.Top
                                        triangle3_3.Left = ctrl.Left - 30
                                        triangle3_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch and is never
                                        ' cleared by this handler.
                                        gauche = 1
                                    Else : triangle3_3.Top = triangle3_2.Top
                                        triangle3_3.Left = triangle3_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The piece now sits left of its anchor, so the second edge is a placed piece exactly
            ' 30 further left. Its d edge must carry 1 or 4, and it supplies chiffre3d and trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle3_3.Left - 30 = ctrl2.Left And triangle3_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else : triangle3_3.Top = triangle3_2.Top
                                            triangle3_3.Left = triangle3_2.Left
                                            triangle3_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The bottom-contact check matches the right branch's third pass. It feeds chiffre4h
            ' and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle3_3.Top + 53 = ctrl3.Top And triangle3_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else : triangle3_3.Top = triangle3_2.Top
                                            triangle3_3.Left = triangle3_2.Left
                                            triangle3_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap guard is repeated here because this branch may have moved the piece
            ' since the first guard ran.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If ctrl4.Enabled = False Then
                                If triangle3_3.Top = ctrl4.Top And triangle3_3.Left = ctrl4.Left And ctrl4.Name <> "triangle3_3" Then
                                    triangle3_3.Enabled = True
                                    triangle3_3.Top = triangle3_2.Top
                                    triangle3_3.Left = triangle3_2.Left
                                    triangle3_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'origine sur la gauche
            If trg2 = 1 Then
                ' In the left-side window, the first row pairs the anchor's g value, chiffre2g,
                ' with chiffre1d. The second row pairs chiffre3d with chiffre1g.
                calcul2 = New calculseul()
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example for operation 2: chiffre2g 4 and chiffre1d 7 show 7 - 4, because 4 >
                    ' 7 fails.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else : calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' This is the same coin toss as in the right-side window and picks the order
                    ' of the multiplication operands.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else : calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else : calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If

                '****trd2 et retenu
                If trd2 = 1 Then
                    If operation = 1 Then
                        ' The second row pairs chiffre3d from the further-left neighbour with this
                        ' piece's chiffre1g.
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else : calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else : calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else : calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If

                '****trh2 et retenu
                If trh2 = 1 Then

                    If operation = 1 Then
                        ' The third row pairs chiffre4h with chiffre1b, the same pairing as in the
                        ' right-side window.
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else : calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else : calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else : calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' Rows without an accepted contact are blanked with "/" and have their result
                ' boxes disabled, exactly as in the right-side window.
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

                ' Only the rows whose flags are set receive the nombrechiffre prefix.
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


        'origine sur le haut
        If trg1 = 0 And trg2 = 0 Then
            ' The top branch is tried only when neither horizontal slot anchored. Adding 53 to the
            ' vertical gap centres the window 53 above the neighbour, whose h edge must carry 2 or
            ' 4. Example: a neighbour at Top 300 and a drop at Top 250 give 250 - 300 + 53 = 3, so
            ' the piece snaps to Top 247 at the neighbour's Left.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If (ctrl.Name = triangle) Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle3_3.Top - ctrl.Top + 53 <= 10 And triangle3_3.Top - ctrl.Top + 53 >= -10 And triangle3_3.Left - ctrl.Left <= 10 And triangle3_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle3_3.Top = ctrl.Top - 53
                                        triangle3_3.Left = ctrl.Left
                                        triangle3_3.Enabled = False
                                        trg3 = 1
                                    Else : triangle3_3.Top = triangle3_2.Top
                                        triangle3_3.Left = triangle3_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the piece sitting above its anchor, both horizontal sides are checked. This
            ' pass checks a placed piece exactly 30 to the left, whose d edge must carry 1 or 4
            ' and which supplies chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle3_3.Left - 30 = ctrl2.Left And triangle3_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else : triangle3_3.Top = triangle3_2.Top
                                            triangle3_3.Left = triangle3_2.Left
                                            triangle3_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This pass checks the right-hand side, a placed piece exactly 30 to the right on its
            ' g edge, which must carry 3 or 4. It sets the same trd3 flag as the left-hand check.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle3_3.Left + 30 = ctrl3.Left And triangle3_3.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else : triangle3_3.Top = triangle3_2.Top
                                            triangle3_3.Left = triangle3_2.Left
                                            triangle3_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap guard runs once more against the position chosen by the top branch.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If ctrl4.Enabled = False Then
                                If triangle3_3.Top = ctrl4.Top And triangle3_3.Left = ctrl4.Left And ctrl4.Name <> "triangle3_3" Then
                                    triangle3_3.Enabled = True
                                    triangle3_3.Top = triangle3_2.Top
                                    triangle3_3.Left = triangle3_2.Left
                                    triangle3_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In the top-branch window, the first row pairs the anchor's h value, chiffre2h, with
            ' chiffre1b. The second row pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                calcul3 = New calculseul()
                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                'trg3
                If operation = 1 Then
                    ' The ordering rules are the same as in the other windows, with chiffre1b as
                    ' this piece's operand.
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else : calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else : calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else : calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If

                '****trd3 et retenu
                If trd3 = 1 Then
                    If operation = 1 Then
                        ' The second row pairs chiffre3d with chiffre1g, as in the left-side
                        ' window.
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else : calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else : calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else : calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If

                '****trh3 et retenu
                If trh3 = 1 Then
                    If operation = 1 Then
                        ' The third row is filled only when trh3 is 1. Otherwise the blanking step
                        ' below marks it with "/".
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else : calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else : calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else : calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' Rows without an accepted contact are blanked and disabled, as in the other two
                ' windows.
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

                ' The nombrechiffre prefix is applied only to the first row and to rows whose
                ' flags are set.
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

        ' If no side anchored, the piece returns to triangle3_2's position. Rejected snaps have
        ' already returned there and left the method, so this step covers drops that landed away
        ' from every usable placed piece.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle3_3.Top = triangle3_2.Top
            triangle3_3.Left = triangle3_2.Left
        End If

        ' compteurtriangle counts accepted placements. A drop undone by any check has already left
        ' through Exit Sub and never reaches this step.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
