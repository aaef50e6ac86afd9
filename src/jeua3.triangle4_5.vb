' Handles the mouse release on the draggable piece triangle4_5 on a board held in Panel1. A right
' release swaps the piece for its alternate control, triangle4_6. Any other release tries three
' ways of attaching the piece to a fixed piece, in this order: 30 to its right, 30 to its left,
' and 53 above it. Each way checks colour codes through couleur_triangle and reads edge values
' through chiffrage, passing names through the shared fields couleur1, couleur and chiffre. It
' then checks the other neighbours and looks for overlaps. An accepted placement opens a
' calculseul form with up to three exercises built from the shared operation setting, and adds one
' to the placed-piece counter. A colour mismatch or an overlap sends the piece back to
' triangle4_2's position.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Returns nothing. Its effects are all on shared state: the piece's position and Enabled flag,
    ''' the tr* match flags, the chiffre* values, a new exercise form and the counter. Enabled =
    ''' False marks a piece as fixed on the board. That is why every search below considers only
    ''' disabled controls, and why a snap disables this piece.
    ''' </summary>
    Private Sub triangle4_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle4_5.MouseUpEvent
        ' With the VB6-style button codes used by this control, 2 is the right button and 1 the
        ' left. The piece is swapped for triangle4_6, which is brought to the front so it draws
        ' over its neighbours, and nothing else runs.
        If e.button = 2 Then
            Me.triangle4_5.Visible = False
            Me.triangle4_6.Visible = True
            Me.triangle4_6.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears the drag flag. The snapping logic below still runs for any
        ' button other than 2.
        If e.button = 1 Then _mouseDown = False
        ' All nine match flags are shared fields, so they are cleared on every release. The code
        ' below reads them to know which attachment way succeeded and which rows of the exercise
        ' form to fill; stale values from an earlier drop would otherwise leak in.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own edge values. chiffre1g is paired with a piece lying 30 to its
        ' left, chiffre1d with one lying 30 to its right, and chiffre1b with one lying 53 below.
        chiffre1g = 6
        chiffre1d = 8
        chiffre1b = 1

        ' First way: attach 30 to the right of a fixed piece. A runs 1 to 61 and B takes 2, 4 and
        ' 6, giving 183 candidate names. For each name, every control in Panel1 is scanned,
        ' because pieces are matched by Name rather than looked up directly.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only fixed pieces whose Top lies above socle1.Top minus one piece height
                        ' can serve as the anchor for this first snap. The neighbour checks
                        ' further down have no such limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" is eight characters long, so Mid from position 9 keeps
                            ' the "A_B" suffix; a length of 12 just takes the rest. For
                            ' triangle12_4 this builds coul12_4d. That name reaches
                            ' couleur_triangle through the shared couleur1 field, and couleur is
                            ' read right after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop is accepted within 10 pixels, inclusive, of a spot 30 to
                            ' the right of the anchor. Example: with the anchor at Left 100, Top
                            ' 200, a drop at Left 135, Top 195 gives 135 - 130 = 5 and 195 - 200 =
                            ' -5. Both are within range, so the piece snaps to Left 130, Top 200.
                            If ((triangle4_5.Top() - ctrl.Top() <= 10) And (triangle4_5.Top() - ctrl.Top() >= -10)) And ((triangle4_5.Left() - (ctrl.Left() + 30) <= 10) And (triangle4_5.Left() - (ctrl.Left() + 30) >= -10)) Then
                                ' The anchor's d code must be 2 or 4. Code 4 is accepted by every
                                ' side test in this handler, alongside the one code specific to
                                ' that side.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage receives the same coul name through the shared
                                    ' chiffre field. The value read back from chiffred is kept in
                                    ' chiffre2d because the neighbour checks below call chiffrage
                                    ' again.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle4_5.Top = ctrl.Top()
                                    triangle4_5.Left = ctrl.Left() + 30
                                    ' Disabling fixes the piece in place. The scan carries on
                                    ' afterwards, so another anchor within tolerance of the new
                                    ' position can still match and move the piece again.
                                    triangle4_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece jumps back to triangle4_2's
                                    ' position and the handler returns. No flag, form or counter
                                    ' change happens.
                                    triangle4_5.Top = triangle4_2.Top
                                    triangle4_5.Left = triangle4_2.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This check runs only after a snap. It looks for a fixed piece exactly 30 to the right at
        ' the same Top, whose g code must be 1 or 4. Exact equality works here because the snap
        ' has just set exact coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If ((triangle4_5.Left() + 30 = ctrl2.Left()) And ((triangle4_5.Top() = ctrl2.Top()))) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's value fills the second exercise row,
                                        ' where it is paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch with this neighbour undoes the whole
                                        ' placement. The piece is re-enabled because the snap had
                                        ' disabled it, and the handler returns before any form
                                        ' opens.
                                        triangle4_5.Top = triangle4_2.Top
                                        triangle4_5.Left = triangle4_2.Left
                                        triangle4_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' The same kind of check for a fixed piece exactly 53 below at the same Left, whose h code
        ' must be 3 or 4. Its value goes to chiffre4h for the third exercise row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If ((triangle4_5.Top() + 53 = ctrl3.Top()) And ((triangle4_5.Left() = ctrl3.Left()))) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle4_5.Top = triangle4_2.Top
                                        triangle4_5.Left = triangle4_2.Left
                                        triangle4_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Overlap check against the odd-numbered pieces, B = 1, 3 and 5, sitting at exactly this
        ' piece's position. It runs whether or not a snap happened. A hit sends the piece back and
        ' returns before the form and the counter are reached, even though match flags may already
        ' be 1.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle4_5 is itself in this odd-numbered set and, after a snap, is
                            ' disabled at its own position. The name test keeps it from counting
                            ' as an overlap with itself.
                            If triangle4_5.Top() = ctrl4.Top() And triangle4_5.Left() = ctrl4.Left() And (Not ctrl4.Name = "triangle4_5") Then
                                triangle4_5.Enabled = True
                                triangle4_5.Top = triangle4_2.Top
                                triangle4_5.Left = triangle4_2.Left
                                triangle4_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next

        Next


        If trg1 = 1 Then
            ' Each accepted placement creates and shows a new calculseul form. Its labels are
            ' filled after Show.
            Dim frm As New calculseul
            frm.Show()

            ' operation selects the exercise type. 1 adds in a fixed order, 2 and 4 put the larger
            ' value first, and 3 picks the order at random.
            If operation = 1 Then
                frm.chiffre1.Text = chiffre2d
                frm.chiffre2.Text = chiffre1g
                frm.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: with chiffre2d = 3 and chiffre1g = 6, the test 3 > 6 fails, so the row
                ' reads 6 - 3. Equal values also take the Else branch, which leaves chiffre1g
                ' first.
                If chiffre2d > chiffre1g Then
                    frm.chiffre1.Text = chiffre2d
                    frm.chiffre2.Text = chiffre1g
                Else
                    frm.chiffre1.Text = chiffre1g
                    frm.chiffre2.Text = chiffre2d
                End If
                frm.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer, and Rnd returns a value in [0, 1). Int(2 *
                ' Rnd() + 1) is therefore 1 or 2 with even odds. For example, Rnd = 0.7 gives
                ' Int(2.4) = 2, and the operands are swapped.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    frm.chiffre1.Text = chiffre2d
                    frm.chiffre2.Text = chiffre1g
                Else

                    frm.chiffre1.Text = chiffre1g
                    frm.chiffre2.Text = chiffre2d
                End If
                frm.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' Division uses the same larger-first ordering as subtraction, with ":" as the
                ' sign.
                If chiffre2d > chiffre1g Then
                    frm.chiffre1.Text = chiffre2d
                    frm.chiffre2.Text = chiffre1g
                Else
                    frm.chiffre1.Text = chiffre1g
                    frm.chiffre2.Text = chiffre2d
                End If
                frm.signe1.Text = ":"

            End If
            ' The second row is filled only when the neighbour 30 to the right matched. It pairs
            ' that neighbour's chiffre3g with this piece's chiffre1d, using the same ordering
            ' rules as the first row.
            If trd1 = 1 Then

                If operation = 1 Then
                    frm.chiffre3.Text = chiffre3g
                    frm.chiffre4.Text = chiffre1d
                    frm.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        frm.chiffre3.Text = chiffre3g
                        frm.chiffre4.Text = chiffre1d
                    Else
                        frm.chiffre3.Text = chiffre1d
                        frm.chiffre4.Text = chiffre3g
                    End If
                    frm.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so with operation 3 the three rows can
                    ' come out in different orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        frm.chiffre3.Text = chiffre3g
                        frm.chiffre4.Text = chiffre1d
                    Else

                        frm.chiffre3.Text = chiffre1d
                        frm.chiffre4.Text = chiffre3g
                    End If
                    frm.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        frm.chiffre3.Text = chiffre3g
                        frm.chiffre4.Text = chiffre1d
                    Else
                        frm.chiffre3.Text = chiffre1d
                        frm.chiffre4.Text = chiffre3g
                    End If
                    frm.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the value of the piece 53 below, chiffre4h, with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    frm.chiffre5.Text = chiffre4h
                    frm.chiffre6.Text = chiffre1b
                    frm.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        frm.chiffre5.Text = chiffre4h
                        frm.chiffre6.Text = chiffre1b
                    Else
                        frm.chiffre5.Text = chiffre1b
                        frm.chiffre6.Text = chiffre4h
                    End If
                    frm.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frm.chiffre5.Text = chiffre4h
                        frm.chiffre6.Text = chiffre1b
                    Else
                        frm.chiffre5.Text = chiffre1b
                        frm.chiffre6.Text = chiffre4h
                    End If
                    frm.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        frm.chiffre5.Text = chiffre4h
                        frm.chiffre6.Text = chiffre1b
                    Else
                        frm.chiffre5.Text = chiffre1b
                        frm.chiffre6.Text = chiffre4h
                    End If
                    frm.signe3.Text = ":"
                End If
            End If
            ' Unused rows show "/" and have their answer box disabled.
            If trd1 = 0 Then
                frm.chiffre3.Text = "/"
                frm.chiffre4.Text = "/"
                frm.resultat2.Text = "/"
                frm.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                frm.chiffre5.Text = "/"
                frm.chiffre6.Text = "/"
                frm.resultat3.Text = "/"
                frm.resultat3.Enabled = False
            End If
            ' When neither extra row is used, the total box is disabled as well, leaving only the
            ' first exercise to answer.
            If trd1 = 0 And trh1 = 0 Then
                frm.total.Text = "/"
                frm.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each m label for a row in use shows nombrechiffre
            ' followed by " x". m1 and m2 are always set; m3 to m6 are set only for the rows that
            ' matched.
            If chiffremultiple = 1 Then

                frm.m1.Text = nombrechiffre & " x"
                frm.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    frm.m3.Text = nombrechiffre & " x"
                    frm.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    frm.m5.Text = nombrechiffre & " x"
                    frm.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If
        ' Second way, tried only when the first found no anchor: attach 30 to the left of a fixed
        ' piece. The anchor's g code must be 1 or 4, and its value goes to chiffre2g.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: with the anchor at Left 100, Top 200, a drop at Left
                                ' 62, Top 208 gives 62 - 70 = -8 and 208 - 200 = 8. Both are
                                ' within 10, so the piece snaps to Left 70, Top 200.
                                If ((triangle4_5.Top() - ctrl.Top() <= 10) And (triangle4_5.Top() - ctrl.Top() >= -10)) And ((triangle4_5.Left() - (ctrl.Left() - 30) <= 10) And (triangle4_5.Left() - (ctrl.Left() - 30) >= -10)) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle4_5.Top = ctrl.Top()
                                        triangle4_5.Left = ctrl.Left() - 30
                                        triangle4_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not cleared at
                                        ' the start of the handler.
                                        gauche = 1
                                    Else
                                        triangle4_5.Top = triangle4_2.Top
                                        triangle4_5.Left = triangle4_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Checks for a fixed piece exactly 30 to the left at the same Top, whose d code must
            ' be 2 or 4. Its value becomes chiffre3d for the second row.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The piece now sits 30 left of the anchor. A piece at Left -
                                    ' 30 is therefore a second neighbour on the far side, and it
                                    ' must touch exactly.
                                    If ((triangle4_5.Left() - 30 = ctrl2.Left()) And ((triangle4_5.Top() = ctrl2.Top()))) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle4_5.Top = triangle4_2.Top
                                            triangle4_5.Left = triangle4_2.Left
                                            triangle4_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The below-neighbour check matches the first way's. It shares chiffre4h and the
            ' 3-or-4 rule but sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If ((triangle4_5.Top() + 53 = ctrl3.Top()) And ((triangle4_5.Left() = ctrl3.Left()))) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle4_5.Top = triangle4_2.Top
                                            triangle4_5.Left = triangle4_2.Left
                                            triangle4_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            ' Overlap check repeated for this way, again skipping the piece itself. It returns
            ' before the form opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle4_5.Top() = ctrl4.Top() And triangle4_5.Left() = ctrl4.Left() And (Not ctrl4.Name = "triangle4_5") Then
                                    triangle4_5.Enabled = True
                                    triangle4_5.Top = triangle4_2.Top
                                    triangle4_5.Left = triangle4_2.Left
                                    triangle4_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Rows here pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and chiffre4h
            ' with chiffre1b. The pairs are mirrored from the first way because the anchor is on
            ' the other side.
            If trg2 = 1 Then
                Dim frm As New calculseul
                frm.Show()

                If operation = 1 Then
                    frm.chiffre1.Text = chiffre2g
                    frm.chiffre2.Text = chiffre1d
                    frm.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        frm.chiffre1.Text = chiffre2g
                        frm.chiffre2.Text = chiffre1d
                    Else
                        frm.chiffre1.Text = chiffre1d
                        frm.chiffre2.Text = chiffre2g
                    End If
                    frm.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        frm.chiffre1.Text = chiffre2g
                        frm.chiffre2.Text = chiffre1d
                    Else

                        frm.chiffre1.Text = chiffre1d
                        frm.chiffre2.Text = chiffre2g
                    End If
                    frm.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        frm.chiffre1.Text = chiffre2g
                        frm.chiffre2.Text = chiffre1d
                    Else
                        frm.chiffre1.Text = chiffre1d
                        frm.chiffre2.Text = chiffre2g
                    End If
                    frm.signe1.Text = ":"
                End If

                If trd2 = 1 Then


                    If operation = 1 Then
                        frm.chiffre3.Text = chiffre3d
                        frm.chiffre4.Text = chiffre1g
                        frm.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            frm.chiffre3.Text = chiffre3d
                            frm.chiffre4.Text = chiffre1g
                        Else
                            frm.chiffre3.Text = chiffre1g
                            frm.chiffre4.Text = chiffre3d
                        End If
                        frm.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frm.chiffre3.Text = chiffre3d
                            frm.chiffre4.Text = chiffre1g
                        Else

                            frm.chiffre3.Text = chiffre1g
                            frm.chiffre4.Text = chiffre3d
                        End If
                        frm.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            frm.chiffre3.Text = chiffre3d
                            frm.chiffre4.Text = chiffre1g
                        Else
                            frm.chiffre3.Text = chiffre1g
                            frm.chiffre4.Text = chiffre3d
                        End If
                        frm.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        frm.chiffre5.Text = chiffre4h
                        frm.chiffre6.Text = chiffre1b
                        frm.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            frm.chiffre5.Text = chiffre4h
                            frm.chiffre6.Text = chiffre1b
                        Else
                            frm.chiffre5.Text = chiffre1b
                            frm.chiffre6.Text = chiffre4h
                        End If
                        frm.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frm.chiffre5.Text = chiffre4h
                            frm.chiffre6.Text = chiffre1b
                        Else
                            frm.chiffre5.Text = chiffre1b
                            frm.chiffre6.Text = chiffre4h
                        End If
                        frm.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            frm.chiffre5.Text = chiffre4h
                            frm.chiffre6.Text = chiffre1b
                        Else
                            frm.chiffre5.Text = chiffre1b
                            frm.chiffre6.Text = chiffre4h
                        End If
                        frm.signe3.Text = ":"
                    End If
                End If
                ' Rows without a match are blanked and disabled exactly as in the first way, but
                ' driven by trd2 and trh2.
                If trd2 = 0 Then
                    frm.chiffre3.Text = "/"
                    frm.chiffre4.Text = "/"
                    frm.resultat2.Text = "/"
                    frm.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    frm.chiffre5.Text = "/"
                    frm.chiffre6.Text = "/"
                    frm.resultat3.Text = "/"
                    frm.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    frm.total.Text = "/"
                    frm.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    frm.m1.Text = nombrechiffre & " x"
                    frm.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        frm.m3.Text = nombrechiffre & " x"
                        frm.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        frm.m5.Text = nombrechiffre & " x"
                        frm.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If


        End If

        ' Third way, tried only when neither side snap happened: place the piece 53 above a fixed
        ' anchor. The anchor's h code must be 3 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: with the anchor at Top 300, Left 100, a drop at Top
                                ' 250, Left 104 gives 250 - 300 + 53 = 3 and 104 - 100 = 4. Both
                                ' are within 10, so the piece snaps to Top 247, Left 100.
                                If ((triangle4_5.Top() - ctrl.Top() + 53 <= 10) And (triangle4_5.Top() - ctrl.Top() + 53 >= -10)) And ((triangle4_5.Left() - ctrl.Left() <= 10) And (triangle4_5.Left() - ctrl.Left() >= -10)) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle4_5.Top = ctrl.Top() - 53
                                        triangle4_5.Left = ctrl.Left()
                                        triangle4_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle4_5.Top = triangle4_2.Top
                                        triangle4_5.Left = triangle4_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Checks for a fixed piece exactly 30 to the left at the same Top with d code 2 or 4.
            ' Its value goes to chiffre3d and it sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If ((triangle4_5.Left() - 30 = ctrl2.Left()) And ((triangle4_5.Top() = ctrl2.Top()))) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle4_5.Top = triangle4_2.Top
                                            triangle4_5.Left = triangle4_2.Left
                                            triangle4_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Checks for a fixed piece exactly 30 to the right at the same Top with g code 1 or 4.
            ' It also sets trd3, storing its value in chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If ((triangle4_5.Left() + 30 = ctrl3.Left()) And ((triangle4_5.Top() = ctrl3.Top()))) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle4_5.Top = triangle4_2.Top
                                            triangle4_5.Left = triangle4_2.Left
                                            triangle4_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            ' Overlap check for this way. It runs before the form and the counter, like the other
            ' two.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle4_5.Top() = ctrl4.Top() And triangle4_5.Left() = ctrl4.Left() And (Not ctrl4.Name = "triangle4_5") Then
                                    triangle4_5.Enabled = True
                                    triangle4_5.Top = triangle4_2.Top
                                    triangle4_5.Left = triangle4_2.Left
                                    triangle4_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The first row pairs the anchor's chiffre2h with chiffre1b, since the anchor lies 53
            ' below. The second row uses chiffre3d against chiffre1g.
            If trg3 = 1 Then
                Dim frm As New calculseul
                frm.Show()

                If operation = 1 Then
                    frm.chiffre1.Text = chiffre2h
                    frm.chiffre2.Text = chiffre1b
                    frm.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        frm.chiffre1.Text = chiffre2h
                        frm.chiffre2.Text = chiffre1b
                    Else
                        frm.chiffre1.Text = chiffre1b
                        frm.chiffre2.Text = chiffre2h
                    End If
                    frm.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frm.chiffre1.Text = chiffre2h
                        frm.chiffre2.Text = chiffre1b
                    Else
                        frm.chiffre1.Text = chiffre1b
                        frm.chiffre2.Text = chiffre2h
                    End If
                    frm.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        frm.chiffre1.Text = chiffre2h
                        frm.chiffre2.Text = chiffre1b
                    Else
                        frm.chiffre1.Text = chiffre1b
                        frm.chiffre2.Text = chiffre2h
                    End If
                    frm.signe1.Text = ":"
                End If

                If trd3 = 1 Then


                    If operation = 1 Then
                        frm.chiffre3.Text = chiffre3d
                        frm.chiffre4.Text = chiffre1g
                        frm.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            frm.chiffre3.Text = chiffre3d
                            frm.chiffre4.Text = chiffre1g
                        Else
                            frm.chiffre3.Text = chiffre1g
                            frm.chiffre4.Text = chiffre3d
                        End If
                        frm.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frm.chiffre3.Text = chiffre3d
                            frm.chiffre4.Text = chiffre1g
                        Else

                            frm.chiffre3.Text = chiffre1g
                            frm.chiffre4.Text = chiffre3d
                        End If
                        frm.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            frm.chiffre3.Text = chiffre3d
                            frm.chiffre4.Text = chiffre1g
                        Else
                            frm.chiffre3.Text = chiffre1g
                            frm.chiffre4.Text = chiffre3d
                        End If
                        frm.signe2.Text = ":"
                    End If
                End If

                ' The third row is filled only when trh3 is 1, from chiffre4h and chiffre1b.
                If trh3 = 1 Then
                    If operation = 1 Then
                        frm.chiffre5.Text = chiffre4h
                        frm.chiffre6.Text = chiffre1b
                        frm.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            frm.chiffre5.Text = chiffre4h
                            frm.chiffre6.Text = chiffre1b
                        Else
                            frm.chiffre5.Text = chiffre1b
                            frm.chiffre6.Text = chiffre4h
                        End If
                        frm.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frm.chiffre5.Text = chiffre4h
                            frm.chiffre6.Text = chiffre1b
                        Else
                            frm.chiffre5.Text = chiffre1b
                            frm.chiffre6.Text = chiffre4h
                        End If
                        frm.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            frm.chiffre5.Text = chiffre4h
                            frm.chiffre6.Text = chiffre1b
                        Else
                            frm.chiffre5.Text = chiffre1b
                            frm.chiffre6.Text = chiffre4h
                        End If
                        frm.signe3.Text = ":"
                    End If
                End If
                ' Blanking of unused rows follows the same pattern, driven by trd3 and trh3.
                If trd3 = 0 Then
                    frm.chiffre3.Text = "/"
                    frm.chiffre4.Text = "/"
                    frm.resultat2.Text = "/"
                    frm.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    frm.chiffre5.Text = "/"
                    frm.chiffre6.Text = "/"
                    frm.resultat3.Text = "/"
                    frm.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    frm.total.Text = "/"
                    frm.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    frm.m1.Text = nombrechiffre & " x"
                    frm.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        frm.m3.Text = nombrechiffre & " x"
                        frm.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        frm.m5.Text = nombrechiffre & " x"
                        frm.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' If no way snapped, for example after a drop far from any anchor, the piece returns to
        ' triangle4_2's position. Its Enabled flag is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle4_5.Top = triangle4_2.Top
            triangle4_5.Left = triangle4_2.Left
        End If
        ' Each accepted placement adds one to the counter, which is written to the compteur label.
        ' Overlap and mismatch exits return earlier and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
