' Snaps the dragged piece triangle33_1 against pieces already fixed on Panel1 when the mouse is
' released, then opens a calculseul window built from the digits on the sides that touch. Three
' placement tries run in a fixed order: to the right of a fixed piece, to the left of one, then on
' top of one. A later try runs only if every earlier one snapped nothing. Each try checks the
' colour code of every touching side through the shared fields couleur1 and couleur and the call
' couleur_triangle, and reads side digits through chiffre and chiffrage. A colour mismatch or an
' overlap with another fixed piece sends the piece back to where triangle33_2 sits and ends the
' handler.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works only on form-level state: it moves and enables triangle33_1, writes the trg/trd/trh
    ''' flags and the chiffre fields, and may create one calculseul window. A successful placement
    ''' leaves triangle33_1 disabled at a grid position, and the overlap passes in this handler rely
    ''' on that to recognise fixed pieces.
    ''' </summary>
    Private Sub triangle33_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle33_1.MouseUpEvent

        ' In this event, button 2 is the right button. It hides triangle33_1 and shows triangle33_2
        ' in front, and the attach passes below do not run afterwards.
        If e.button = 2 Then
            triangle33_1.Visible = False
            triangle33_2.Visible = True
            triangle33_2.BringToFront()
            Exit Sub
        End If

        ' A release with a button code other than 1 or 2 still runs every placement pass below,
        ' but does not clear _mouseDown.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags are cleared on every release because the later passes and the final
        ' counter read them. The number suffix is the placement try (1 right of a piece, 2 left of
        ' a piece, 3 above a piece). g marks the contact that snapped the piece, d a further side
        ' contact and h a further contact below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own side digits, fixed for triangle33_1. Each operation row pairs
        ' one of them with the digit read from the side it touches: chiffre1g with a piece on its
        ' left, chiffre1d with one on its right, and chiffre1b with one below.
        chiffre1g = 9
        chiffre1d = 6
        chiffre1b = 9

        ' Candidates are the controls named triangle1_2 to triangle61_6 with an even last number,
        ' 183 names in all. Panel1.Controls is scanned in full for each name, so the pass costs
        ' 183 times the control count even when nothing is near.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled marks a piece already fixed on the board. The Top test keeps
                        ' only pieces whose top lies more than one triangle1_1 height above the
                        ' top of socle1.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", and a
                            ' length of 12 simply runs to the end of the name, so triangle12_4
                            ' gives couleur1 = coul12_4d. couleur_triangle is called with that
                            ' value, and couleur is read right after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The drop counts only within 10 pixels either way of the spot 30
                            ' pixels right of the candidate at the same Top. Example: a candidate
                            ' at Left 100, Top 200 and a release at Left 137, Top 195 give 137 -
                            ' 130 = 7 and 195 - 200 = -5, both inside, so the piece snaps to Left
                            ' 130, Top 200.
                            If triangle33_1.Top - ctrl.Top <= 10 And triangle33_1.Top - ctrl.Top >= -10 And triangle33_1.Left - (ctrl.Left + 30) <= 10 And triangle33_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' Colour codes 1 and 4 are accepted for this side. Any other code
                                ' sends the piece back to the place of triangle33_2, and the early
                                ' exit skips the window and the counter.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the name just stored in chiffre, and
                                    ' its result is read from chiffred right after the call, so
                                    ' chiffre must be set first.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The search keeps going after a snap, so later candidates are
                                    ' measured against this new position.
                                    triangle33_1.Top = ctrl.Top
                                    triangle33_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as fixed, which the overlap
                                    ' pass below relies on. trg1 = 1 unlocks the neighbour passes
                                    ' and skips the other two placement tries.
                                    triangle33_1.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle33_1.Top = triangle33_2.Top
                                    triangle33_1.Left = triangle33_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With triangle33_1 now on the grid of the piece it joined, neighbours are found by exact
        ' coordinates instead of a tolerance.
        If trg1 = 1 Then
            'déplacement 32 dans triangle4_1
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the snap search, this pass has no socle1 height limit, so any
                            ' fixed even-numbered piece can count as a neighbour.
                            If ctrl2.Enabled = False Then

                                ' The neighbour on the right is tested on its g code (for example,
                                ' triangle5_2 gives coul5_2g), and codes 3 and 4 are accepted.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' A neighbour on the right sits exactly 30 pixels further right on
                                ' the same Top. With the piece at Left 130, Top 200, only a fixed
                                ' piece at Left 160, Top 200 matches.
                                If triangle33_1.Left + 30 = ctrl2.Left And triangle33_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle33_1.Top = triangle33_2.Top
                                        triangle33_1.Left = triangle33_2.Left
                                        ' A rejected neighbour undoes the snap: the piece goes
                                        ' back to the place of triangle33_2 and is enabled again
                                        ' so it can be picked up once more.
                                        triangle33_1.Enabled = True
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
            'déplacement 35 dans triangle5_1
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' The neighbour below sits exactly 53 pixels lower at the same
                                ' Left, the same vertical offset the third placement try uses.
                                If triangle33_1.Top + 53 = ctrl3.Top And triangle33_1.Left = ctrl3.Left Then
                                    ' Codes 2 and 4 are accepted for the h side, and chiffre4h
                                    ' then feeds the third operation row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle33_1.Top = triangle33_2.Top
                                        triangle33_1.Left = triangle33_2.Left
                                        triangle33_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The overlap pass looks at the odd-numbered names (suffix 1, 3 or 5). A fixed one at
        ' exactly the same Top and Left means the spot is taken.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle33_1 itself has an odd suffix and is now disabled, so
                            ' without the name test it would always match its own position.
                            If triangle33_1.Top = ctrl4.Top And triangle33_1.Left = ctrl4.Left And ctrl4.Name <> "triangle33_1" Then
                                ' The piece is re-enabled and returned. The early exit leaves trg1
                                ' at 1 but skips the window and the counter.
                                triangle33_1.Enabled = True
                                triangle33_1.Top = triangle33_2.Top
                                triangle33_1.Left = triangle33_2.Left
                                triangle33_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A window opens only when the first try snapped. Its three rows are filled from the
        ' digits collected above, and a row shows "/" when its neighbour was missing.
        If trg1 = 1 Then
            Dim calcul As New calculseul

            ' Show does not block, so the window appears first and the assignments below still
            ' fill it.
            calcul.Show()
            ' Timer2 is started and valide shows 1 each time a calculseul window is opened in this
            ' handler.
            Timer2.Enabled = True
            valide.Text = 1
            ' operation selects the sign: 1 is addition in the given order, 2 is subtraction and 4
            ' is division with the larger operand first, and 3 is multiplication in a random
            ' order.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger digit goes first. With chiffre2d = 4 and chiffre1g =
                ' 9, the row reads 9 - 4.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator before each draw, so the order is picked afresh
                ' for every row.
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so Rnd() * 2 + 1 lies in
                ' [1, 3) and Int gives 1 or 2. A 1 puts the fixed piece's digit first.
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction, for example 9 : 4
                ' rather than 4 : 9.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row two is filled only when a neighbour on the right was found, and it pairs that
            ' neighbour's g digit with the piece's own chiffre1d.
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
                    mul = Int(Rnd() * 2 + 1)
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

            ' Row three pairs the digit of the piece below with chiffre1b, and it is filled only
            ' when trh1 is set.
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
                    mul = Int(Rnd() * 2 + 1)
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

            ' A row without a neighbour shows "/" in both operands and in its result box, and the
            ' box is disabled so nothing can be typed there.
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
            ' The total box is disabled only when neither extra row is in use, leaving the result
            ' of the first row alone.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the operands of each row in use are labelled with
            ' nombrechiffre followed by " x". The labels of unused rows are left as they are.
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

        'triangle3_1

        If trg1 = 0 Then
            ' Second try, reached only when the first snapped nothing: the piece is checked
            ' against the spot 30 pixels left of each fixed even-numbered piece.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: a candidate at Left 100, Top 200 and a release at Left
                                ' 64, Top 208 give 64 - 70 = -6 and 208 - 200 = 8, both within 10,
                                ' so the piece snaps to Left 70, Top 200.
                                If triangle33_1.Top - ctrl.Top <= 10 And triangle33_1.Top - ctrl.Top >= -10 And triangle33_1.Left - (ctrl.Left - 30) <= 10 And triangle33_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The candidate is now on the right of the piece, so its g
                                    ' code is read and codes 3 or 4 are accepted.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle33_1.Top = ctrl.Top
                                        triangle33_1.Left = ctrl.Left - 30
                                        triangle33_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and this handler
                                        ' never resets it.
                                        gauche = 1
                                    Else
                                        triangle33_1.Top = triangle33_2.Top
                                        triangle33_1.Left = triangle33_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The further side neighbour for this try is on the left. It is found at exactly 30
            ' pixels less Left and read on its d code, with codes 1 or 4 accepted.
            If trg2 = 1 Then
                'déplacement 32 dans triangle1_4
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle33_1.Left - 30 = ctrl2.Left And triangle33_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle33_1.Top = triangle33_2.Top
                                            triangle33_1.Left = triangle33_2.Left
                                            triangle33_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The contact below is checked the same way as in the first try, 53 pixels lower at
            ' the same Left.
            If trg2 = 1 Then
                'déplacement 33 dans triangle3_4
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle33_1.Top + 53 = ctrl3.Top And triangle33_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle33_1.Top = triangle33_2.Top
                                            triangle33_1.Left = triangle33_2.Left
                                            triangle33_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This overlap test runs even when trg2 is 0, so a drop exactly onto a fixed
            ' odd-numbered piece also sends the piece back.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle33_1.Top = ctrl4.Top And triangle33_1.Left = ctrl4.Left And ctrl4.Name <> "triangle33_1" Then
                                    triangle33_1.Enabled = True
                                    triangle33_1.Top = triangle33_2.Top
                                    triangle33_1.Left = triangle33_2.Left
                                    triangle33_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' calcul0 is a separate window for this try. Its row one pairs the g digit of the
            ' piece on the right with the piece's own chiffre1d.
            If trg2 = 1 Then
                Dim calcul0 As New calculseul

                calcul0.Show()
                Timer2.Enabled = True
                valide.Text = 1
                If operation = 1 Then
                    calcul0.chiffre1.Text = chiffre2g
                    calcul0.chiffre2.Text = chiffre1d
                    calcul0.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul0.chiffre1.Text = chiffre2g
                        calcul0.chiffre2.Text = chiffre1d
                    Else
                        calcul0.chiffre1.Text = chiffre1d
                        calcul0.chiffre2.Text = chiffre2g
                    End If
                    calcul0.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul0.chiffre1.Text = chiffre2g
                        calcul0.chiffre2.Text = chiffre1d
                    Else
                        calcul0.chiffre1.Text = chiffre1d
                        calcul0.chiffre2.Text = chiffre2g
                    End If
                    calcul0.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul0.chiffre1.Text = chiffre2g
                        calcul0.chiffre2.Text = chiffre1d
                    Else
                        calcul0.chiffre1.Text = chiffre1d
                        calcul0.chiffre2.Text = chiffre2g
                    End If
                    calcul0.signe1.Text = ":"
                End If

                ' Row two pairs the d digit of the neighbour on the left with chiffre1g, under the
                ' same ordering rules per operation.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul0.chiffre3.Text = chiffre3d
                        calcul0.chiffre4.Text = chiffre1g
                        calcul0.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul0.chiffre3.Text = chiffre3d
                            calcul0.chiffre4.Text = chiffre1g
                        Else
                            calcul0.chiffre3.Text = chiffre1g
                            calcul0.chiffre4.Text = chiffre3d
                        End If
                        calcul0.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul0.chiffre3.Text = chiffre3d
                            calcul0.chiffre4.Text = chiffre1g
                        Else
                            calcul0.chiffre3.Text = chiffre1g
                            calcul0.chiffre4.Text = chiffre3d
                        End If
                        calcul0.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul0.chiffre3.Text = chiffre3d
                            calcul0.chiffre4.Text = chiffre1g
                        Else
                            calcul0.chiffre3.Text = chiffre1g
                            calcul0.chiffre4.Text = chiffre3d
                        End If
                        calcul0.signe2.Text = ":"
                    End If
                End If

                ' Row three uses chiffre4h and chiffre1b in the same way as the first try.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul0.chiffre5.Text = chiffre4h
                        calcul0.chiffre6.Text = chiffre1b
                        calcul0.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul0.chiffre5.Text = chiffre4h
                            calcul0.chiffre6.Text = chiffre1b
                        Else
                            calcul0.chiffre5.Text = chiffre1b
                            calcul0.chiffre6.Text = chiffre4h
                        End If
                        calcul0.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul0.chiffre5.Text = chiffre4h
                            calcul0.chiffre6.Text = chiffre1b
                        Else
                            calcul0.chiffre5.Text = chiffre1b
                            calcul0.chiffre6.Text = chiffre4h
                        End If
                        calcul0.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul0.chiffre5.Text = chiffre4h
                            calcul0.chiffre6.Text = chiffre1b
                        Else
                            calcul0.chiffre5.Text = chiffre1b
                            calcul0.chiffre6.Text = chiffre4h
                        End If
                        calcul0.signe3.Text = ":"
                    End If
                End If

                ' Placeholders and disabled boxes follow the same rule as in the first try, here
                ' driven by trd2 and trh2.
                If trd2 = 0 Then
                    calcul0.chiffre3.Text = "/"
                    calcul0.chiffre4.Text = "/"
                    calcul0.resultat2.Text = "/"
                    calcul0.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul0.chiffre5.Text = "/"
                    calcul0.chiffre6.Text = "/"
                    calcul0.resultat3.Text = "/"
                    calcul0.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul0.total.Text = "/"
                    calcul0.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul0.m1.Text = nombrechiffre & " x"
                    calcul0.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul0.m3.Text = nombrechiffre & " x"
                        calcul0.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul0.m5.Text = nombrechiffre & " x"
                        calcul0.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Third try, reached only when neither side try snapped: the piece is tested as sitting on
        ' top of a fixed even-numbered piece.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Adding 53 measures against the spot 53 pixels above the
                                ' candidate. Example: a candidate at Left 100, Top 300 and a
                                ' release at Left 95, Top 250 give 250 - 300 + 53 = 3 and 95 - 100
                                ' = -5, so the piece snaps to Left 100, Top 247.
                                If triangle33_1.Top - ctrl.Top + 53 <= 10 And triangle33_1.Top - ctrl.Top + 53 >= -10 And triangle33_1.Left - ctrl.Left <= 10 And triangle33_1.Left - ctrl.Left >= -10 Then

                                    ' The candidate is below the piece, so its h code is read.
                                    ' Codes 2 and 4 are accepted, and its digit goes to chiffre2h.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle33_1.Top = ctrl.Top - 53
                                        triangle33_1.Left = ctrl.Left
                                        triangle33_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle33_1.Top = triangle33_2.Top
                                        triangle33_1.Left = triangle33_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' With the contact below already used, side neighbours are
                                    ' checked next, starting with one on the left at exactly 30
                                    ' pixels less Left, read on its d code.
                                    If triangle33_1.Left - 30 = ctrl2.Left And triangle33_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle33_1.Top = triangle33_2.Top
                                            triangle33_1.Left = triangle33_2.Left
                                            triangle33_1.Enabled = True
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
                'déplacement 33 dans triangle5_2
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' Then a neighbour on the right, 30 pixels further right at
                                    ' the same Top, is checked on its g code with codes 3 or 4
                                    ' accepted.
                                    If triangle33_1.Left + 30 = ctrl3.Left And triangle33_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle33_1.Top = triangle33_2.Top
                                            triangle33_1.Left = triangle33_2.Left
                                            triangle33_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Same overlap rule as the other tries: a fixed odd-numbered piece at the exact
            ' position sends triangle33_1 back.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle33_1.Top = ctrl4.Top And triangle33_1.Left = ctrl4.Left And ctrl4.Name <> "triangle33_1" Then
                                    triangle33_1.Enabled = True
                                    triangle33_1.Top = triangle33_2.Top
                                    triangle33_1.Left = triangle33_2.Left
                                    triangle33_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This window is built only when the third try snapped. Timer2 and valide are set as
            ' in the other tries.
            If trg3 = 1 Then
                Dim calcul0 As New calculseul

                calcul0.Show()
                Timer2.Enabled = True
                valide.Text = 1
                If operation = 1 Then
                    ' Row one pairs chiffre2h, the digit of the piece below, with the piece's own
                    ' chiffre1b.
                    calcul0.chiffre1.Text = chiffre2h
                    calcul0.chiffre2.Text = chiffre1b
                    calcul0.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul0.chiffre1.Text = chiffre2h
                        calcul0.chiffre2.Text = chiffre1b
                    Else
                        calcul0.chiffre1.Text = chiffre1b
                        calcul0.chiffre2.Text = chiffre2h
                    End If
                    calcul0.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul0.chiffre1.Text = chiffre2h
                        calcul0.chiffre2.Text = chiffre1b
                    Else
                        calcul0.chiffre1.Text = chiffre1b
                        calcul0.chiffre2.Text = chiffre2h
                    End If
                    calcul0.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul0.chiffre1.Text = chiffre2h
                        calcul0.chiffre2.Text = chiffre1b
                    Else
                        calcul0.chiffre1.Text = chiffre1b
                        calcul0.chiffre2.Text = chiffre2h
                    End If
                    calcul0.signe1.Text = ":"
                End If

                ' Row two is filled from chiffre3d and chiffre1g whenever trd3 is set.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul0.chiffre3.Text = chiffre3d
                        calcul0.chiffre4.Text = chiffre1g
                        calcul0.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul0.chiffre3.Text = chiffre3d
                            calcul0.chiffre4.Text = chiffre1g
                        Else
                            calcul0.chiffre3.Text = chiffre1g
                            calcul0.chiffre4.Text = chiffre3d
                        End If
                        calcul0.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul0.chiffre3.Text = chiffre3d
                            calcul0.chiffre4.Text = chiffre1g
                        Else
                            calcul0.chiffre3.Text = chiffre1g
                            calcul0.chiffre4.Text = chiffre3d
                        End If
                        calcul0.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul0.chiffre3.Text = chiffre3d
                            calcul0.chiffre4.Text = chiffre1g
                        Else
                            calcul0.chiffre3.Text = chiffre1g
                            calcul0.chiffre4.Text = chiffre3d
                        End If
                        calcul0.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul0.chiffre5.Text = chiffre4h
                        calcul0.chiffre6.Text = chiffre1b
                        calcul0.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul0.chiffre5.Text = chiffre4h
                            calcul0.chiffre6.Text = chiffre1b
                        Else
                            calcul0.chiffre5.Text = chiffre1b
                            calcul0.chiffre6.Text = chiffre4h
                        End If
                        calcul0.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul0.chiffre5.Text = chiffre4h
                            calcul0.chiffre6.Text = chiffre1b
                        Else
                            calcul0.chiffre5.Text = chiffre1b
                            calcul0.chiffre6.Text = chiffre4h
                        End If
                        calcul0.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul0.chiffre5.Text = chiffre4h
                            calcul0.chiffre6.Text = chiffre1b
                        Else
                            calcul0.chiffre5.Text = chiffre1b
                            calcul0.chiffre6.Text = chiffre4h
                        End If
                        calcul0.signe3.Text = ":"
                    End If
                End If

                ' Same placeholder rule as the other tries, here driven by trd3 and trh3.
                If trd3 = 0 Then
                    calcul0.chiffre3.Text = "/"
                    calcul0.chiffre4.Text = "/"
                    calcul0.resultat2.Text = "/"
                    calcul0.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul0.chiffre5.Text = "/"
                    calcul0.chiffre6.Text = "/"
                    calcul0.resultat3.Text = "/"
                    calcul0.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul0.total.Text = "/"
                    calcul0.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul0.m1.Text = nombrechiffre & " x"
                    calcul0.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul0.m3.Text = nombrechiffre & " x"
                        calcul0.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul0.m5.Text = nombrechiffre & " x"
                        calcul0.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If

        End If

        ' compteurtriangle counts successful placements. Every early exit skips this line, so a
        ' rejected drop never adds to it.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' Reached when no try snapped, so the piece returns to the place of triangle33_2 and stays
        ' enabled for another drag.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle33_1.Top = triangle33_2.Top
            triangle33_1.Left = triangle33_2.Left
        End If
    End Sub
End Class
