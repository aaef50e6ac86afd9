' Handles the release of the draggable piece triangle48_3 on the board in Panel1. A left release
' tries to fit the piece against a triangle already fixed on the board, in a set order: first just
' to the right of it, then to its left, then above it. couleur_triangle reports whether the
' touching edges may meet, and chiffrage supplies the number on the other piece's edge. After a
' snap, exact-contact neighbours beside and below are checked the same way, and an exact overlap
' with an odd-suffixed fixed piece cancels the move. A successful fit opens a calculseul form with
' one sum per touching edge and bumps the counter; any rejection sends the piece back to
' triangle48_2's coordinates.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every step talks through form-level fields. couleur1 or chiffre names the edge to look up,
    ''' and couleur or chiffred/chiffreg/chiffreh are read back right after the call. The tr* flags
    ''' record which edges touched, so the calculation form can be filled once all scans are done.
    ''' </summary>
    Private Sub triangle48_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle48_3.MouseUpEvent
        ' Button values 2 and 1 are the right and left mouse buttons. A right click brings
        ' triangle48_4 to the front, and the handler leaves here, so the placement checks below do
        ' not run for triangle48_3.
        If e.button = 2 Then
            triangle48_3.Visible = False
            triangle48_4.Visible = True
            Call triangle48_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; any other button leaves it as it was and still
        ' runs the placement checks.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on every release so that a previous drop never leaks into
        ' this one. Within each attempt (1, 2, 3), trg marks the contact with the anchor piece,
        ' trd a side neighbour and trh a neighbour below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed edge numbers for this piece: 4, 2 and 7. Each is the second operand of
        ' the sum for its side: chiffre1g pairs with another piece's d edge, chiffre1d with a g
        ' edge, and chiffre1b with an h edge.
        chiffre1g = 4
        chiffre1d = 2
        chiffre1b = 7
        ' Builds every even-suffixed name from triangle1_2 to triangle61_6 (61 × 3 = 183 names)
        ' and compares each against every control in Panel1. Only these pieces can act as anchors.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is how a fixed piece is recognised. The Top test keeps
                        ' out any piece whose top is not at least one triangle1_1 height above
                        ' socle1's top.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "12_4" and couleur1 becomes "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' The piece must lie within 10 pixels both ways of the slot 30 pixels
                            ' right of the anchor. Example: anchor at Top 100, Left 200 gives a
                            ' slot at Left 230. A piece dropped at Top 106, Left 222 differs by 6
                            ' and -8, so it snaps to Top 100, Left 230.
                            If triangle48_3.Top - ctrl.Top <= 10 And triangle48_3.Top - ctrl.Top >= -10 And triangle48_3.Left - (ctrl.Left + 30) <= 10 And triangle48_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side the anchor's d edge is accepted only for colour
                                ' codes 1 and 4.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle48_3.Top = ctrl.Top
                                    triangle48_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as fixed, which is the same
                                    ' test the scans use. The neighbour and overlap checks below
                                    ' can then treat it as placed.
                                    triangle48_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' With the wrong colour the piece returns to triangle48_2's
                                    ' coordinates. The handler stops at once, so the counter is
                                    ' unchanged and no calculation form opens.
                                    triangle48_3.Top = triangle48_2.Top
                                    triangle48_3.Left = triangle48_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' Once snapped, the piece sits on exact coordinates, so a right-hand neighbour must match
        ' exactly: its Left equals this piece's Left + 30 and its Top is the same. No tolerance is
        ' applied.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g edge is the one touching this side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle48_3.Left + 30 = ctrl2.Left And triangle48_3.Top = ctrl2.Top Then
                                    ' All four colour codes pass here, so only a code outside 1 to
                                    ' 4 rejects the neighbour.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was disabled when it snapped, so it is
                                        ' re-enabled as it is sent back. Otherwise the scans would
                                        ' still count it as a fixed piece away from the board.
                                        triangle48_3.Top = triangle48_2.Top
                                        triangle48_3.Left = triangle48_2.Left
                                        triangle48_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' A neighbour directly below sits exactly 53 pixels lower at the same Left.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                If triangle48_3.Top + 53 = ctrl3.Top And triangle48_3.Left = ctrl3.Left Then
                                    ' The neighbour's h edge is accepted only for colour codes 3
                                    ' and 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle48_3.Top = triangle48_2.Top
                                        triangle48_3.Left = triangle48_2.Left
                                        triangle48_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The odd suffixes 1, 3 and 5 are checked for exact overlap. Any fixed piece at exactly
        ' this piece's Top and Left cancels the drop, even after the edge checks passed.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle48_3 has an odd suffix itself, and after snapping it is
                            ' disabled at its own position. Without the name test it would always
                            ' reject itself.
                            If triangle48_3.Top = ctrl4.Top And triangle48_3.Left = ctrl4.Left And ctrl4.Name <> "triangle48_3" Then
                                triangle48_3.Enabled = True
                                triangle48_3.Top = triangle48_2.Top
                                triangle48_3.Left = triangle48_2.Left
                                triangle48_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then

            ' Each successful fit creates a new calculseul form. Show is modeless, so it returns
            ' at once and the form's fields can be filled afterwards.
            Dim calcul1 As New calculseul
            calcul1.Show()

            ' The operation codes map to the signs shown: 1 "+", 2 "-", 3 "x", 4 ":". The first
            ' row pairs the anchor's d number with chiffre1g.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger number goes first; for example, 3 against chiffre1g 4 displays as "4
                ' - 3". When the two are equal, the Else branch shows chiffre1g first.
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
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd + 1) is 1 or 2. For example, 0.7
                ' gives Int(2.4) = 2, which swaps the factors.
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
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = ":"
            End If
            ' The second row is filled only when a right-hand neighbour touched. It pairs that
            ' neighbour's g number with chiffre1d.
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
            ' The third row is filled only when a neighbour below touched. It pairs its h number
            ' with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If

                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If

            ' A missing side neighbour leaves the second row as slashes, and its result box is
            ' disabled so nothing can be entered there.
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
            ' With only the first row in use, there is nothing to add up, so the total box is also
            ' blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label gets a prefix; for example,
            ' nombrechiffre 3 gives "3 x". Labels m3 to m6 get it only when their rows are in use.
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
        ' The second attempt runs only if the first found no anchor. It places the piece 30 pixels
        ' to the left of a fixed piece, so the anchor's g edge meets this piece's d side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' This is the mirror of the first tolerance test; the slot is at
                                ' the anchor's Left − 30. Example: anchor Left 200 gives slot 170,
                                ' and a drop at Left 177 differs by 7 and snaps.
                                If triangle48_3.Top - ctrl.Top <= 10 And triangle48_3.Top - ctrl.Top >= -10 And triangle48_3.Left - (ctrl.Left - 30) <= 10 And triangle48_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Any colour code from 1 to 4 is accepted for the anchor's g
                                    ' edge.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle48_3.Top = ctrl.Top
                                        triangle48_3.Left = ctrl.Left - 30
                                        triangle48_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle48_3.Top = triangle48_2.Top
                                        triangle48_3.Left = triangle48_2.Left
                                        ' A rejection here works like the first attempt: back to
                                        ' triangle48_2's coordinates, no counter change and no
                                        ' form.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece now on the anchor's left, the side neighbour to check is the one
            ' exactly 30 pixels further left. Its d edge meets chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle48_3.Left - 30 = ctrl2.Left And triangle48_3.Top = ctrl2.Top Then
                                        ' That neighbour's d edge is accepted only for colour
                                        ' codes 1 and 4, matching the rule of the first attempt.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle48_3.Top = triangle48_2.Top
                                            triangle48_3.Left = triangle48_2.Left
                                            ' The piece is re-enabled as it goes back because the
                                            ' snap had disabled it.
                                            triangle48_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The check below is the same as in the first attempt: Top + 53 and the same Left,
            ' with h colours 3 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle48_3.Top + 53 = ctrl3.Top And triangle48_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle48_3.Top = triangle48_2.Top
                                            triangle48_3.Left = triangle48_2.Left
                                            triangle48_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check repeats here, because this attempt may have moved the piece onto a
            ' different slot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle48_3.Top = ctrl4.Top And triangle48_3.Left = ctrl4.Left And ctrl4.Name <> "triangle48_3" Then
                                    triangle48_3.Enabled = True
                                    triangle48_3.Top = triangle48_2.Top
                                    triangle48_3.Left = triangle48_2.Left
                                    triangle48_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()

                ' Here the first row pairs the anchor's g number with chiffre1d, since the piece
                ' touches the anchor on that side.
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger number is placed first, as before; for example, 5 against
                    ' chiffre1d 2 shows "5 - 2".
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
                    ' This is the same coin toss as the other multiplication rows: 1 keeps the
                    ' order and 2 swaps it.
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

                ' The second row pairs the left neighbour's d number with chiffre1g.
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
                ' The third row is the same as in the first form: the h number from below against
                ' chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If

                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' Rows with no neighbour are blanked and disabled, as in the first form.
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
                ' The multiplier prefixes follow the same rule as in the first form, keyed on trd2
                ' and trh2.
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
        ' The third attempt runs only if both earlier attempts failed. It places the piece
        ' directly above a fixed piece, so the anchor's h edge meets this piece's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                ' Adding 53 makes the test read "Top is within 10 pixels of the
                                ' anchor's Top − 53". Example: anchor Top 300 and a drop at Top
                                ' 245 give 245 − 300 + 53 = −2, so the piece snaps to Top 247.
                                If triangle48_3.Top - ctrl.Top + 53 <= 10 And triangle48_3.Top - ctrl.Top + 53 >= -10 And triangle48_3.Left - ctrl.Left <= 10 And triangle48_3.Left - ctrl.Left >= -10 Then
                                    ' The anchor's h edge is accepted only for colour codes 3 and
                                    ' 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle48_3.Top = ctrl.Top - 53
                                        triangle48_3.Left = ctrl.Left
                                        triangle48_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle48_3.Top = triangle48_2.Top
                                        triangle48_3.Left = triangle48_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Sitting above the anchor, the piece may also touch a left neighbour, which must lie
            ' exactly 30 pixels to its left with the same Top. That neighbour's d edge is checked
            ' with colours 1 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle48_3.Left - 30 = ctrl2.Left And triangle48_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle48_3.Top = triangle48_2.Top
                                            triangle48_3.Left = triangle48_2.Left
                                            triangle48_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right-hand neighbour is checked against its g edge with all four colour codes
            ' accepted, like the right-hand check of the first attempt.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle48_3.Left + 30 = ctrl3.Left And triangle48_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle48_3.Top = triangle48_2.Top
                                            triangle48_3.Left = triangle48_2.Left
                                            triangle48_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated for the slot above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle48_3.Top = ctrl4.Top And triangle48_3.Left = ctrl4.Left And ctrl4.Name <> "triangle48_3" Then
                                    triangle48_3.Enabled = True
                                    triangle48_3.Top = triangle48_2.Top
                                    triangle48_3.Left = triangle48_2.Left
                                    triangle48_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()

                ' The first row pairs the anchor's h number with chiffre1b, since the contact is
                ' on the bottom side.
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger number goes first; for example, 9 against chiffre1b 7 gives "9 -
                    ' 7".
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If

                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"

                End If


                ' The second row pairs chiffre3d with chiffre1g when trd3 is set.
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

                ' The third row is filled only if trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If

                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' Unused rows are blanked and disabled, as in the other two forms.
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
                ' The multiplier prefixes follow the same rule as in the other forms, keyed on
                ' trd3 and trh3.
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

        ' At most one attempt can set its trg flag, so each accepted drop adds exactly 1 to
        ' compteurtriangle, and compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no anchor lined up within tolerance at all, the piece simply returns to
        ' triangle48_2's coordinates, and no form is opened.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle48_3.Top = triangle48_2.Top
            triangle48_3.Left = triangle48_2.Left
        End If
    End Sub

End Class
