' Snaps a dragged triangle piece onto pieces already placed when the mouse is released, and turns
' each match into an arithmetic exercise. The handler looks for a placed piece whose edge lies
' within 10 pixels of where triangle30_5 was dropped, trying three directions in turn; a later
' direction is tried only when the earlier ones found nothing. After a snap it checks the exact
' neighbouring positions for more placed pieces. Colour codes and digits of the touching sides go
' through couleur_triangle and chiffrage via shared fields (couleur1 and couleur, chiffre and
' chiffreg/chiffred/chiffreh), so each name is set just before the call and the result is read
' just after. A match opens a calculseul window with up to three rows built from this piece's
' fixed digits and its neighbours' digits, and bumps a shared counter. A colour mismatch, an
' overlap or no match at all puts the piece back at triangle30_2's position.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle30_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle30_5.MouseUpEvent
        ' Button 2 is the right button. The piece is hidden and triangle30_6 is shown in front, and
        ' the snap checks below do not run for triangle30_5.
        If e.button = 2 Then
            triangle30_5.Visible = False
            triangle30_6.Visible = True
            triangle30_6.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A button code other than 1 or 2 still falls
        ' through to the snap checks, with _mouseDown left as it was.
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
        ' These are the digits on this piece's own three sides: g is 1, d is 4 and b is 9. Each
        ' one is paired in a calcul row with the digit read from the touching side of a neighbour.
        chiffre1g = 1
        chiffre1d = 4
        chiffre1b = 9

        ' Anchor search for the first direction, with the piece sitting to the right of the
        ' anchor. Names run triangle1_2 through triangle61_6 with even suffixes only; for example
        ' a=12, b=4 gives "triangle12_4". Because triangle30_5 has an odd suffix, it can never be
        ' its own anchor here.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Controls are found by Name among Panel1's direct children, so a piece outside
                ' Panel1 is never considered.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled piece counts as already placed, since this handler disables
                        ' triangle30_5 itself once it snaps. The Top test only accepts anchors
                        ' lying above socle1 by at least triangle1_1's height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from the 9th character drops the 8 letters of "triangle", so
                            ' "triangle12_4" becomes "coul12_4d", the name for the anchor's d
                            ' side. couleur1 must be set before couleur_triangle runs, because
                            ' couleur is tested right after.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The snap window is ±10 px on both axes around (ctrl.Left + 30,
                            ' ctrl.Top). Example: with the anchor at Left 200 and Top 100, a drop
                            ' at Left 237 gives 237 - 230 = 7 and is accepted, while Left 242
                            ' gives 12 and is rejected.
                            If triangle30_5.Top - ctrl.Top <= 10 And triangle30_5.Top - ctrl.Top >= -10 And triangle30_5.Left - (ctrl.Left + 30) <= 10 And triangle30_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d side accepts colour 3 or 4. The other checks use the same
                                ' scheme: a g side accepts 1 or 4 and an h side accepts 2 or 4, so
                                ' 4 fits every side.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre is set before chiffrage runs and chiffred is read
                                    ' right after. The value is copied into chiffre2d so that
                                    ' later chiffrage calls for other sides cannot overwrite it
                                    ' before row 1 is built.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved exactly onto the anchor's edge. The
                                    ' neighbour checks that follow use exact equality (Left ± 30,
                                    ' Top + 53), and they can only succeed from a snapped
                                    ' position.
                                    triangle30_5.Top = ctrl.Top
                                    triangle30_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The loop does not stop
                                    ' here, so a later anchor still inside the window, now
                                    ' measured from the snapped position, can move it again and
                                    ' overwrite chiffre2d.
                                    triangle30_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece returns to triangle30_2's
                                    ' coordinates and the drop is abandoned: no calcul window
                                    ' opens and the counter is not touched.
                                    triangle30_5.Top = triangle30_2.Top
                                    triangle30_5.Left = triangle30_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The right-hand neighbour must sit at exactly Left + 30 on the same Top. This scan has no
        ' socle1 condition. Example: with triangle30_5 snapped at Left 230, the neighbour must be
        ' at Left 260.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The g side of the neighbour is the one facing this piece's d
                                ' side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle30_5.Left + 30 = ctrl2.Left And triangle30_5.Top = ctrl2.Top Then
                                    ' A matching colour feeds this piece's d digit (4) into row 2
                                    ' of the calcul window, paired with the neighbour's g digit.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was disabled by the anchor snap, so it is
                                        ' re-enabled here before going back to triangle30_2's
                                        ' position; that keeps it draggable again.
                                        triangle30_5.Top = triangle30_2.Top
                                        triangle30_5.Left = triangle30_2.Left
                                        triangle30_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The neighbour below must sit exactly 53 px lower in the same column. Example: with
        ' triangle30_5 at Top 100, the neighbour must be at Top 153.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The h side of the piece below is the one that meets this piece's
                                ' b side, whose digit is 9.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle30_5.Top + 53 = ctrl3.Top And triangle30_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is the same field in all three blocks. Only
                                        ' the block that runs on this drop writes it, and that
                                        ' block's row 3 reads it.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle30_5.Top = triangle30_2.Top
                                        triangle30_5.Left = triangle30_2.Left
                                        triangle30_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check against placed odd-suffix pieces (triangleN_1, _3, _5). It runs even when
        ' no anchor matched. The name test is needed because triangle30_5 is itself odd-suffixed
        ' and may already be disabled here.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle30_5.Top = ctrl4.Top And triangle30_5.Left = ctrl4.Left And ctrl4.Name <> "triangle30_5" Then
                                ' Enabled is set to True both before and after the move, so the
                                ' piece always ends up draggable. The Exit Sub skips the calcul
                                ' window and the counter.
                                triangle30_5.Enabled = True
                                triangle30_5.Top = triangle30_2.Top
                                triangle30_5.Left = triangle30_2.Left
                                triangle30_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'affichage calcul triangle g

        If trg1 = 1 Then
            ' Row 1 is always filled when an anchor to the left matched. Rows 2 and 3 depend on
            ' trd1 and trh1. The window is shown before its labels are written.
            Dim calcul As New calculseul()
            calcul.Show()
            ' operation selects the exercise: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division. Any other value leaves the row labels as calculseul created them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger value goes first so the difference is not negative. Example:
                ' chiffre2d 3 against chiffre1g 1 shows "3 - 1", and chiffre2d 0 shows "1 - 0".
                ' Equal values take the Else branch, which displays the same thing.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2, each about half the time. Example: Rnd 0.7 gives 2.4, then 2, so chiffre1g
                ' is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For division the larger value is shown as the dividend, using the same ordering
                ' rule as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's g digit (chiffre3g) with this piece's d digit
            ' (chiffre1d, 4).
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' Row 3 pairs the lower neighbour's h digit (chiffre4h) with this piece's b digit
            ' (chiffre1b, 9).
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' A missing neighbour row is shown as "/" in all three boxes, and its result box is
            ' disabled so nothing can be typed there.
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
            ' total is disabled only when both extra rows are missing, which means a window with
            ' only one row has no total to fill in.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each row that exists gets the prefix nombrechiffre
            ' followed by " x". m1 and m2 always belong to row 1; m3–m6 are set only for rows that
            ' were found.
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

        'affichage calcul triangle d

        If trg1 = 0 Then
            ' Second direction, tried only when no anchor to the left matched: the piece sits to
            ' the left of the anchor, so its target Left is ctrl.Left - 30.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's g side is checked here because this piece's d side
                                ' (digit 4) is the one that touches it.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: with the anchor at Left 200, the target Left is 170, so
                                ' drops between Left 160 and 180 with Top within ±10 are accepted.
                                If triangle30_5.Top - ctrl.Top <= 10 And triangle30_5.Top - ctrl.Top >= -10 And triangle30_5.Left - (ctrl.Left - 30) <= 10 And triangle30_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle30_5.Top = ctrl.Top
                                        triangle30_5.Left = ctrl.Left - 30
                                        triangle30_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle30_5.Top = triangle30_2.Top
                                        triangle30_5.Left = triangle30_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' The left-hand neighbour must sit at exactly Left - 30. Its d side faces this piece's
            ' g side, so it must have colour 3 or 4, and its digit becomes chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle30_5.Left - 30 = ctrl2.Left And triangle30_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle30_5.Top = triangle30_2.Top
                                            triangle30_5.Left = triangle30_2.Left
                                            triangle30_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' The neighbour below is checked exactly as in the first direction: Top + 53, same
            ' Left, h colour 2 or 4. The result is recorded in trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle30_5.Top + 53 = ctrl3.Top And triangle30_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle30_5.Top = triangle30_2.Top
                                            triangle30_5.Left = triangle30_2.Left
                                            triangle30_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated after this block's snap, so a piece moved onto a
            ' placed odd-suffix piece is sent back before any window opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle30_5.Top = ctrl4.Top And triangle30_5.Left = ctrl4.Left And ctrl4.Name <> "triangle30_5" Then
                                    triangle30_5.Enabled = True
                                    triangle30_5.Top = triangle30_2.Top
                                    triangle30_5.Left = triangle30_2.Left
                                    triangle30_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows in this direction: the anchor's g digit against 4, the left neighbour's d digit
            ' against 1, and the lower neighbour's h digit against 9.
            If trg2 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If

                End If
                If trh2 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)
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
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        'affichage calcul triangle h

        If trg1 = 0 And trg2 = 0 Then
            ' Third direction, tried only when neither side anchor matched: the piece sits
            ' directly above the anchor, at ctrl.Top - 53. The test adds 53 before comparing.
            ' Example: with the anchor at Top 300, a drop at Top 240 gives 240 - 300 + 53 = -7,
            ' which is accepted.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor's h side meets this piece's b side, so row 1 pairs
                                ' chiffre2h with 9.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                If triangle30_5.Top - ctrl.Top + 53 <= 10 And triangle30_5.Top - ctrl.Top + 53 >= -10 And triangle30_5.Left - ctrl.Left <= 10 And triangle30_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle30_5.Top = ctrl.Top - 53
                                        triangle30_5.Left = ctrl.Left
                                        triangle30_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle30_5.Top = triangle30_2.Top
                                        triangle30_5.Left = triangle30_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next

            Next

            ' The left-hand neighbour at exactly Left - 30 is checked on its d side, and its digit
            ' goes into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle30_5.Left - 30 = ctrl2.Left And triangle30_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle30_5.Top = triangle30_2.Top
                                            triangle30_5.Left = triangle30_2.Left
                                            triangle30_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The right-hand neighbour at exactly Left + 30 is checked on its g side. It also sets
            ' trd3, not trh3, while its digit goes into chiffre3g, which this block's rows do not
            ' display.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle30_5.Left + 30 = ctrl3.Left And triangle30_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle30_5.Top = triangle30_2.Top
                                            triangle30_5.Left = triangle30_2.Left
                                            triangle30_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check after the third snap. Like the others, it restores Enabled and the
            ' start position, then exits before the window and the counter.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle30_5.Top = ctrl4.Top And triangle30_5.Left = ctrl4.Left And ctrl4.Name <> "triangle30_5" Then
                                    triangle30_5.Enabled = True
                                    triangle30_5.Top = triangle30_2.Top
                                    triangle30_5.Left = triangle30_2.Left
                                    triangle30_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows in this direction: the lower anchor's h digit against 9, then chiffre3d against
            ' 1. trh3 is only ever reset in this handler, so row 3 of this window always shows
            ' "/".
            If trg3 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)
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
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The counter goes up once per successful snap, whichever direction matched, and compteur
        ' shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no direction matched, the piece returns to triangle30_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle30_5.Top = triangle30_2.Top
            triangle30_5.Left = triangle30_2.Left
        End If
    End Sub
End Class
