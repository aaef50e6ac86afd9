' Handles the drop of the puzzle piece triangle36_5 on Panel1: a right-button release swaps it for
' triangle36_6, and any other release tries to snap it next to a piece already placed. Placement
' is tried in a fixed priority: to the right of a placed piece, then to its left, then directly
' above it. Each try checks the touching sides through couleur_triangle and reads side numbers
' through chiffrage, passing data only through the shared fields couleur1, couleur, chiffre and
' chiffred/chiffreg/chiffreh. After a snap, the remaining sides are matched against exactly
' aligned neighbours, and an overlap with a placed odd-numbered piece cancels the drop. A new
' calculseul window then shows one arithmetic row per matched pair, while every rejected drop
' sends the piece back to triangle36_2's position.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse-up over triangle36_5. It reads couleur right after giving
    ''' couleur_triangle a key in couleur1, and reads chiffred/chiffreg/chiffreh right after giving
    ''' chiffrage a key in chiffre. The blocks must therefore stay in this order: reset flags, snap,
    ''' check neighbours, check overlap, then build the window and count.
    ''' </summary>
    Private Sub triangle36_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle36_5.MouseUpEvent

        ' Button 2 hides this piece and shows triangle36_6 in front; the placement checks below do
        ' not run for triangle36_5.
        If e.button = 2 Then

            triangle36_5.Visible = False

            triangle36_6.Visible = True

            ' Bringing triangle36_6 to the front puts it above any overlapping control in Panel1,
            ' so it is drawn on top and receives the next clicks.
            triangle36_6.BringToFront()
            ' Leaving here also skips the flag reset below, so the tr* fields keep whatever values
            ' the previous drop left.
            Exit Sub

        End If

        If e.button = 1 Then

            ' Only the left button clears the drag state; a release with any button other than 1
            ' or 2 still runs every placement check below.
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

        ' These are triangle36_5's own side numbers: 6 on its g and d sides and 3 on its b side.
        ' Each is paired with a neighbour's touching side when the calculseul rows are filled.
        chiffre1g = 6

        chiffre1d = 6

        chiffre1b = 3

        ' First try: snap to the right of a placed piece. Only suffixes 2, 4 and 6 are scanned, so
        ' triangle36_5 can never match itself here. Each of the 61 × 3 names triggers a full pass
        ' over Panel1.Controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                ' For example, a = 12 and b = 4 give "triangle12_4".
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Me.Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control is one that has already snapped into place. The Top
                        ' limit keeps only anchors lying more than one piece height above socle1;
                        ' the neighbour searches further down do not apply this limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid(triangle, 9, 12) skips the eight letters of "triangle", so
                            ' "triangle12_4" gives "coul12_4d". The "d" suffix selects the
                            ' anchor's side that faces triangle36_5.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur_triangle is called for every disabled candidate, even one
                            ' that is too far away. The couleur it leaves matters only if the
                            ' distance test below passes.
                            couleur_triangle()

                            ' The tolerance is ±10 px around the slot 30 px right of the anchor.
                            ' Example: an anchor at Top 200, Left 310 and a drop at Top 205, Left
                            ' 343 give differences of 5 and 3, so the piece snaps to Top 200, Left
                            ' 340.
                            If triangle36_5.Top - ctrl.Top <= 10 And triangle36_5.Top - ctrl.Top >= -10 And triangle36_5.Left - (ctrl.Left + 30) <= 10 And triangle36_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only codes 3 and 4 are accepted on this side. Any other code
                                ' rejects the whole drop at once instead of trying the next
                                ' anchor.
                                If couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()

                                    ' chiffre2d holds the anchor's d number, which becomes the
                                    ' first operand candidate of row 1 in the window.
                                    chiffre2d = chiffred

                                    ' The snap writes exact coordinates. This is why the neighbour
                                    ' tests below can use strict equality instead of a tolerance.
                                    triangle36_5.Top = ctrl.Top

                                    triangle36_5.Left = ctrl.Left + 30

                                    ' Disabling the piece marks it as placed. The overlap guard
                                    ' relies on this, and so do later drops of other pieces.
                                    triangle36_5.Enabled = False

                                    trg1 = 1

                                Else

                                    ' On a colour mismatch the piece goes back to triangle36_2's
                                    ' position, which is the return spot for every rejected drop
                                    ' in this handler. The flags stay 0, so nothing is counted and
                                    ' no window opens.
                                    triangle36_5.Top = triangle36_2.Top

                                    triangle36_5.Left = triangle36_2.Left

                                    Exit Sub

                                End If

                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' Second step after a right-side snap: look for a placed piece exactly 30 px further right
        ' on the same row. Its g side faces triangle36_5's d side.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' Only an exact match counts: with triangle36_5 at Left 340, Top
                                ' 200, a neighbour counts only at Left 370, Top 200.
                                If triangle36_5.Left + 30 = ctrl2.Left And triangle36_5.Top = ctrl2.Top Then

                                    ' Codes 2 and 4 are accepted on the neighbour's g side;
                                    ' anything else cancels the whole drop.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        ' The neighbour's g number is kept for row 2, where it is
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        triangle36_5.Top = triangle36_2.Top

                                        triangle36_5.Left = triangle36_2.Left

                                        ' This rejection must re-enable the piece, because the
                                        ' snap above disabled it; otherwise it could not be
                                        ' dragged again.
                                        triangle36_5.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next


        End If

        ' Third step: a placed piece exactly 53 px lower in the same column contributes its h
        ' side. This is later paired with triangle36_5's b number.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                ' Example: triangle36_5 at Top 200, Left 340 matches only a
                                ' neighbour at Top 253, Left 340.
                                If triangle36_5.Top + 53 = ctrl3.Top And triangle36_5.Left = ctrl3.Left Then

                                    ' Codes 1 and 4 are accepted on the h side.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()

                                        ' chiffre4h feeds row 3 of the window, opposite chiffre1b.
                                        chiffre4h = chiffreh

                                        trh1 = 1

                                    Else

                                        triangle36_5.Top = triangle36_2.Top

                                        triangle36_5.Left = triangle36_2.Left

                                        triangle36_5.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' Overlap guard: scans suffixes 1, 3 and 5 and rejects the drop if another placed piece
        ' sits at exactly the same position. It runs after the neighbour steps, so chiffre2d,
        ' chiffre3g and chiffre4h may already be updated even when the drop is cancelled.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The name test excludes triangle36_5 itself, which is disabled and
                            ' sits at its own position after a snap.
                            If triangle36_5.Top = ctrl4.Top And triangle36_5.Left = ctrl4.Left And ctrl4.Name <> "triangle36_5" Then

                                ' Enabled is restored so the piece can be dragged again. Exit Sub
                                ' skips both the calculseul window and the counter.
                                triangle36_5.Enabled = True

                                triangle36_5.Top = triangle36_2.Top

                                triangle36_5.Left = triangle36_2.Left

                                triangle36_5.Enabled = True

                                Exit Sub

                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' Builds the exercise window only for a right-side snap that passed the overlap guard. Row
        ' 1 pairs the anchor's d number with this piece's g number.
        If trg1 = 1 Then

            ' A new calculseul instance is created for each successful drop. It is shown first,
            ' and its texts are filled afterwards.
            Dim instance As New calculseul

            instance.Show()

            ' operation picks the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":". Any
            ' other value leaves row 1's operands and sign as calculseul created them.
            If operation = 1 Then

                instance.chiffre1.Text = chiffre2d

                instance.chiffre2.Text = chiffre1g

                instance.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For "-" the larger number goes first. Example: with chiffre2d = 4 and chiffre1g
                ' = 6, the test 4 > 6 is false, so the row reads 6 - 4.
                If chiffre2d > chiffre1g Then

                    instance.chiffre1.Text = chiffre2d

                    instance.chiffre2.Text = chiffre1g

                Else

                    instance.chiffre1.Text = chiffre1g

                    instance.chiffre2.Text = chiffre2d

                End If

                instance.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer. 2 * Rnd() lies in [0, 2), so Int(2 *
                ' Rnd() + 1) is 1 or 2 with equal chance, and this picks which factor is shown
                ' first.
                Randomize()

                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then

                    instance.chiffre1.Text = chiffre2d

                    instance.chiffre2.Text = chiffre1g

                Else

                    instance.chiffre1.Text = chiffre1g

                    instance.chiffre2.Text = chiffre2d

                End If

                instance.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' ":" uses the same larger-first order as "-", so 6 and 3 give 6 : 3.
                If chiffre2d > chiffre1g Then

                    instance.chiffre1.Text = chiffre2d

                    instance.chiffre2.Text = chiffre1g

                Else

                    instance.chiffre1.Text = chiffre1g

                    instance.chiffre2.Text = chiffre2d

                End If

                instance.signe1.Text = ":"

            End If


            ' Row 2 is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's g number with this piece's d number.
            If trd1 = 1 Then

                If operation = 1 Then

                    instance.chiffre3.Text = chiffre3g

                    instance.chiffre4.Text = chiffre1d

                    instance.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        instance.chiffre3.Text = chiffre3g

                        instance.chiffre4.Text = chiffre1d

                    Else

                        instance.chiffre3.Text = chiffre1d

                        instance.chiffre4.Text = chiffre3g

                    End If

                    instance.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        instance.chiffre3.Text = chiffre3g

                        instance.chiffre4.Text = chiffre1d

                    Else

                        instance.chiffre3.Text = chiffre1d

                        instance.chiffre4.Text = chiffre3g

                    End If

                    instance.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        instance.chiffre3.Text = chiffre3g

                        instance.chiffre4.Text = chiffre1d

                    Else

                        instance.chiffre3.Text = chiffre1d

                        instance.chiffre4.Text = chiffre3g

                    End If

                    instance.signe2.Text = ":"

                End If

            End If

            ' Row 3 pairs the lower neighbour's h number with this piece's b number, using the
            ' same sign rules as row 1.
            If trh1 = 1 Then

                If operation = 1 Then

                    instance.chiffre5.Text = chiffre4h

                    instance.chiffre6.Text = chiffre1b

                    instance.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then

                        instance.chiffre5.Text = chiffre4h

                        instance.chiffre6.Text = chiffre1b

                    Else

                        instance.chiffre5.Text = chiffre1b

                        instance.chiffre6.Text = chiffre4h

                    End If

                    instance.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        instance.chiffre5.Text = chiffre4h

                        instance.chiffre6.Text = chiffre1b

                    Else

                        instance.chiffre5.Text = chiffre1b

                        instance.chiffre6.Text = chiffre4h

                    End If

                    instance.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then

                        instance.chiffre5.Text = chiffre4h

                        instance.chiffre6.Text = chiffre1b

                    Else

                        instance.chiffre5.Text = chiffre1b

                        instance.chiffre6.Text = chiffre4h

                    End If

                    instance.signe3.Text = ":"

                End If

            End If

            ' An unmatched row shows "/" in both operands and in its result box. The result box is
            ' disabled so it cannot be answered.
            If trd1 = 0 Then

                instance.chiffre3.Text = "/"

                instance.chiffre4.Text = "/"

                instance.resultat2.Text = "/"

                instance.resultat2.Enabled = False

            End If

            If trh1 = 0 Then

                instance.chiffre5.Text = "/"

                instance.chiffre6.Text = "/"

                instance.resultat3.Text = "/"

                instance.resultat3.Enabled = False

            End If

            ' With neither extra row, the total box is also blanked and disabled, leaving only row
            ' 1 to solve.
            If trd1 = 0 And trh1 = 0 Then

                instance.total.Text = "/"

                instance.total.Enabled = False

            End If

            ' When chiffremultiple is 1, the operand labels of each filled row get nombrechiffre
            ' followed by " x". Rows shown as "/" keep their m labels unchanged.
            If chiffremultiple = 1 Then

                instance.m1.Text = nombrechiffre & " x"

                instance.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    instance.m3.Text = nombrechiffre & " x"

                    instance.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then

                    instance.m5.Text = nombrechiffre & " x"

                    instance.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If

        ' Second try, reached only when the right-side snap did not happen: snap 30 px left of a
        ' placed piece. The anchor's g side is matched against triangle36_5's d number.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' The ±10 px window now centres on ctrl.Left - 30. Example: an
                                ' anchor at Left 310 targets Left 280, so a drop at Left 285
                                ' passes with a difference of 5.
                                If triangle36_5.Top - ctrl.Top <= 10 And triangle36_5.Top - ctrl.Top >= -10 And triangle36_5.Left - (ctrl.Left - 30) <= 10 And triangle36_5.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Codes 2 and 4 are accepted on the anchor's g side.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle36_5.Top = ctrl.Top

                                        triangle36_5.Left = ctrl.Left - 30

                                        triangle36_5.Enabled = False

                                        trg2 = 1

                                        ' gauche is set only on this path and is not part of the
                                        ' reset at the top, so the right-side and vertical snaps
                                        ' leave it as it was.
                                        gauche = 1

                                    Else

                                        triangle36_5.Top = triangle36_2.Top

                                        triangle36_5.Left = triangle36_2.Left

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Neighbour on the far side: a placed piece exactly 30 px left of the snapped
            ' position. Its d side faces triangle36_5's g side.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle36_5.Left - 30 = ctrl2.Left And triangle36_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            ' The neighbour's d number goes to row 2, opposite
                                            ' chiffre1g.
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            triangle36_5.Top = triangle36_2.Top

                                            triangle36_5.Left = triangle36_2.Left

                                            triangle36_5.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' The lower-neighbour check works as it does after the right-side snap, but records
            ' into trh2.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    If triangle36_5.Top + 53 = ctrl3.Top And triangle36_5.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()

                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else

                                            triangle36_5.Top = triangle36_2.Top

                                            triangle36_5.Left = triangle36_2.Left

                                            triangle36_5.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' Same overlap guard as before, now applied after a left-side snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle36_5.Top = ctrl4.Top And triangle36_5.Left = ctrl4.Left And ctrl4.Name <> "triangle36_5" Then

                                    triangle36_5.Enabled = True

                                    triangle36_5.Top = triangle36_2.Top

                                    triangle36_5.Left = triangle36_2.Left

                                    triangle36_5.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next


            ' Window for a left-side snap. Row 1 pairs the anchor's g number with this piece's d
            ' number, row 2 pairs the left neighbour's d number with this piece's g number, and
            ' row 3 pairs the lower neighbour with the b number.
            If trg2 = 1 Then

                Dim instance As New calculseul

                instance.Show()

                If operation = 1 Then

                    instance.chiffre1.Text = chiffre2g

                    instance.chiffre2.Text = chiffre1d

                    instance.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Equal numbers take the Else branch, so with both at 6 chiffre1d is written
                    ' first; the displayed text is the same either way.
                    If chiffre2g > chiffre1d Then

                        instance.chiffre1.Text = chiffre2g

                        instance.chiffre2.Text = chiffre1d

                    Else

                        instance.chiffre1.Text = chiffre1d

                        instance.chiffre2.Text = chiffre2g

                    End If

                    instance.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        instance.chiffre1.Text = chiffre2g

                        instance.chiffre2.Text = chiffre1d

                    Else

                        instance.chiffre1.Text = chiffre1d

                        instance.chiffre2.Text = chiffre2g

                    End If

                    instance.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        instance.chiffre1.Text = chiffre2g

                        instance.chiffre2.Text = chiffre1d

                    Else

                        instance.chiffre1.Text = chiffre1d

                        instance.chiffre2.Text = chiffre2g

                    End If

                    instance.signe1.Text = ":"

                End If

                ' Row 2 appears only if the left neighbour matched in the step above.
                If trd2 = 1 Then

                    If operation = 1 Then

                        instance.chiffre3.Text = chiffre3d

                        instance.chiffre4.Text = chiffre1g

                        instance.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            instance.chiffre3.Text = chiffre3d

                            instance.chiffre4.Text = chiffre1g

                        Else

                            instance.chiffre3.Text = chiffre1g

                            instance.chiffre4.Text = chiffre3d

                        End If

                        instance.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            instance.chiffre3.Text = chiffre3d

                            instance.chiffre4.Text = chiffre1g

                        Else

                            instance.chiffre3.Text = chiffre1g

                            instance.chiffre4.Text = chiffre3d

                        End If

                        instance.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            instance.chiffre3.Text = chiffre3d

                            instance.chiffre4.Text = chiffre1g

                        Else

                            instance.chiffre3.Text = chiffre1g

                            instance.chiffre4.Text = chiffre3d

                        End If

                        instance.signe2.Text = ":"

                    End If

                End If

                ' Row 3 depends on trh2 from the lower-neighbour check.
                If trh2 = 1 Then

                    If operation = 1 Then

                        instance.chiffre5.Text = chiffre4h

                        instance.chiffre6.Text = chiffre1b

                        instance.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            instance.chiffre5.Text = chiffre4h

                            instance.chiffre6.Text = chiffre1b

                        Else

                            instance.chiffre5.Text = chiffre1b

                            instance.chiffre6.Text = chiffre4h

                        End If

                        instance.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            instance.chiffre5.Text = chiffre4h

                            instance.chiffre6.Text = chiffre1b

                        Else

                            instance.chiffre5.Text = chiffre1b

                            instance.chiffre6.Text = chiffre4h

                        End If

                        instance.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            instance.chiffre5.Text = chiffre4h

                            instance.chiffre6.Text = chiffre1b

                        Else

                            instance.chiffre5.Text = chiffre1b

                            instance.chiffre6.Text = chiffre4h

                        End If

                        instance.signe3.Text = ":"

                    End If

                End If

                ' Missing rows are blanked and disabled just as in the right-side branch.
                If trd2 = 0 Then

                    instance.chiffre3.Text = "/"

                    instance.chiffre4.Text = "/"

                    instance.resultat2.Text = "/"

                    instance.resultat2.Enabled = False

                End If

                If trh2 = 0 Then

                    instance.chiffre5.Text = "/"

                    instance.chiffre6.Text = "/"

                    instance.resultat3.Text = "/"

                    instance.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then

                    instance.total.Text = "/"

                    instance.total.Enabled = False

                End If

                ' The labels get the same nombrechiffre prefix as in the right-side branch.
                If chiffremultiple = 1 Then

                    instance.m1.Text = nombrechiffre & " x"

                    instance.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        instance.m3.Text = nombrechiffre & " x"

                        instance.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then

                        instance.m5.Text = nombrechiffre & " x"

                        instance.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If

        End If

        ' Third try, reached only when neither side snap happened: snap directly above a placed
        ' piece, 53 px higher in the same column. The anchor's h side is matched with this piece's
        ' b number.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                ' The expression measures the distance from the slot 53 px above
                                ' the anchor. Example: anchor Top 300 and drop Top 250 give 250 -
                                ' 300 + 53 = 3, inside ±10, so the piece snaps to Top 247.
                                If triangle36_5.Top - ctrl.Top + 53 <= 10 And triangle36_5.Top - ctrl.Top + 53 >= -10 And triangle36_5.Left - ctrl.Left <= 10 And triangle36_5.Left - ctrl.Left >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()

                                        ' The anchor's h number becomes row 1's operand, opposite
                                        ' chiffre1b.
                                        chiffre2h = chiffreh

                                        ' ctrl.Top - 53 places the piece exactly one row above.
                                        ' This matches the +53 offset used by the lower-neighbour
                                        ' checks.
                                        triangle36_5.Top = ctrl.Top - 53

                                        triangle36_5.Left = ctrl.Left

                                        triangle36_5.Enabled = False

                                        trg3 = 1

                                    Else

                                        triangle36_5.Top = triangle36_2.Top

                                        triangle36_5.Left = triangle36_2.Left

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Left neighbour after a vertical snap: a placed piece exactly 30 px left whose d side
            ' faces this piece's g side.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle36_5.Left - 30 = ctrl2.Left And triangle36_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            ' The left neighbour's d number is stored for row 2,
                                            ' opposite chiffre1g.
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            triangle36_5.Top = triangle36_2.Top

                                            triangle36_5.Left = triangle36_2.Left

                                            triangle36_5.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' Right-hand neighbour check after a vertical snap, with codes 2 and 4 accepted on its
            ' g side.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle36_5.Left + 30 = ctrl3.Left And triangle36_5.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                            chiffrage()

                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else

                                            triangle36_5.Top = triangle36_2.Top

                                            triangle36_5.Left = triangle36_2.Left

                                            triangle36_5.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' Same overlap guard, now applied after a vertical snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle36_5.Top = ctrl4.Top And triangle36_5.Left = ctrl4.Left And ctrl4.Name <> "triangle36_5" Then

                                    triangle36_5.Enabled = True

                                    triangle36_5.Top = triangle36_2.Top

                                    triangle36_5.Left = triangle36_2.Left

                                    triangle36_5.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Window for a vertical snap. Row 1 pairs the lower anchor's h number with this
            ' piece's b number, 3, and row 2 pairs chiffre3d with chiffre1g when trd3 is 1.
            If trg3 = 1 Then

                Dim instance As New calculseul

                instance.Show()

                If operation = 1 Then

                    instance.chiffre1.Text = chiffre2h

                    instance.chiffre2.Text = chiffre1b

                    instance.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then

                        instance.chiffre1.Text = chiffre2h

                        instance.chiffre2.Text = chiffre1b

                    Else

                        instance.chiffre1.Text = chiffre1b

                        instance.chiffre2.Text = chiffre2h

                    End If

                    instance.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        instance.chiffre1.Text = chiffre2h

                        instance.chiffre2.Text = chiffre1b

                    Else

                        instance.chiffre1.Text = chiffre1b

                        instance.chiffre2.Text = chiffre2h

                    End If

                    instance.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then

                        instance.chiffre1.Text = chiffre2h

                        instance.chiffre2.Text = chiffre1b

                    Else

                        instance.chiffre1.Text = chiffre1b

                        instance.chiffre2.Text = chiffre2h

                    End If

                    instance.signe1.Text = ":"

                End If

                If trd3 = 1 Then

                    If operation = 1 Then

                        instance.chiffre3.Text = chiffre3d

                        instance.chiffre4.Text = chiffre1g

                        instance.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            instance.chiffre3.Text = chiffre3d

                            instance.chiffre4.Text = chiffre1g

                        Else

                            instance.chiffre3.Text = chiffre1g

                            instance.chiffre4.Text = chiffre3d

                        End If

                        instance.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            instance.chiffre3.Text = chiffre3d

                            instance.chiffre4.Text = chiffre1g

                        Else

                            instance.chiffre3.Text = chiffre1g

                            instance.chiffre4.Text = chiffre3d

                        End If

                        instance.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            instance.chiffre3.Text = chiffre3d

                            instance.chiffre4.Text = chiffre1g

                        Else

                            instance.chiffre3.Text = chiffre1g

                            instance.chiffre4.Text = chiffre3d

                        End If

                        instance.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then

                        instance.chiffre5.Text = chiffre4h

                        instance.chiffre6.Text = chiffre1b

                        instance.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            instance.chiffre5.Text = chiffre4h

                            instance.chiffre6.Text = chiffre1b

                        Else

                            instance.chiffre5.Text = chiffre1b

                            instance.chiffre6.Text = chiffre4h

                        End If

                        instance.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            instance.chiffre5.Text = chiffre4h

                            instance.chiffre6.Text = chiffre1b

                        Else

                            instance.chiffre5.Text = chiffre1b

                            instance.chiffre6.Text = chiffre4h

                        End If

                        instance.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            instance.chiffre5.Text = chiffre4h

                            instance.chiffre6.Text = chiffre1b

                        Else

                            instance.chiffre5.Text = chiffre1b

                            instance.chiffre6.Text = chiffre4h

                        End If

                        instance.signe3.Text = ":"

                    End If

                End If

                ' Unmatched rows are blanked and disabled exactly as in the other two branches.
                If trd3 = 0 Then

                    instance.chiffre3.Text = "/"

                    instance.chiffre4.Text = "/"

                    instance.resultat2.Text = "/"

                    instance.resultat2.Enabled = False

                End If

                If trh3 = 0 Then

                    instance.chiffre5.Text = "/"

                    instance.chiffre6.Text = "/"

                    instance.resultat3.Text = "/"

                    instance.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then

                    instance.total.Text = "/"

                    instance.total.Enabled = False

                End If

                ' The labels get the same nombrechiffre prefix, limited to the rows that were
                ' filled.
                If chiffremultiple = 1 Then

                    instance.m1.Text = nombrechiffre & " x"

                    instance.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        instance.m3.Text = nombrechiffre & " x"

                        instance.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then

                        instance.m5.Text = nombrechiffre & " x"

                        instance.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If


        End If

        ' At most one of trg1, trg2 and trg3 can be 1, because each later try is gated on the
        ' earlier flags being 0. A successful drop therefore adds exactly 1 to compteurtriangle.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1

            compteur.Text = compteurtriangle

        End If

        ' With no snap in any direction, for example a drop far from every placed piece, the piece
        ' returns to triangle36_2's position. Enabled is left alone because nothing disabled it on
        ' this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle36_5.Top = triangle36_2.Top

            triangle36_5.Left = triangle36_2.Left

        End If

    End Sub


End Class
