' Handles releasing the draggable triangle piece triangle24_6 on Panel1. It tries to snap the
' piece next to, or under, a piece that is already placed, and checks that the touching edges have
' accepted colours. For each accepted drop it opens a calculseul form filled with arithmetic
' pairs. Any disabled control named triangle<n>_<m> counts as placed, and a snapped piece is
' disabled in turn. Lookups go through shared fields: couleur1 or chiffre is set, couleur_triangle
' or chiffrage is called, and couleur, chiffred, chiffreg or chiffreb is read right after. Three
' placement attempts run in order (right of a placed piece, left of it, below it), each only if
' the earlier ones did not snap; a rejected drop moves the piece back to triangle24_1's position.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle24_6. The drop ends in one of three ways: the piece
    ''' is sent back to triangle24_1's position; the piece is snapped and disabled with a calculseul
    ''' form opened; or, on a right-button release, the piece is swapped for triangle24_1. Only the
    ''' snapped path reaches the counter update at the end.
    ''' </summary>
    Private Sub triangle24_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle24_6.MouseUpEvent
        ' A right-button release swaps this control for triangle24_1 and returns here. The drop
        ' logic below runs only for other buttons.
        If e.button = 2 Then
            triangle24_6.Visible = False
            triangle24_1.Visible = True
            ' BringToFront moves triangle24_1 to the top of its container's z-order, so
            ' overlapping pieces do not hide it after the swap.
            triangle24_1.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears the drag flag. A middle-button release leaves
        ' _mouseDown as it was but still runs all the drop logic below.
        If e.button = 1 Then _mouseDown = False
        ' These nine flags record, for placement attempts 1 to 3, whether the main snap (trg), the
        ' first neighbour check (trd) and the second neighbour check (trh) succeeded. Every later
        ' block decides what to run and what to show from them, so they are cleared at the start
        ' of each drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The edge numbers of this piece are fixed: 4 on its g side, 6 on its d side and 9 on its
        ' h side. Each exercise row pairs one of them with the number read from the touching edge
        ' of a neighbour.
        chiffre1g = 4
        chiffre1d = 6
        chiffre1h = 9
        ' Attempt 1 walks every name from triangle1_1 to triangle61_5 with an odd second index,
        ' which makes 183 candidate names. Because triangle24_6 has the even index 6, it can never
        ' match itself in this scan.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' The name is rebuilt for each index pair and compared against every control in
                ' Panel1.Controls. This loop alone therefore makes 183 full passes over the
                ' panel's controls.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate counts only if it is disabled, which is how placed pieces
                        ' are marked. It also counts only while this piece's Top is above
                        ' socle1.Top minus triangle1_1.Height. For example, with socle1.Top at 500
                        ' and a height of 53, a drop with Top of 447 or more finds nothing here.
                        If ctrl.Enabled = False And triangle24_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the index part, so triangle3_5 gives the key coul3_5d. A length of
                            ' 12 covers the longest suffix, such as 61_5.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop matches if it lies within 10 pixels, in each direction, of
                            ' a spot 30 pixels right of the placed piece at the same Top. Example:
                            ' a placed piece at Left 200, Top 100 and a drop at Left 236, Top 95
                            ' give differences of 6 and -5, so the piece snaps to Left 230, Top
                            ' 100.
                            If triangle24_6.Top - ctrl.Top <= 10 And triangle24_6.Top - ctrl.Top >= -10 And
                                (triangle24_6.Left) - (ctrl.Left + 30) <= 10 And (triangle24_6.Left) - (ctrl.Left + 30) >= -10 Then
                                ' The placed piece's d edge touches this piece's g edge, so colour
                                ' 2 or 4 accepts the join. Any other colour sends the piece back
                                ' and ends the handler without opening a form or counting.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre is given the same key as couleur1, so the number
                                    ' read afterwards from chiffred belongs to the edge whose
                                    ' colour was just checked.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' The value is copied into chiffre2d straight away, because
                                    ' the neighbour checks below call chiffrage again through the
                                    ' same shared fields.
                                    chiffre2d = chiffred
                                    triangle24_6.Top = ctrl.Top
                                    triangle24_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, in the same way the
                                    ' scans recognise other placed pieces.
                                    triangle24_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' This rejection happens before the piece is disabled, so only
                                    ' its position is restored.
                                    triangle24_6.Top = triangle24_1.Top
                                    triangle24_6.Left = triangle24_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next
        ' First neighbour check of attempt 1. The piece now sits on coordinates copied from a
        ' placed piece, so the check looks for another placed piece exactly 30 pixels to its right
        ' at the same Top, with no tolerance.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g edge of that right-hand neighbour touches this piece's d
                                ' edge, which carries 6.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle24_6.Left + 30 = ctrl2.Left And triangle24_6.Top = ctrl2.Top Then
                                    ' If the neighbour's g colour is not 1 or 4, the whole drop is
                                    ' undone. The piece returns to triangle24_1's position and is
                                    ' re-enabled, because it was disabled when it snapped.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle24_6.Top = triangle24_1.Top
                                        triangle24_6.Left = triangle24_1.Left
                                        triangle24_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Second neighbour check of attempt 1: a placed piece exactly 53 pixels higher at the same
        ' Left. Its b edge must be colour 3 or 4, and its number is later paired with the h number
        ' 9.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Top - 53 equal to the neighbour's Top means that piece sits
                                ' exactly 53 pixels higher. Attempt 3 uses the same 53-pixel step
                                ' when it snaps a piece below another.
                                If triangle24_6.Top - 53 = ctrl3.Top And triangle24_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle24_6.Top = triangle24_1.Top
                                        triangle24_6.Left = triangle24_1.Left
                                        triangle24_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check, run whatever the outcome of attempt 1. If a disabled piece with an even
        ' second index already sits at exactly this piece's position, the slot is taken and the
        ' drop is undone. Exact equality means it catches a snapped position or a drop landing on
        ' the very same coordinates.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the piece from matching itself, since
                            ' triangle24_6 has the even index 6 and has just been disabled if it
                            ' snapped.
                            If triangle24_6.Top = ctrl4.Top And triangle24_6.Left = ctrl4.Left And ctrl4.Name <> "triangle24_6" Then
                                triangle24_6.Enabled = True
                                triangle24_6.Top = triangle24_1.Top
                                triangle24_6.Left = triangle24_1.Left
                                triangle24_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The form opens only after the snap, both neighbour checks and the overlap check have
        ' passed. Each accepted drop creates and shows its own calculseul instance before its
        ' labels are filled.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation selects the exercise: 1 is addition in a fixed order, 2 is subtraction
            ' with the larger number first, 3 is multiplication in a random order, and 4 is
            ' division with the larger number first. Any other value leaves row 1 untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' Putting the larger number first keeps the difference from going below zero.
                    ' For example, a chiffre2d of 3 against chiffre1g of 4 is shown as 4 - 3
                    ' rather than 3 - 4.
                    If chiffre2d > chiffre1g Then
                        calcul.chiffre1.Text = chiffre2d
                        calcul.chiffre2.Text = chiffre1g
                    Else
                        calcul.chiffre1.Text = chiffre1g
                        calcul.chiffre2.Text = chiffre2d
                    End If
                    calcul.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds the generator from the system timer. Since Rnd returns
                        ' values in [0, 1), Int(2 * Rnd() + 1) gives 1 or 2, which decides which
                        ' operand is written first.
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre1.Text = chiffre2d
                            calcul.chiffre2.Text = chiffre1g
                        Else
                            calcul.chiffre1.Text = chiffre1g
                            calcul.chiffre2.Text = chiffre2d
                        End If
                        calcul.signe1.Text = "x"

                    Else
                        If operation = 4 Then
                            ' Division uses the same larger-first order as subtraction.
                            If chiffre2d > chiffre1g Then
                                calcul.chiffre1.Text = chiffre2d
                                calcul.chiffre2.Text = chiffre1g
                            Else
                                calcul.chiffre1.Text = chiffre1g
                                calcul.chiffre2.Text = chiffre2d
                            End If
                            calcul.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row 2 holds the right-hand neighbour. It pairs that neighbour's g number chiffre3g
            ' with this piece's d number 6, using the same four operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calcul.chiffre3.Text = chiffre3g
                            calcul.chiffre4.Text = chiffre1d
                        Else
                            calcul.chiffre3.Text = chiffre1d
                            calcul.chiffre4.Text = chiffre3g
                        End If
                        calcul.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 - 1 + 1) * Rnd() + 1)
                            If mul = 1 Then
                                calcul.chiffre3.Text = chiffre3g
                                calcul.chiffre4.Text = chiffre1d
                            Else
                                calcul.chiffre3.Text = chiffre1d
                                calcul.chiffre4.Text = chiffre3g
                            End If
                            calcul.signe2.Text = "x"

                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If
            ' Row 3 holds the neighbour above. It pairs chiffre4b with this piece's h number 9.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 - 1 + 1) * Rnd() + 1)
                            If mul = 1 Then
                                calcul.chiffre5.Text = chiffre4b
                                calcul.chiffre6.Text = chiffre1h
                            Else
                                calcul.chiffre5.Text = chiffre1h
                                calcul.chiffre6.Text = chiffre4b
                            End If
                            calcul.signe3.Text = "x"

                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    calcul.chiffre5.Text = chiffre4b
                                    calcul.chiffre6.Text = chiffre1h
                                Else
                                    calcul.chiffre5.Text = chiffre1h
                                    calcul.chiffre6.Text = chiffre4b
                                End If
                                calcul.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' A row with no matching neighbour is filled with slashes and its result box is
            ' disabled, so no answer can be entered there.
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
            ' When both neighbours are missing, only row 1 holds an exercise, so the total is
            ' blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" in
            ' its m labels. m1 and m2 are always set; m3 to m6 are set only for rows that hold a
            ' neighbour.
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
        ' Attempt 2 runs only if attempt 1 did not snap. It looks for a placed piece whose Left is
        ' 30 pixels to the right of this piece, with the same 10-pixel tolerance, so this piece
        ' ends up on that piece's left.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle24_6.Top < (socle1.Top - triangle1_1.Height) Then
                                ' Here the placed piece's g edge touches this piece's d edge, so
                                ' the number found is later paired with chiffre1d (6).
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a placed piece at Left 300, Top 100 and a drop at Left
                                ' 265, Top 104 give 265 - 270 = -5 and 4, so the piece snaps to
                                ' Left 270, Top 100.
                                If triangle24_6.Top - ctrl.Top <= 10 And triangle24_6.Top - ctrl.Top >= -10 And
                                    triangle24_6.Left - (ctrl.Left - 30) <= 10 And triangle24_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A wrong colour rejects the drop before the piece is
                                    ' disabled, so only its position is restored.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle24_6.Top = ctrl.Top
                                        triangle24_6.Left = ctrl.Left - 30
                                        triangle24_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this attempt. Nothing in this
                                        ' handler reads it back or clears it.
                                        gauche = 1
                                    Else
                                        triangle24_6.Top = triangle24_1.Top
                                        triangle24_6.Left = triangle24_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' Attempt 2's first neighbour check looks for a placed piece exactly 30 pixels left at
            ' the same Top. Its d edge must be colour 2 or 4, and its number chiffre3d meets this
            ' piece's g number 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle24_6.Left - 30 = ctrl2.Left And triangle24_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle24_6.Top = triangle24_1.Top
                                            triangle24_6.Left = triangle24_1.Left
                                            triangle24_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The neighbour above is checked exactly as in attempt 1. chiffre4b is reused safely,
            ' because on this path trg1 was 0 and attempt 1 never wrote it.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle24_6.Top - 53 = ctrl3.Top And triangle24_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle24_6.Top = triangle24_1.Top
                                            triangle24_6.Left = triangle24_1.Left
                                            triangle24_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as after attempt 1, now against the position chosen by attempt 2.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle24_6.Top = ctrl4.Top And triangle24_6.Left = ctrl4.Left And ctrl4.Name <> "triangle24_6" Then
                                    triangle24_6.Enabled = True
                                    triangle24_6.Top = triangle24_1.Top
                                    triangle24_6.Left = triangle24_1.Left
                                    triangle24_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In the second form, row 1 pairs chiffre2g with 6, row 2 pairs chiffre3d with 4, and
            ' row 3 pairs chiffre4b with 9.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calcul2.chiffre1.Text = chiffre2g
                            calcul2.chiffre2.Text = chiffre1d
                        Else
                            calcul2.chiffre1.Text = chiffre1d
                            calcul2.chiffre2.Text = chiffre2g
                        End If
                        calcul2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 - 1 + 1) * Rnd() + 1)
                            If mul = 1 Then
                                calcul2.chiffre1.Text = chiffre2g
                                calcul2.chiffre2.Text = chiffre1d
                            Else
                                calcul2.chiffre1.Text = chiffre1d
                                calcul2.chiffre2.Text = chiffre2g
                            End If
                            calcul2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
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
                ' Row 2 compares chiffre3d with chiffre1g under the same four operation rules as
                ' row 1.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul2.chiffre3.Text = chiffre3d
                                calcul2.chiffre4.Text = chiffre1g
                            Else
                                calcul2.chiffre3.Text = chiffre1g
                                calcul2.chiffre4.Text = chiffre3d
                            End If
                            calcul2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 - 1 + 1) * Rnd() + 1)
                                If mul = 1 Then
                                    calcul2.chiffre3.Text = chiffre3d
                                    calcul2.chiffre4.Text = chiffre1g
                                Else
                                    calcul2.chiffre3.Text = chiffre1g
                                    calcul2.chiffre4.Text = chiffre3d
                                End If
                                calcul2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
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
                ' Row 3 pairs chiffre4b with chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calcul2.chiffre5.Text = chiffre4b
                                calcul2.chiffre6.Text = chiffre1h
                            Else
                                calcul2.chiffre5.Text = chiffre1h
                                calcul2.chiffre6.Text = chiffre4b
                            End If
                            calcul2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 - 1 + 1) * Rnd() + 1)
                                If mul = 1 Then
                                    calcul2.chiffre5.Text = chiffre4b
                                    calcul2.chiffre6.Text = chiffre1h
                                Else
                                    calcul2.chiffre5.Text = chiffre1h
                                    calcul2.chiffre6.Text = chiffre4b
                                End If
                                calcul2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        calcul2.chiffre5.Text = chiffre4b
                                        calcul2.chiffre6.Text = chiffre1h
                                    Else
                                        calcul2.chiffre5.Text = chiffre1h
                                        calcul2.chiffre6.Text = chiffre4b
                                    End If
                                    calcul2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Rows without a neighbour are marked with slashes and disabled, just as in the
                ' first form.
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
        ' Attempt 3 runs only when neither earlier attempt snapped. The piece must sit about 53
        ' pixels below a placed piece, at that piece's Left within 10 pixels. The placed piece's b
        ' edge then touches this piece, so its b colour must be 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle24_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: a placed piece at Top 100, Left 200 and a drop at Top
                                ' 160, Left 195 give 160 - 100 - 53 = 7 and -5, both within 10, so
                                ' the piece snaps to Top 153, Left 200.
                                If triangle24_6.Top - ctrl.Top - 53 <= 10 And triangle24_6.Top - ctrl.Top - 53 >= -10 And
                                    (triangle24_6.Left) - (ctrl.Left) <= 10 And (triangle24_6.Left) - (ctrl.Left) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Adding 53 to the placed piece's Top puts this piece one
                                        ' 53-pixel step below it at the same Left.
                                        triangle24_6.Top = ctrl.Top + 53
                                        triangle24_6.Left = ctrl.Left
                                        triangle24_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' This rejection again comes before the piece is disabled,
                                        ' so only the position is reset.
                                        triangle24_6.Top = triangle24_1.Top
                                        triangle24_6.Left = triangle24_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' In attempt 3, trd3 records a neighbour 30 pixels to the left (d edge, colour 2 or 4)
            ' and trh3 a neighbour 30 pixels to the right (g edge, colour 1 or 4). There is no
            ' check for a piece above, because the snap target is that piece.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle24_6.Left - 30 = ctrl2.Left And triangle24_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle24_6.Top = triangle24_1.Top
                                            triangle24_6.Left = triangle24_1.Left
                                            triangle24_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right-hand neighbour of attempt 3 fills row 3. In this form, row 3 therefore
            ' holds a side neighbour rather than a piece above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The piece now sits on coordinates copied from the placed
                                    ' piece above, so exact equality finds a neighbour that lies
                                    ' exactly 30 pixels to the right.
                                    If triangle24_6.Left + 30 = ctrl3.Left And triangle24_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle24_6.Top = triangle24_1.Top
                                            triangle24_6.Left = triangle24_1.Left
                                            triangle24_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap check for the position chosen by attempt 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle24_6.Top = ctrl4.Top And triangle24_6.Left = ctrl4.Left And ctrl4.Name <> "triangle24_6" Then
                                    triangle24_6.Enabled = True
                                    triangle24_6.Top = triangle24_1.Top
                                    triangle24_6.Left = triangle24_1.Left
                                    triangle24_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In the third form, row 1 pairs chiffre2b with 9, row 2 pairs chiffre3d with 4, and
            ' row 3 pairs chiffre4g with 6.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                ' Row 1 pairs the number from the b edge of the piece above with this piece's h
                ' number 9.
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calcul3.chiffre1.Text = chiffre2b
                            calcul3.chiffre2.Text = chiffre1h
                        Else
                            calcul3.chiffre1.Text = chiffre1h
                            calcul3.chiffre2.Text = chiffre2b
                        End If
                        calcul3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 - 1 + 1) * Rnd() + 1)
                            If mul = 1 Then
                                calcul3.chiffre1.Text = chiffre2b
                                calcul3.chiffre2.Text = chiffre1h
                            Else
                                calcul3.chiffre1.Text = chiffre1h
                                calcul3.chiffre2.Text = chiffre2b
                            End If
                            calcul3.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calcul3.chiffre1.Text = chiffre2b
                                    calcul3.chiffre2.Text = chiffre1h
                                Else
                                    calcul3.chiffre1.Text = chiffre1h
                                    calcul3.chiffre2.Text = chiffre2b
                                End If
                                calcul3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul3.chiffre3.Text = chiffre3d
                                calcul3.chiffre4.Text = chiffre1g
                            Else
                                calcul3.chiffre3.Text = chiffre1g
                                calcul3.chiffre4.Text = chiffre3d
                            End If
                            calcul3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 - 1 + 1) * Rnd() + 1)
                                If mul = 1 Then
                                    calcul3.chiffre3.Text = chiffre3d
                                    calcul3.chiffre4.Text = chiffre1g
                                Else
                                    calcul3.chiffre3.Text = chiffre1g
                                    calcul3.chiffre4.Text = chiffre3d
                                End If
                                calcul3.signe2.Text = "x"
                            Else
                                If operation = 4 Then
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
                ' Row 3 pairs chiffre4g with chiffre1d, following the same per-operation rules.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calcul3.chiffre5.Text = chiffre4g
                                calcul3.chiffre6.Text = chiffre1d
                            Else
                                calcul3.chiffre5.Text = chiffre1d
                                calcul3.chiffre6.Text = chiffre4g
                            End If
                            calcul3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 - 1 + 1) * Rnd() + 1)
                                If mul = 1 Then
                                    calcul3.chiffre5.Text = chiffre4g
                                    calcul3.chiffre6.Text = chiffre1d
                                Else
                                    calcul3.chiffre5.Text = chiffre1d
                                    calcul3.chiffre6.Text = chiffre4g
                                End If
                                calcul3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calcul3.chiffre5.Text = chiffre4g
                                        calcul3.chiffre6.Text = chiffre1d
                                    Else
                                        calcul3.chiffre5.Text = chiffre1d
                                        calcul3.chiffre6.Text = chiffre4g
                                    End If

                                    calcul3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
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
        ' All three flags at 0 means no placed piece was in reach. This includes drops that failed
        ' the socle1 height test in every attempt, so the piece returns to triangle24_1's
        ' position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle24_6.Top = triangle24_1.Top
            triangle24_6.Left = triangle24_1.Left
        End If
        ' Only a drop that snapped and passed every neighbour and overlap check arrives here with
        ' a flag set, so compteurtriangle counts accepted pieces. The count is written to
        ' compteur.Text as text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
