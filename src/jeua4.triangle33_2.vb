' Handles the release of the mouse over triangle33_2, either swapping it for triangle33_3 on a
' right click or trying to fit it against pieces already placed on Panel1. Three fitting attempts
' run in a fixed order: to the right of a placed piece, else to its left, else below it. Each
' attempt first snaps to an anchor, then looks for exact-position neighbours, then rejects any
' overlap. The edge keys are built in couleur1 and chiffre before calling couleur_triangle and
' chiffrage, and the results are read back from couleur, chiffred, chiffreg and chiffreb. When an
' attempt succeeds, a new calculseul form is filled with one operand pair per touching edge, and
' the placement counter shown in compteur goes up. Any rejection sends the piece back to
' triangle33_1's position and leaves the routine early.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Flags and operands live in form-level fields shared with the rest of jeua4, so every value
    ''' this handler reads is either reset below or set during this same call. e.button uses the
    ''' classic mouse codes, where 1 is the left button and 2 is the right.
    ''' </summary>
    Private Sub triangle33_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle33_2.MouseUpEvent
        ' A right-button release only toggles which of the two pictures is shown; no placement is
        ' attempted and no counter changes.
        If e.button = 2 Then
            triangle33_2.Visible = False
            triangle33_3.Visible = True
            ' Bringing triangle33_3 to the front keeps it drawn above its sibling controls in
            ' Panel1, where it might otherwise be hidden.
            triangle33_3.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown; any other button value except 2 still goes on to
        ' the fitting code below with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags persist between events, so they must be zeroed here or a previous drop's
        ' matches would open rows in this drop's form; trg, trd and trh mark the anchor, the
        ' second neighbour and the third neighbour for attempts 1, 2 and 3 respectively.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own numbers on its g, d and h edges; each is later paired with the number of
        ' whichever placed edge touches it.
        chiffre1g = 9
        chiffre1d = 6
        chiffre1h = 9
        ' Attempt 1 looks for an anchor the piece can sit to the right of, trying every name
        ' triangle1_1 through triangle61_5 with an odd suffix and matching it by name against
        ' every control in Panel1.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces, and only while this
                        ' piece's Top is above socle1.Top less one piece height
                        ' (triangle1_1.Height); below that line no anchor is taken in any attempt.
                        If ctrl.Enabled = False And triangle33_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", and a
                            ' length of 12 simply takes the rest, so "triangle5_3" becomes "5_3"
                            ' and couleur1 becomes "coul5_3d", the anchor's d edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur_triangle is called with couleur1 already set, and couleur is
                            ' tested afterwards only if the position check below matches.
                            couleur_triangle()

                            ' A ±10 pixel window around the spot 30 px right of the anchor at the
                            ' same Top; with the anchor at Left 100, Top 200, a drop at Left 137,
                            ' Top 195 gives 7 and -5 and matches, while Left 141 gives 11 and does
                            ' not.
                            If triangle33_2.Top - ctrl.Top <= 10 And triangle33_2.Top - ctrl.Top >= -10 And triangle33_2.Left - (ctrl.Left + 30) <= 10 And triangle33_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d edge accepts a piece only when couleur is 2 or 4; any other
                                ' value rejects the drop outright.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre must be set before chiffrage runs, because chiffred
                                    ' is read right after the call.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the neighbour and
                                    ' overlap scans below use strict equality instead of a
                                    ' tolerance.
                                    triangle33_2.Top = ctrl.Top
                                    triangle33_2.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, the same state the
                                    ' scans test on other pieces, so every later rejection must
                                    ' set Enabled back to True.
                                    triangle33_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The piece has not been disabled yet on this path, so sending
                                    ' it back to triangle33_1's position is enough before leaving.
                                    triangle33_2.Top = triangle33_1.Top
                                    triangle33_2.Left = triangle33_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The right-hand neighbour is searched only after an anchor was taken, because its test
        ' relies on the snapped coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the key is built with "g", since a piece on the right
                                ' touches this one with its left edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()
                                ' Exact match: the neighbour's Left must be this piece's Left plus
                                ' 30 and its Top must be identical; couleur_triangle still runs
                                ' for every disabled odd control even when this fails.
                                If triangle33_2.Left + 30 = ctrl2.Left And triangle33_2.Top = ctrl2.Top Then
                                    ' A g edge is compatible only when couleur is 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        ' chiffre3g feeds row 2 of the form and is read only when
                                        ' trd1 is 1.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatching neighbour undoes the snap: the piece goes
                                        ' back to triangle33_1, is re-enabled, and the exit skips
                                        ' the form and the counter even though trg1 is already 1.
                                        triangle33_2.Top = triangle33_1.Top
                                        triangle33_2.Left = triangle33_1.Left
                                        triangle33_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The piece above is searched next, again only once an anchor has been taken.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' Pieces stack 53 px apart vertically, so a piece snapped at Top
                                ' 253 looks for a placed piece at Top 200 with the same Left.
                                If triangle33_2.Top - 53 = ctrl3.Top And triangle33_2.Left = ctrl3.Left Then

                                    ' A b edge is compatible only when couleur is 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        chiffrage()

                                        ' chiffre4b is written by both attempt 1 and attempt 2 and
                                        ' feeds row 3 of the form.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle33_2.Top = triangle33_1.Top
                                        triangle33_2.Left = triangle33_1.Left
                                        triangle33_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap scan covers even suffixes 2, 4 and 6, a set the anchor and neighbour scans
        ' never look at, and it runs even when no anchor was found.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle33_2 itself has an even suffix and, once snapped, is
                            ' disabled at its own coordinates, so without the name test it would
                            ' always collide with itself.
                            If triangle33_2.Top = ctrl4.Top And triangle33_2.Left = ctrl4.Left And ctrl4.Name <> "triangle33_2" Then
                                ' Any exact overlap rejects the drop; because this exits, attempts
                                ' 2 and 3 never run after a collision found here.
                                triangle33_2.Enabled = True
                                triangle33_2.Top = triangle33_1.Top
                                triangle33_2.Left = triangle33_1.Left
                                triangle33_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The form is built only after every check above has passed, and a new calculseul is
        ' created for each accepted drop.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            ' Show is called before the fields are filled, so the form appears first and its text
            ' boxes are written into afterwards.
            calcul.Show()
            ' operation chooses the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":".
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger value is placed first so the difference is never negative: chiffre2d
                ' = 4 against chiffre1g = 9 shows "9 - 4"; on a tie the Else branch puts chiffre1g
                ' first, which reads the same.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd lies in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2,
                ' choosing the operand order for the product at random; Randomize reseeds from the
                ' timer first.
                Randomize()
                mul = Int((2 * Rnd() + 1))
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction, putting the larger one
                ' first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's g number with this piece's own d number (6), and
            ' only when that neighbour matched.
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
                    mul = Int((2 * Rnd() + 1))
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
            ' Row 3 pairs the number above (chiffre4b) with this piece's h number (9), and only
            ' when that neighbour matched.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd() + 1))
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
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
            ' Rows with no neighbour show "/" and have their result box disabled, so only real
            ' rows can be answered.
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
            ' total stays enabled whenever at least one of rows 2 or 3 was filled; it is blanked
            ' only when row 1 stands alone.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"

                calcul.total.Enabled = False
            End If
            ' With chiffremultiple at 1, each operand label gets nombrechiffre and " x" in front,
            ' for example "3 x" when nombrechiffre is 3; m1 and m2 are always set, and m3 to m6
            ' only for rows that were filled.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " " & "x"
                calcul.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " " & "x"
                    calcul.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " " & "x"
                    calcul.m6.Text = nombrechiffre & " " & "x"
                End If
            End If
        End If

        ' Attempt 2 runs only when attempt 1 found no anchor, and it tries to seat the piece to
        ' the left of a placed piece.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle33_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's g edge is the one this piece touches here, since it
                                ' sits on the anchor's left.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' The window is centred 30 px left of the anchor: with the anchor
                                ' at Left 100, a drop at Left 64 gives -6 and matches, while Left
                                ' 59 gives -11 and does not.
                                If triangle33_2.Top - ctrl.Top <= 10 And triangle33_2.Top - ctrl.Top >= -10 And triangle33_2.Left - (ctrl.Left - 30) <= 10 And triangle33_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' As in attempt 1's neighbour test, a g edge is compatible
                                    ' only when couleur is 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        chiffre2g = chiffreg
                                        triangle33_2.Top = ctrl.Top
                                        triangle33_2.Left = ctrl.Left - 30
                                        triangle33_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and is not reset at
                                        ' the top of the handler.
                                        gauche = 1
                                    Else
                                        ' The piece is still enabled at this point, so moving it
                                        ' back to triangle33_1 is enough before leaving.
                                        triangle33_2.Top = triangle33_1.Top
                                        triangle33_2.Left = triangle33_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the anchor on the right, the second neighbour searched for is the piece on the
            ' left, at Left minus 30 with the same Top.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle33_2.Left - 30 = ctrl2.Left And triangle33_2.Top = ctrl2.Top Then
                                        ' A d edge accepts a piece only when couleur is 2 or 4,
                                        ' matching the rule used for anchors.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            ' chiffre3d is written by both attempt 2 and attempt 3
                                            ' and feeds row 2 only when trd2 is 1.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle33_2.Top = triangle33_1.Top
                                            triangle33_2.Left = triangle33_1.Left
                                            triangle33_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The piece-above check is the same as in attempt 1, and it writes the same chiffre4b
            ' field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle33_2.Top - 53 = ctrl3.Top And triangle33_2.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()

                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle33_2.Top = triangle33_1.Top
                                            triangle33_2.Left = triangle33_1.Left
                                            triangle33_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap rejection as in attempt 1; it runs whether or not this attempt
            ' found an anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle33_2.Top = ctrl4.Top And triangle33_2.Left = ctrl4.Left And ctrl4.Name <> "triangle33_2" Then
                                    triangle33_2.Enabled = True
                                    triangle33_2.Top = triangle33_1.Top
                                    triangle33_2.Left = triangle33_1.Left
                                    triangle33_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the anchor's g number with this piece's d number (6), because the anchor
            ' lies to the right here.
            If trg2 = 1 Then
                Dim calcul As New calculseul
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
                    mul = Int((2 * Rnd() + 1))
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
                ' Row 2 pairs the left neighbour's d number with this piece's g number (9).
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
                        mul = Int((2 * Rnd() + 1))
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
                ' Row 3 is the same pairing with the piece above as in attempt 1, chiffre4b
                ' against chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd() + 1))
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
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
                ' The same "/" placeholders and disabled boxes are used for rows without a
                ' neighbour.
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
                ' The same label prefixing as in attempt 1 is applied, gated on the flags of
                ' attempt 2.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " " & "x"
                    calcul.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " " & "x"
                        calcul.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " " & "x"
                        calcul.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If


        ' Attempt 3 runs only when neither side anchor was found, and it tries to seat the piece
        ' directly below a placed piece.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle33_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's b edge is the one that meets this piece's top,
                                ' hence the "b" key.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()


                                ' The piece must sit about 53 px below the anchor: with the anchor
                                ' at Top 200, Left 100, a drop at Top 258, Left 95 gives 5 and -5
                                ' and matches, then snaps to Top 253, Left 100.
                                If triangle33_2.Top - ctrl.Top - 53 <= 10 And triangle33_2.Top - ctrl.Top - 53 >= -10 And triangle33_2.Left - ctrl.Left <= 10 And triangle33_2.Left - ctrl.Left >= -10 Then
                                    ' A b edge is compatible only when couleur is 1 or 4, the same
                                    ' rule used for pieces above in the other attempts.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                        chiffrage()

                                        ' chiffre2b feeds row 1 and is paired with this piece's h
                                        ' number.
                                        chiffre2b = chiffreb
                                        triangle33_2.Top = ctrl.Top + 53
                                        triangle33_2.Left = ctrl.Left
                                        triangle33_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' The piece is still enabled on this path, so only its
                                        ' position is restored before leaving.
                                        triangle33_2.Top = triangle33_1.Top
                                        triangle33_2.Left = triangle33_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The left neighbour is found at exactly Left minus 30 on the same Top, and its d edge
            ' is checked.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle33_2.Left - 30 = ctrl2.Left And triangle33_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            ' This reuses chiffre3d, the same field attempt 2
                                            ' writes for its left neighbour.
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle33_2.Top = triangle33_1.Top
                                            triangle33_2.Left = triangle33_1.Left
                                            triangle33_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right neighbour is found at exactly Left plus 30 on the same Top, and its g edge
            ' is checked.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle33_2.Left + 30 = ctrl3.Left And triangle33_2.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()

                                            ' chiffre4g is the only operand specific to attempt
                                            ' 3's third row.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            ' Undo the snap and re-enable the piece, as in the
                                            ' other neighbour rejections.
                                            triangle33_2.Top = triangle33_1.Top
                                            triangle33_2.Left = triangle33_1.Left
                                            triangle33_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap rejection is repeated so that a piece snapped below an anchor cannot
            ' land on an even-suffixed placed piece.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle33_2.Top = ctrl4.Top And triangle33_2.Left = ctrl4.Left And ctrl4.Name <> "triangle33_2" Then
                                    triangle33_2.Enabled = True
                                    triangle33_2.Top = triangle33_1.Top
                                    triangle33_2.Left = triangle33_1.Left
                                    triangle33_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the anchor's b number with this piece's h number (9), row 2 pairs the
            ' left neighbour's d number with g (9), and row 3 pairs the right neighbour's g number
            ' with d (6).
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd() + 1))
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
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
                        mul = Int((2 * Rnd() + 1))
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
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd() + 1))
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour get the same "/" placeholders and disabled boxes as in
                ' the other attempts.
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
                ' The same label prefixing is applied, gated on attempt 3's flags.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " " & "x"
                    calcul.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " " & "x"
                        calcul.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " " & "x"
                        calcul.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If
        ' Reached only when no attempt found an anchor within its window; the piece returns to
        ' triangle33_1's position while staying enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle33_2.Top = triangle33_1.Top
            triangle33_2.Left = triangle33_1.Left
        End If
        ' Every rejection path exits before this point, so the counter rises exactly once per
        ' accepted placement; the integer is converted implicitly when assigned to compteur.Text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
