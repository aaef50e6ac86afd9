' Decides where the piece triangle58_6 lands when a mouse button is released on it in Panel1, and
' turns a valid landing into arithmetic rows in a new calculseul form. It tries three placements
' in a fixed order: to the right of a fixed odd-numbered piece, then to its left, then below it.
' Each placement is tried only when the earlier ones did not snap. For each placement it looks for
' up to two more touching pieces and rejects occupied slots, and any failed check sends the piece
' back to triangle58_1's position. Lookups go through form-level state: couleur1 is set before
' each couleur_triangle() call and couleur is read after it, and chiffre is set before each
' chiffrage() call and chiffreg, chiffred or chiffreb is read after it. The fields operation,
' chiffremultiple and nombrechiffre shape the form's rows, and compteurtriangle counts completed
' placements.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle58_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle58_6.MouseUpEvent
        ' The right button hides this piece and shows triangle58_1 in front. The snapping code below
        ' does not run after a right click, since the handler leaves here.
        If e.button = 2 Then
            triangle58_6.Visible = False
            triangle58_1.Visible = True
            triangle58_1.BringToFront()
            Exit Sub
        End If
        ' A left release clears _mouseDown. A button value other than 1 or 2 skips this step but
        ' still runs all the snapping below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags return to 0 on every release. trg1, trg2 and trg3 record which of the
        ' three placements snapped, and the trd and trh flags record whether that placement found
        ' a second and a third neighbour. Every later branch reads these flags, so a value of 1
        ' left over from an earlier drop would open form rows that do not apply.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed operand values for this piece's own sides, and the form pairs them with
        ' the neighbours' values. chiffre1g always goes with a neighbour's d value, chiffre1d with
        ' a neighbour's g value, and chiffre1h with a neighbour's b value.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1h = 8
        ' First placement: seat this piece to the right of a fixed piece named triangleN_1,
        ' triangleN_3 or triangleN_5, with N from 1 to 61. Each of these 183 names is looked up by
        ' walking Panel1.Controls, and a name with no matching control is simply skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only a disabled control counts as a candidate, because this handler
                        ' disables the piece when it snaps and every scan reads that state as
                        ' fixed on the board. The drop must also sit higher than socle1.Top minus
                        ' one piece height; a drop at or below that line never snaps in this
                        ' phase.
                        If ctrl.Enabled = False And triangle58_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives coul12_3d. The d suffix is used when this piece
                            ' sits to the right of the candidate; g and b appear in the other
                            ' checks.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every fixed candidate, before the position
                            ' test, with couleur1 just set. couleur is only read if the position
                            ' test passes.
                            couleur_triangle()
                            ' Snap window: the drop must be within 10 pixels, either way, of a
                            ' slot 30 pixels to the right of the fixed piece. Example: a fixed
                            ' piece at Top 100, Left 200 gives a slot at Left 230. A drop at Top
                            ' 105, Left 236 is off by 5 and 6 and snaps; a drop at Left 241 is off
                            ' by 11 and does not.
                            If triangle58_6.Top - ctrl.Top <= 10 And triangle58_6.Top - ctrl.Top >= -10 And triangle58_6.Left - (ctrl.Left + 30) <= 10 And triangle58_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any couleur from 1 to 4 accepts this side. Any other value
                                ' rejects the drop, and the piece goes back with no counter
                                ' change.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with chiffre set to the same coul name.
                                    ' Its chiffred result is kept in chiffre2d as the first row's
                                    ' neighbour operand.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved exactly onto the slot, so the later
                                    ' exact-equality checks against other pieces compare snapped
                                    ' coordinates. Disabling it makes later scans treat it as
                                    ' fixed.
                                    triangle58_6.Top = ctrl.Top
                                    triangle58_6.Left = ctrl.Left + 30
                                    triangle58_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a reject the piece returns to triangle58_1's position and
                                    ' the handler ends. No further check runs, no form opens and
                                    ' compteurtriangle does not change.
                                    triangle58_6.Top = triangle58_1.Top
                                    triangle58_6.Left = triangle58_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece seated, look for a fixed odd piece whose Left is exactly 30 more and
        ' whose Top is equal, so that it touches this piece's other side. There is no tolerance
        ' here; the test relies on the exact coordinates set by the snap above.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g suffix is used for this second neighbour, and for it only
                                ' couleur 2 or 4 is accepted.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: with this piece seated at Top 100, Left 230, a fixed
                                ' piece at Top 100, Left 260 matches, while one at Left 259 does
                                ' not.
                                If triangle58_6.Left + 30 = ctrl2.Left And triangle58_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' Setting trd1 makes the form fill its second row with
                                        ' chiffre3g paired with chiffre1d.
                                        trd1 = 1
                                    Else
                                        ' By this point the snap has already disabled the piece,
                                        ' so a reject re-enables it as well as moving it back;
                                        ' without that it would stay disabled, which the scans
                                        ' read as a fixed piece.
                                        triangle58_6.Top = triangle58_1.Top
                                        triangle58_6.Left = triangle58_1.Left
                                        triangle58_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third neighbour for the first placement: a fixed odd piece with the same Left and a Top
        ' exactly 53 less, directly above this one. It is read on its b side and must have couleur
        ' 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: with this piece seated at Top 100, the piece above must
                                ' be at Top 47.
                                If triangle58_6.Top - 53 = ctrl3.Top And triangle58_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        ' Setting trh1 makes the form fill its third row with
                                        ' chiffre4b paired with chiffre1h.
                                        trh1 = 1
                                    Else
                                        triangle58_6.Top = triangle58_1.Top
                                        triangle58_6.Left = triangle58_1.Left
                                        triangle58_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Occupancy check: if another disabled even-numbered piece (triangleN_2, _4 or _6) already
        ' sits at exactly this position, the slot is taken. The piece goes back and the handler
        ' ends before the form or the counter. triangle58_6 is excluded by name, because once
        ' snapped it is disabled and would match its own position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle58_6.Top = ctrl4.Top And triangle58_6.Left = ctrl4.Left And ctrl4.Name <> "triangle58_6" Then
                                triangle58_6.Enabled = True
                                triangle58_6.Top = triangle58_1.Top
                                triangle58_6.Left = triangle58_1.Left
                                triangle58_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Only a successful first placement opens a calculation form. Each such drop creates and
        ' shows a new calculseul instance, and its fields are filled after Show.
        If trg1 = 1 Then
            Dim calcul_en_cours As New calculseul
            calcul_en_cours.Show()
            ' operation picks the sign for every row. For 1 the neighbour's value is always
            ' written first.
            If operation = 1 Then
                calcul_en_cours.chiffre1.Text = chiffre2d
                calcul_en_cours.chiffre2.Text = chiffre1g
                calcul_en_cours.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the value that compares greater with > is written first. On a
                ' tie chiffre1g goes first, which shows the same number. Example: chiffre2d 3 and
                ' chiffre1g 1 give 3 - 1.
                If chiffre2d > chiffre1g Then
                    calcul_en_cours.chiffre1.Text = chiffre2d
                    calcul_en_cours.chiffre2.Text = chiffre1g
                Else
                    calcul_en_cours.chiffre1.Text = chiffre1g
                    calcul_en_cours.chiffre2.Text = chiffre2d
                End If
                calcul_en_cours.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer, and Int(2 * Rnd() + 1) is either 1 or 2
                ' because Rnd is below 1. The two factors therefore appear in either order with
                ' about even odds.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul_en_cours.chiffre1.Text = chiffre2d
                    calcul_en_cours.chiffre2.Text = chiffre1g
                Else
                    calcul_en_cours.chiffre1.Text = chiffre1g
                    calcul_en_cours.chiffre2.Text = chiffre2d
                End If
                calcul_en_cours.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction, with the greater value
                ' first as the dividend.
                If chiffre2d > chiffre1g Then
                    calcul_en_cours.chiffre1.Text = chiffre2d
                    calcul_en_cours.chiffre2.Text = chiffre1g
                Else
                    calcul_en_cours.chiffre1.Text = chiffre1g
                    calcul_en_cours.chiffre2.Text = chiffre2d
                End If
                calcul_en_cours.signe1.Text = ":"
            End If
            ' The second row appears only when the piece beyond this one was found. It pairs
            ' chiffre3g with chiffre1d under the same rules for each operation as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul_en_cours.chiffre3.Text = chiffre3g
                    calcul_en_cours.chiffre4.Text = chiffre1d
                    calcul_en_cours.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul_en_cours.chiffre3.Text = chiffre3g
                        calcul_en_cours.chiffre4.Text = chiffre1d
                    Else
                        calcul_en_cours.chiffre3.Text = chiffre1d
                        calcul_en_cours.chiffre4.Text = chiffre3g
                    End If
                    calcul_en_cours.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each multiplication row draws its own order, so rows in one form can differ
                    ' in which operand comes first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_en_cours.chiffre3.Text = chiffre3g
                        calcul_en_cours.chiffre4.Text = chiffre1d
                    Else
                        calcul_en_cours.chiffre3.Text = chiffre1d
                        calcul_en_cours.chiffre4.Text = chiffre3g
                    End If
                    calcul_en_cours.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul_en_cours.chiffre3.Text = chiffre3g
                        calcul_en_cours.chiffre4.Text = chiffre1d
                    Else
                        calcul_en_cours.chiffre3.Text = chiffre1d
                        calcul_en_cours.chiffre4.Text = chiffre3g
                    End If
                    calcul_en_cours.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the upper piece's chiffre4b with chiffre1h, by the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul_en_cours.chiffre5.Text = chiffre4b
                    calcul_en_cours.chiffre6.Text = chiffre1h
                    calcul_en_cours.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul_en_cours.chiffre5.Text = chiffre4b
                        calcul_en_cours.chiffre6.Text = chiffre1h
                    Else
                        calcul_en_cours.chiffre5.Text = chiffre1h
                        calcul_en_cours.chiffre6.Text = chiffre4b
                    End If
                    calcul_en_cours.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_en_cours.chiffre5.Text = chiffre4b
                        calcul_en_cours.chiffre6.Text = chiffre1h
                    Else
                        calcul_en_cours.chiffre5.Text = chiffre1h
                        calcul_en_cours.chiffre6.Text = chiffre4b
                    End If
                    calcul_en_cours.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul_en_cours.chiffre5.Text = chiffre4b
                        calcul_en_cours.chiffre6.Text = chiffre1h
                    Else
                        calcul_en_cours.chiffre5.Text = chiffre1h
                        calcul_en_cours.chiffre6.Text = chiffre4b
                    End If
                    calcul_en_cours.signe3.Text = ":"
                End If
            End If
            ' Rows without a neighbour show slashes in both operands and in the result, and their
            ' result box is disabled.
            If trd1 = 0 Then
                calcul_en_cours.chiffre3.Text = "/"
                calcul_en_cours.chiffre4.Text = "/"
                calcul_en_cours.resultat2.Text = "/"
                calcul_en_cours.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul_en_cours.chiffre5.Text = "/"
                calcul_en_cours.chiffre6.Text = "/"
                calcul_en_cours.resultat3.Text = "/"
                calcul_en_cours.resultat3.Enabled = False
            End If
            ' total is disabled only when the first row stands alone. With one extra row or more
            ' it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul_en_cours.total.Text = "/"
                calcul_en_cours.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each filled row show nombrechiffre
            ' followed by " x". For example, nombrechiffre 5 gives "5 x". m1 and m2 are always
            ' set, and m3 to m6 only for rows that exist.
            If chiffremultiple = 1 Then
                calcul_en_cours.m1.Text = nombrechiffre & " x"
                calcul_en_cours.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul_en_cours.m3.Text = nombrechiffre & " x"
                    calcul_en_cours.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul_en_cours.m5.Text = nombrechiffre & " x"
                    calcul_en_cours.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second placement, tried only when the first did not snap: seat this piece 30 pixels to
        ' the left of a fixed odd piece, read on its g side. It uses the same 10-pixel window and
        ' the same height limit above socle1.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle58_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a fixed piece at Left 200 gives a slot at Left 170. A
                                ' drop at Left 165 is 5 away, so the piece snaps to 170.
                                If triangle58_6.Top - ctrl.Top <= 10 And triangle58_6.Top - ctrl.Top >= -10 And triangle58_6.Left - (ctrl.Left - 30) <= 10 And triangle58_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Only couleur 2 or 4 accepts the g side. Any other value
                                    ' sends the piece back and ends the handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle58_6.Top = ctrl.Top
                                        triangle58_6.Left = ctrl.Left - 30
                                        triangle58_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle58_6.Top = triangle58_1.Top
                                        triangle58_6.Left = triangle58_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second neighbour for the left placement: a fixed odd piece exactly 30 pixels further
            ' left at the same Top. It is read on its d side, where any couleur from 1 to 4 is
            ' accepted.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle58_6.Left - 30 = ctrl2.Left And triangle58_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            ' Setting trd2 adds the row chiffre3d paired with
                                            ' chiffre1g.
                                            trd2 = 1
                                        Else
                                            ' As in the first placement, a reject re-enables the
                                            ' already snapped piece before moving it back.
                                            triangle58_6.Top = triangle58_1.Top
                                            triangle58_6.Left = triangle58_1.Left
                                            triangle58_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third neighbour check is the same upward test as in the first placement: 53
            ' pixels above, b side, couleur 3 or 4. It writes to the same chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle58_6.Top - 53 = ctrl3.Top And triangle58_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle58_6.Top = triangle58_1.Top
                                            triangle58_6.Left = triangle58_1.Left
                                            triangle58_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same occupancy check as before. It sits inside this branch, so it runs
            ' only when the first placement did not snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle58_6.Top = ctrl4.Top And triangle58_6.Left = ctrl4.Left And ctrl4.Name <> "triangle58_6" Then
                                    triangle58_6.Enabled = True
                                    triangle58_6.Top = triangle58_1.Top
                                    triangle58_6.Left = triangle58_1.Left
                                    triangle58_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the left placement: row one pairs chiffre2g with chiffre1d, row two pairs
            ' chiffre3d with chiffre1g, and row three pairs chiffre4b with chiffre1h. Each row
            ' follows the operation rules used for the first placement.
            If trg2 = 1 Then
                Dim calcul_en_cours As New calculseul
                calcul_en_cours.Show()
                If operation = 1 Then
                    calcul_en_cours.chiffre1.Text = chiffre2g
                    calcul_en_cours.chiffre2.Text = chiffre1d
                    calcul_en_cours.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g 2 and chiffre1d 6 with operation 2 give 6 - 2.
                    If chiffre2g > chiffre1d Then
                        calcul_en_cours.chiffre1.Text = chiffre2g
                        calcul_en_cours.chiffre2.Text = chiffre1d
                    Else
                        calcul_en_cours.chiffre1.Text = chiffre1d
                        calcul_en_cours.chiffre2.Text = chiffre2g
                    End If
                    calcul_en_cours.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_en_cours.chiffre1.Text = chiffre2g
                        calcul_en_cours.chiffre2.Text = chiffre1d
                    Else
                        calcul_en_cours.chiffre1.Text = chiffre1d
                        calcul_en_cours.chiffre2.Text = chiffre2g
                    End If
                    calcul_en_cours.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul_en_cours.chiffre1.Text = chiffre2g
                        calcul_en_cours.chiffre2.Text = chiffre1d
                    Else
                        calcul_en_cours.chiffre1.Text = chiffre1d
                        calcul_en_cours.chiffre2.Text = chiffre2g
                    End If
                    calcul_en_cours.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul_en_cours.chiffre3.Text = chiffre3d
                        calcul_en_cours.chiffre4.Text = chiffre1g
                        calcul_en_cours.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_en_cours.chiffre3.Text = chiffre3d
                            calcul_en_cours.chiffre4.Text = chiffre1g
                        Else
                            calcul_en_cours.chiffre3.Text = chiffre1g
                            calcul_en_cours.chiffre4.Text = chiffre3d
                        End If
                        calcul_en_cours.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_en_cours.chiffre3.Text = chiffre3d
                            calcul_en_cours.chiffre4.Text = chiffre1g
                        Else
                            calcul_en_cours.chiffre3.Text = chiffre1g
                            calcul_en_cours.chiffre4.Text = chiffre3d
                        End If
                        calcul_en_cours.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_en_cours.chiffre3.Text = chiffre3d
                            calcul_en_cours.chiffre4.Text = chiffre1g
                        Else
                            calcul_en_cours.chiffre3.Text = chiffre1g
                            calcul_en_cours.chiffre4.Text = chiffre3d
                        End If
                        calcul_en_cours.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul_en_cours.chiffre5.Text = chiffre4b
                        calcul_en_cours.chiffre6.Text = chiffre1h
                        calcul_en_cours.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul_en_cours.chiffre5.Text = chiffre4b
                            calcul_en_cours.chiffre6.Text = chiffre1h
                        Else
                            calcul_en_cours.chiffre5.Text = chiffre1h
                            calcul_en_cours.chiffre6.Text = chiffre4b
                        End If
                        calcul_en_cours.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_en_cours.chiffre5.Text = chiffre4b
                            calcul_en_cours.chiffre6.Text = chiffre1h
                        Else
                            calcul_en_cours.chiffre5.Text = chiffre1h
                            calcul_en_cours.chiffre6.Text = chiffre4b
                        End If
                        calcul_en_cours.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul_en_cours.chiffre5.Text = chiffre4b
                            calcul_en_cours.chiffre6.Text = chiffre1h
                        Else
                            calcul_en_cours.chiffre5.Text = chiffre1h
                            calcul_en_cours.chiffre6.Text = chiffre4b
                        End If
                        calcul_en_cours.signe3.Text = ":"
                    End If
                End If
                ' Missing rows here are blanked according to trd2 and trh2. The first placement's
                ' flags are all 0 in this branch.
                If trd2 = 0 Then
                    calcul_en_cours.chiffre3.Text = "/"
                    calcul_en_cours.chiffre4.Text = "/"
                    calcul_en_cours.resultat2.Text = "/"
                    calcul_en_cours.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul_en_cours.chiffre5.Text = "/"
                    calcul_en_cours.chiffre6.Text = "/"
                    calcul_en_cours.resultat3.Text = "/"
                    calcul_en_cours.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul_en_cours.total.Text = "/"
                    calcul_en_cours.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul_en_cours.m1.Text = nombrechiffre & " x"
                    calcul_en_cours.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul_en_cours.m3.Text = nombrechiffre & " x"
                        calcul_en_cours.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul_en_cours.m5.Text = nombrechiffre & " x"
                        calcul_en_cours.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third placement, tried only when neither side placement snapped: seat this piece 53
        ' pixels below a fixed odd piece, read on its b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle58_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window subtracts 53 from the vertical gap. A fixed piece at
                                ' Top 100, Left 200 has its slot at Top 153, Left 200. A drop at
                                ' Top 160, Left 195 gives gaps of 7 and -5, so it snaps and is
                                ' moved to exactly 153, 200.
                                If triangle58_6.Top - ctrl.Top - 53 <= 10 And triangle58_6.Top - ctrl.Top - 53 >= -10 And triangle58_6.Left - ctrl.Left <= 10 And triangle58_6.Left - ctrl.Left >= -10 Then
                                    ' Only couleur 3 or 4 accepts the b side.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' This value goes into chiffre2b, not chiffre4b, because
                                        ' here the piece above is the neighbour for the first row.
                                        chiffre2b = chiffreb
                                        triangle58_6.Top = ctrl.Top + 53
                                        triangle58_6.Left = ctrl.Left
                                        triangle58_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle58_6.Top = triangle58_1.Top
                                        triangle58_6.Left = triangle58_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second neighbour for the lower placement: a fixed odd piece 30 pixels to the left at
            ' the same Top. It is read on its d side with couleur 1 to 4, and its value is stored
            ' in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle58_6.Left - 30 = ctrl2.Left And triangle58_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle58_6.Top = triangle58_1.Top
                                            triangle58_6.Left = triangle58_1.Left
                                            triangle58_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Third neighbour: a fixed odd piece 30 pixels to the right, read on its g side with
            ' couleur 2 or 4, with its value stored in chiffre4g. This differs from the two side
            ' placements, whose third row uses the piece above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle58_6.Left + 30 = ctrl3.Left And triangle58_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle58_6.Top = triangle58_1.Top
                                            triangle58_6.Left = triangle58_1.Left
                                            triangle58_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Occupancy check again, reached only when neither side placement snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle58_6.Top = ctrl4.Top And triangle58_6.Left = ctrl4.Left And ctrl4.Name <> "triangle58_6" Then
                                    triangle58_6.Enabled = True
                                    triangle58_6.Top = triangle58_1.Top
                                    triangle58_6.Left = triangle58_1.Left
                                    triangle58_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the lower placement: chiffre2b is paired with chiffre1h, chiffre3d with
            ' chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul_en_cours As New calculseul
                calcul_en_cours.Show()
                If operation = 1 Then
                    calcul_en_cours.chiffre1.Text = chiffre2b
                    calcul_en_cours.chiffre2.Text = chiffre1h
                    calcul_en_cours.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul_en_cours.chiffre1.Text = chiffre2b
                        calcul_en_cours.chiffre2.Text = chiffre1h
                    Else
                        calcul_en_cours.chiffre1.Text = chiffre1h
                        calcul_en_cours.chiffre2.Text = chiffre2b
                    End If
                    calcul_en_cours.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_en_cours.chiffre1.Text = chiffre2b
                        calcul_en_cours.chiffre2.Text = chiffre1h
                    Else
                        calcul_en_cours.chiffre1.Text = chiffre1h
                        calcul_en_cours.chiffre2.Text = chiffre2b
                    End If
                    calcul_en_cours.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul_en_cours.chiffre1.Text = chiffre2b
                        calcul_en_cours.chiffre2.Text = chiffre1h
                    Else
                        calcul_en_cours.chiffre1.Text = chiffre1h
                        calcul_en_cours.chiffre2.Text = chiffre2b
                    End If
                    calcul_en_cours.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul_en_cours.chiffre3.Text = chiffre3d
                        calcul_en_cours.chiffre4.Text = chiffre1g
                        calcul_en_cours.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_en_cours.chiffre3.Text = chiffre3d
                            calcul_en_cours.chiffre4.Text = chiffre1g
                        Else
                            calcul_en_cours.chiffre3.Text = chiffre1g
                            calcul_en_cours.chiffre4.Text = chiffre3d
                        End If
                        calcul_en_cours.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_en_cours.chiffre3.Text = chiffre3d
                            calcul_en_cours.chiffre4.Text = chiffre1g
                        Else
                            calcul_en_cours.chiffre3.Text = chiffre1g
                            calcul_en_cours.chiffre4.Text = chiffre3d
                        End If
                        calcul_en_cours.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_en_cours.chiffre3.Text = chiffre3d
                            calcul_en_cours.chiffre4.Text = chiffre1g
                        Else
                            calcul_en_cours.chiffre3.Text = chiffre1g
                            calcul_en_cours.chiffre4.Text = chiffre3d
                        End If
                        calcul_en_cours.signe2.Text = ":"
                    End If
                End If
                ' The third row uses chiffre4g and chiffre1d, with the same ordering and random
                ' swap rules as the other rows.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul_en_cours.chiffre5.Text = chiffre4g
                        calcul_en_cours.chiffre6.Text = chiffre1d
                        calcul_en_cours.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul_en_cours.chiffre5.Text = chiffre4g
                            calcul_en_cours.chiffre6.Text = chiffre1d
                        Else
                            calcul_en_cours.chiffre5.Text = chiffre1d
                            calcul_en_cours.chiffre6.Text = chiffre4g
                        End If
                        calcul_en_cours.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_en_cours.chiffre5.Text = chiffre4g
                            calcul_en_cours.chiffre6.Text = chiffre1d
                        Else
                            calcul_en_cours.chiffre5.Text = chiffre1d
                            calcul_en_cours.chiffre6.Text = chiffre4g
                        End If
                        calcul_en_cours.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul_en_cours.chiffre5.Text = chiffre4g
                            calcul_en_cours.chiffre6.Text = chiffre1d
                        Else
                            calcul_en_cours.chiffre5.Text = chiffre1d
                            calcul_en_cours.chiffre6.Text = chiffre4g
                        End If
                        calcul_en_cours.signe3.Text = ":"
                    End If
                End If
                ' Blanking follows trd3 and trh3, in the same way as the other two placements.
                If trd3 = 0 Then
                    calcul_en_cours.chiffre3.Text = "/"
                    calcul_en_cours.chiffre4.Text = "/"
                    calcul_en_cours.resultat2.Text = "/"
                    calcul_en_cours.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul_en_cours.chiffre5.Text = "/"
                    calcul_en_cours.chiffre6.Text = "/"
                    calcul_en_cours.resultat3.Text = "/"
                    calcul_en_cours.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul_en_cours.total.Text = "/"
                    calcul_en_cours.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul_en_cours.m1.Text = nombrechiffre & " x"
                    calcul_en_cours.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul_en_cours.m3.Text = nombrechiffre & " x"
                        calcul_en_cours.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul_en_cours.m5.Text = nombrechiffre & " x"
                        calcul_en_cours.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' A release that snapped nowhere, including a drop at or below the height limit, returns
        ' the piece to triangle58_1's position. The piece stays enabled, since only a snap
        ' disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle58_6.Top = triangle58_1.Top
            triangle58_6.Left = triangle58_1.Left
        End If
        ' Only a completed placement, one that passed every colour and occupancy check, adds one
        ' to compteurtriangle and shows the new count in compteur. Rejected drops have already
        ' left through Exit Sub.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
