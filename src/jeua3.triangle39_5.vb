' Handles the mouse release on the draggable piece triangle39_5: it tries to snap the piece next
' to an already placed piece, checks that the touching edges carry compatible colour codes, and
' then opens a calculseul window filled with the number pairs formed by the matched edges. Three
' placements are tried in order: to the right of an anchor, to its left, then above it. Each later
' attempt runs only when the earlier ones found no anchor. The code sets couleur1 or chiffre to an
' edge name, calls couleur_triangle or chiffrage, and then reads couleur or
' chiffreg/chiffred/chiffreh. The trg/trd/trh flags record which edges matched. A rejected drop
' sends the piece back to where triangle39_2 sits, and an accepted one disables the piece and
' increments the placed-piece counter.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle39_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle39_5.MouseUpEvent
        ' The right button (2) hides this piece and brings triangle39_6 to the front. The placement
        ' checks below do not run for triangle39_5.
        If e.button = 2 Then
            triangle39_5.Visible = False
            triangle39_6.Visible = True
            triangle39_6.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any button other than 2 still runs all the
        ' placement checks below, with _mouseDown left as it was.
        If e.button = 1 Then _mouseDown = False
        ' All nine flags are cleared on every drop, so they describe only this drop. The digit
        ' after the letters names the attempt (1 right, 2 left, 3 above). trg marks the anchor
        ' found, trd a sideways neighbour and trh a neighbour below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this piece's three edges. chiffre1g is paired with a
        ' neighbour's d number, chiffre1d with a g number and chiffre1b with an h number when the
        ' sums are built for calculseul.
        chiffre1g = 9
        chiffre1d = 3
        chiffre1b = 6
        ' Attempt 1 walks the names triangle1_2 through triangle61_6 using only the even second
        ' indexes. That gives 61 × 3 = 183 names, and each name costs a full pass over
        ' Panel1.Controls to find the control with that name.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed, because a piece is disabled once
                        ' it is snapped. The anchor must also lie above socle1's top by more than
                        ' one piece height (triangle1_1.Height). The neighbour searches further
                        ' down apply no such height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so for
                            ' triangle39_2 this builds "coul39_2d". That is the name of the d-edge
                            ' colour code that couleur_triangle looks up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is ±10 pixels around the slot 30 pixels right of the
                            ' anchor. Example: an anchor at Top 200, Left 100 and a drop at Top
                            ' 205, Left 140 give 205 - 200 = 5 and 140 - 130 = 10. Both are inside
                            ' the window, so the piece snaps to Top 200, Left 130.
                            If triangle39_5.Top - ctrl.Top <= 10 And triangle39_5.Top - ctrl.Top >= -10 And triangle39_5.Left - (ctrl.Left + 30) <= 10 And triangle39_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d edge must show code 3 or 4. Any other code
                                ' rejects the drop at once and ends the handler, even if another
                                ' anchor later in the scan would have matched.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage has just been given the d-edge name in chiffre,
                                    ' and chiffred is read back as the anchor's number for the
                                    ' first row of the calculation.
                                    chiffre2d = chiffred
                                    triangle39_5.Top = ctrl.Top
                                    triangle39_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is how every
                                    ' scan in this handler recognises placed pieces. Each later
                                    ' rejection sets Enabled back to True.
                                    triangle39_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The position of triangle39_2 is the return spot for this
                                    ' piece on every rejection.
                                    triangle39_5.Top = triangle39_2.Top
                                    triangle39_5.Left = triangle39_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This is the second check of attempt 1. A placed piece exactly 30 pixels to the right, at
        ' the same Top, must show a g-edge code of 2 or 4. If no piece is there, trd1 stays 0,
        ' which is allowed and only blanks the second row.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is enough here because the piece has just been
                                ' snapped to coordinates taken from the anchor.
                                If triangle39_5.Left + 30 = ctrl2.Left And triangle39_5.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle39_5.Top = triangle39_2.Top
                                        triangle39_5.Left = triangle39_2.Left
                                        ' Re-enabling undoes the Enabled = False set at snapping,
                                        ' so the piece can be dragged again after it is sent back.
                                        triangle39_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The third check requires a placed piece exactly 53 pixels below, at the same Left, to
        ' show an h-edge code of 1 or 4. Its number is kept in chiffre4h for the third row.
        If trg1 = 1 Then


            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' The 53-pixel vertical step is the row offset used throughout
                                ' this handler, just as 30 pixels is the sideways offset.
                                If triangle39_5.Top + 53 = ctrl3.Top And triangle39_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle39_5.Top = triangle39_2.Top
                                        triangle39_5.Left = triangle39_2.Left
                                        triangle39_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' The overlap check runs whether or not the piece snapped. Any placed piece with an odd
        ' second index at exactly the current position means the slot is taken, so the drop is
        ' undone.
        For h = 1 To 61
            ' The indexes 1, 3 and 5 cover the odd-numbered pieces. This piece is one of them, so
            ' the name test below keeps the now disabled triangle39_5 from matching itself.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle39_5.Top = ctrl4.Top And triangle39_5.Left = ctrl4.Left And ctrl4.Name <> "triangle39_5" Then
                                ' Enabled is set to True both before and after the move back, and
                                ' the piece ends up draggable either way.
                                triangle39_5.Enabled = True
                                triangle39_5.Top = triangle39_2.Top
                                triangle39_5.Left = triangle39_2.Left
                                triangle39_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A calculseul window opens only after a successful snap. It is shown first and then its
        ' labels are filled in from the numbers gathered above.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul()
            calcul1.Show()
            ' operation selects the sign: 1 adds, 2 subtracts, 3 multiplies and 4 divides. For 2
            ' and 4 the greater value by > goes first; for example, chiffre2d = 4 with chiffre1g =
            ' 9 shows 9 - 4. Addition keeps the anchor first, and multiplication picks the order
            ' at random.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            Else : If operation = 2 Then
                    If chiffre2d > chiffre1g Then
                        calcul1.chiffre1.Text = chiffre2d
                        calcul1.chiffre2.Text = chiffre1g
                    Else
                        calcul1.chiffre1.Text = chiffre1g
                        calcul1.chiffre2.Text = chiffre2d
                    End If

                    calcul1.signe1.Text = "-"
                Else : If operation = 3 Then
                        Randomize()
                        ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int
                        ' gives 1 or 2 with equal chance. The result only decides which operand is
                        ' shown first.
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul1.chiffre1.Text = chiffre2d
                            calcul1.chiffre2.Text = chiffre1g
                        Else
                            calcul1.chiffre1.Text = chiffre1g
                            calcul1.chiffre2.Text = chiffre2d
                        End If
                        calcul1.signe1.Text = "x"
                    Else : If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                calcul1.chiffre1.Text = chiffre2d
                                calcul1.chiffre2.Text = chiffre1g
                            Else
                                calcul1.chiffre1.Text = chiffre1g
                                calcul1.chiffre2.Text = chiffre2d
                            End If
                            ' The colon is the division sign shown to the player. The larger
                            ' operand goes first, as in the subtraction case.
                            calcul1.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' The second row pairs the right neighbour's g number (chiffre3g) with this piece's d
            ' number, following the same per-operation ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                Else : If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calcul1.chiffre3.Text = chiffre3g
                            calcul1.chiffre4.Text = chiffre1d
                        Else
                            calcul1.chiffre3.Text = chiffre1d
                            calcul1.chiffre4.Text = chiffre3g
                        End If
                        calcul1.signe2.Text = "-"
                    Else : If operation = 3 Then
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
                        Else : If operation = 4 Then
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
                    End If
                End If
            End If

            ' The third row pairs the number of the piece below (chiffre4h) with this piece's b
            ' number (chiffre1b).
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                Else : If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = "-"

                    Else : If operation = 3 Then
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
                        Else : If operation = 4 Then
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
                    End If
                End If
            End If

            ' When a neighbour is missing, its row is filled with "/" placeholders and the answer
            ' box is disabled, so only rows holding a real pair can be answered.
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
            ' When only the first row is present there is nothing to total, so the total box is
            ' blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label gets nombrechiffre & " x" as a prefix.
            ' Rows 1–2 always get it here because trg1 is 1, while the other rows get it only when
            ' their neighbour was found.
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
        ' Attempt 2 runs only when no anchor was found on the right. It looks for a placed piece
        ' whose g edge touches this piece from the right, placing this piece 30 pixels to its
        ' left.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the anchor's g edge is looked up, unlike the d edge in
                                ' attempt 1, because the anchor now lies on the other side of the
                                ' piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This mirrors the first window, with the slot at ctrl.Left - 30.
                                ' Example: an anchor at Left 100 and a drop at Left 75 give 75 -
                                ' 70 = 5, which is inside ±10, so Left becomes 70.
                                If triangle39_5.Top - ctrl.Top <= 10 And triangle39_5.Top - ctrl.Top >= -10 And triangle39_5.Left - (ctrl.Left - 30) <= 10 And triangle39_5.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle39_5.Top = ctrl.Top
                                        triangle39_5.Left = ctrl.Left - 30
                                        triangle39_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this attempt, and this handler
                                        ' never clears it.
                                        gauche = 1
                                    Else
                                        triangle39_5.Top = triangle39_2.Top
                                        triangle39_5.Left = triangle39_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next


            ' The neighbour check for attempt 2 looks for a placed piece at the piece's Left - 30
            ' whose d edge shows 3 or 4. Its number goes to chiffre3d and sets trd2.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle39_5.Left - 30 = ctrl2.Left And triangle39_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle39_5.Top = triangle39_2.Top
                                            triangle39_5.Left = triangle39_2.Left
                                            triangle39_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This below-neighbour check is the same as in attempt 1: 53 pixels down and h code 1
            ' or 4, with the number stored in chiffre4h and trh2 set.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle39_5.Top + 53 = ctrl3.Top And triangle39_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle39_5.Top = triangle39_2.Top
                                            triangle39_5.Left = triangle39_2.Left
                                            triangle39_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap check is repeated for the attempt-2 position, with the same
            ' self-exclusion by name.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle39_5.Top = ctrl4.Top And triangle39_5.Left = ctrl4.Left And ctrl4.Name <> "triangle39_5" Then
                                    triangle39_5.Enabled = True
                                    triangle39_5.Top = triangle39_2.Top
                                    triangle39_5.Left = triangle39_2.Left
                                    triangle39_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The attempt-2 window's first row pairs the anchor's g number (chiffre2g) with this
            ' piece's d number, chiffre1d.
            If trg2 = 1 Then

                Dim calcul2 As New calculseul()
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                Else : If operation = 2 Then
                        ' For subtraction the greater of chiffre2g and chiffre1d goes into
                        ' chiffre1. Example: chiffre2g = 7 against chiffre1d = 3 shows 7 - 3.
                        If chiffre2g > chiffre1d Then
                            calcul2.chiffre1.Text = chiffre2g
                            calcul2.chiffre2.Text = chiffre1d
                        Else
                            calcul2.chiffre1.Text = chiffre1d
                            calcul2.chiffre2.Text = chiffre2g
                        End If

                        calcul2.signe1.Text = "-"
                    Else : If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul2.chiffre1.Text = chiffre2g
                                calcul2.chiffre2.Text = chiffre1d
                            Else
                                calcul2.chiffre1.Text = chiffre1d
                                calcul2.chiffre2.Text = chiffre2g
                            End If
                            calcul2.signe1.Text = "x"
                        Else : If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calcul2.chiffre1.Text = chiffre2g
                                    calcul2.chiffre2.Text = chiffre1d
                                Else
                                    calcul2.chiffre1.Text = chiffre1d
                                    calcul2.chiffre2.Text = chiffre2g
                                End If
                                calcul2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' The second row pairs chiffre3d from the neighbour with this piece's chiffre1g,
                ' following the same ordering rules as the first row.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    Else : If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul2.chiffre3.Text = chiffre3d
                                calcul2.chiffre4.Text = chiffre1g
                            Else
                                calcul2.chiffre3.Text = chiffre1g
                                calcul2.chiffre4.Text = chiffre3d
                            End If
                            calcul2.signe2.Text = "-"
                        Else : If operation = 3 Then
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
                            Else : If operation = 4 Then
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
                        End If
                    End If
                End If

                ' The third row again uses the piece below: chiffre4h against chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    Else : If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul2.chiffre5.Text = chiffre4h
                                calcul2.chiffre6.Text = chiffre1b
                            Else
                                calcul2.chiffre5.Text = chiffre1b
                                calcul2.chiffre6.Text = chiffre4h
                            End If
                            calcul2.signe3.Text = "-"

                        Else : If operation = 3 Then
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
                            Else : If operation = 4 Then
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
                        End If
                    End If
                End If

                ' Rows without a neighbour become "/" placeholders with their answer box disabled,
                ' exactly as in attempt 1.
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
                ' If neither extra row exists, the total box is also blanked and disabled.
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' The nombrechiffre prefixes are applied only to the rows that hold a real pair.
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
        ' Attempt 3 runs only when neither sideways attempt found an anchor. It places the piece
        ' 53 pixels above a placed piece whose h edge shows code 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Top - ctrl.Top + 53 measures the distance from the slot 53
                                ' pixels above the anchor. Example: an anchor at Top 300 and a
                                ' drop at Top 250 give 250 - 300 + 53 = 3, which is inside ±10, so
                                ' Top becomes 247.
                                If triangle39_5.Top - ctrl.Top + 53 <= 10 And triangle39_5.Top - ctrl.Top + 53 >= -10 And triangle39_5.Left - ctrl.Left <= 10 And triangle39_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is the anchor's h number, and it becomes the
                                        ' first operand paired with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle39_5.Top = ctrl.Top - 53
                                        triangle39_5.Left = ctrl.Left
                                        triangle39_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle39_5.Top = triangle39_2.Top
                                        triangle39_5.Left = triangle39_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Once attempt 3 has snapped, a placed piece 30 pixels to the left must show a d-edge
            ' code of 3 or 4. Its number goes to chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle39_5.Left - 30 = ctrl2.Left And triangle39_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle39_5.Top = triangle39_2.Top
                                            triangle39_5.Left = triangle39_2.Left
                                            triangle39_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A placed piece 30 pixels to the right must show a g-edge code of 2 or 4. A match
            ' there also sets trd3 to 1.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle39_5.Left + 30 = ctrl3.Left And triangle39_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle39_5.Top = triangle39_2.Top
                                            triangle39_5.Left = triangle39_2.Left
                                            triangle39_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap check is repeated for the attempt-3 position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_5.Top = ctrl4.Top And triangle39_5.Left = ctrl4.Left And ctrl4.Name <> "triangle39_5" Then
                                    triangle39_5.Enabled = True
                                    triangle39_5.Top = triangle39_2.Top
                                    triangle39_5.Left = triangle39_2.Left
                                    triangle39_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The attempt-3 window's first row pairs the anchor's h number, chiffre2h, with this
            ' piece's b number, chiffre1b.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul()
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                Else : If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            calcul3.chiffre1.Text = chiffre2h
                            calcul3.chiffre2.Text = chiffre1b
                        Else
                            calcul3.chiffre1.Text = chiffre1b
                            calcul3.chiffre2.Text = chiffre2h
                        End If

                        calcul3.signe1.Text = "-"
                    Else : If operation = 3 Then
                            ' As in the other attempts, the product's operand order is chosen at
                            ' random and does not change the value.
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
                        Else : If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    calcul3.chiffre1.Text = chiffre2h
                                    calcul3.chiffre2.Text = chiffre1b
                                Else
                                    calcul3.chiffre1.Text = chiffre1b
                                    calcul3.chiffre2.Text = chiffre2h
                                End If
                                calcul3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' The second row is built from chiffre3d and chiffre1g whenever trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    Else : If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul3.chiffre3.Text = chiffre3d
                                calcul3.chiffre4.Text = chiffre1g
                            Else
                                calcul3.chiffre3.Text = chiffre1g
                                calcul3.chiffre4.Text = chiffre3d
                            End If
                            calcul3.signe2.Text = "-"
                        Else : If operation = 3 Then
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
                            Else : If operation = 4 Then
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
                        End If
                    End If
                End If
                ' The third row is built from chiffre4h and chiffre1b whenever trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    Else : If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul3.chiffre5.Text = chiffre4h
                                calcul3.chiffre6.Text = chiffre1b
                            Else
                                calcul3.chiffre5.Text = chiffre1b
                                calcul3.chiffre6.Text = chiffre4h
                            End If

                            calcul3.signe3.Text = "-"
                        Else : If operation = 3 Then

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
                            Else : If operation = 4 Then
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
                        End If
                    End If
                End If
                ' Missing rows become "/" placeholders with their answer box disabled.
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
                ' If neither extra row exists, the total box is disabled.
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                ' When chiffremultiple is 1, the multiplier prefix is added to the row 1–2 labels
                ' and to any row whose flag is set.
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
        ' Each accepted drop adds one to compteurtriangle, which is then shown in compteur.
        ' Rejected drops leave through Exit Sub before reaching this point, so they are not
        ' counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no attempt found an anchor, the piece returns to triangle39_2's position. It is
        ' still enabled, because only a successful snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle39_5.Top = triangle39_2.Top
            triangle39_5.Left = triangle39_2.Left


        End If

    End Sub

End Class
