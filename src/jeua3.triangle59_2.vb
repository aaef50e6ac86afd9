' Handles the end of a drag of the triangle59_2 puzzle piece inside Panel1. It tries to snap the
' piece against a piece already on the board and checks that the touching edges carry accepted
' colour codes. It then opens a calculseul window with one arithmetic row for each touching edge.
' Placed pieces are found by being disabled and by names of the form triangle<number>_<suffix>,
' and every search rebuilds those names to match controls. Colour and digit lookups go through the
' shared fields couleur1/couleur and chiffre with couleur_triangle and chiffrage, so each key must
' be set before its call and each result copied right after. Shared values such as operation,
' chiffremultiple, nombrechiffre and compteurtriangle choose the sign shown and count successful
' placements.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Three placement attempts run in a fixed priority: to the right of a placed piece, then to
    ''' its left, then below it. A later attempt runs only when the earlier ones found no anchor.
    ''' Each attempt snaps within a 10 pixel window, looks for exact-position neighbours, and
    ''' refuses the drop if a placed even-suffix piece already sits on the same spot. It then builds
    ''' the calculation window. Every rejection puts the piece back at triangle59_1's position and
    ''' leaves the handler.
    ''' </summary>
    Private Sub triangle59_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle59_2.MouseUpEvent

        ' Button 2 is the right button. It swaps in triangle59_3 and brings it to the front. The
        ' drop checks below do not run for triangle59_2.
        If e.button = 2 Then
            triangle59_2.Visible = False
            triangle59_3.Visible = True
            triangle59_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button ends the drag state; any other button that is not the right one
        ' still runs the drop checks below with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on every release, because the later branches test them to
        ' know which attempt snapped and which window rows to fill. There is one group of three
        ' per attempt: 1 is right of an anchor, 2 is left of an anchor, 3 is below an anchor.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed digits on triangle59_2's own edges. chiffre1g is paired with a neighbour's
        ' right-side digit, chiffre1d with a neighbour's left-side digit, and chiffre1h with the
        ' digit of the piece directly above. Changing them changes every operand this handler
        ' shows.
        chiffre1g = 9
        chiffre1d = 3
        chiffre1h = 1

        ' Attempt 1 checks every odd-suffix name from triangle1_1 to triangle61_5, 61 × 3 = 183
        ' names. For each name it walks the whole Panel1.Controls collection to find the control
        ' with that name.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed (disabled) pieces count as anchors. They count only while
                        ' triangle59_2 was dropped higher than socle1's top minus one piece
                        ' height, so a drop at the base is never snapped.
                        If ctrl.Enabled = False And triangle59_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-letter prefix "triangle" and keeps
                            ' the number and suffix, so triangle12_3 gives the key coul12_3d for
                            ' that piece's right side. The length 12 only has to cover the rest of
                            ' the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The key is placed in couleur1 before the call and couleur is read
                            ' after it. The call runs for every placed candidate, but only the
                            ' result for the anchor inside the snap window is acted on.
                            couleur_triangle()
                            ' The drop must lie within 10 pixels, both vertically and
                            ' horizontally, of the slot 30 pixels right of the anchor. Example: an
                            ' anchor at Left 200, Top 100 and a drop at 237, 94 give offsets 7 and
                            ' −6, both inside, so the piece snaps to 230, 100.
                            If ((triangle59_2.Top - ctrl.Top) <= 10 And (triangle59_2.Top - ctrl.Top) >= -10) And ((triangle59_2.Left - (ctrl.Left + 30)) <= 10 And (triangle59_2.Left - (ctrl.Left + 30)) >= -10) Then
                                ' Codes 2 and 4 accept a join on the anchor's right side. Any
                                ' other code on an in-range anchor rejects the drop at once,
                                ' without trying other anchors.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage is driven the same way as the colour lookup: the
                                    ' same key goes into chiffre, and the digit comes back in
                                    ' chiffred. It is copied into chiffre2d before any other
                                    ' lookup runs.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece takes the exact slot coordinates so the
                                    ' exact-equality neighbour checks that follow can match.
                                    triangle59_2.Top = ctrl.Top
                                    triangle59_2.Left = ctrl.Left + 30
                                    ' Disabling marks triangle59_2 as placed, which is the same
                                    ' test used for the other pieces. Later reject paths set
                                    ' Enabled back to True to undo it.
                                    triangle59_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On this reject path Enabled has not been cleared yet, so
                                    ' only the position is restored.
                                    triangle59_2.Top = triangle59_1.Top
                                    triangle59_2.Left = triangle59_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbour for attempt 1 is a placed piece exactly 30 pixels right of the snapped
        ' spot, joined through its left side (g key) with code 3 or 4. Exact equality replaces the
        ' 10 pixel window because the piece has already been snapped.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g key is built for every placed candidate, but the colour is
                                ' used only for the piece that sits at the exact neighbouring
                                ' spot.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle59_2.Left + 30 = ctrl2.Left And triangle59_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's left-side digit, shown in row 2 against
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A wrong colour on an adjacent piece undoes the whole
                                        ' placement. The piece goes back to triangle59_1's spot
                                        ' and is enabled again so it can be dragged anew.
                                        triangle59_2.Top = triangle59_1.Top
                                        triangle59_2.Left = triangle59_1.Left
                                        triangle59_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Vertical neighbour for attempt 1 is a placed piece exactly 53 pixels higher with the
        ' same Left. Its bottom side (b key) accepts any code from 1 to 4, so only a code outside
        ' that range rejects the drop.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle59_2.Top - 53 = ctrl3.Top And triangle59_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' The upper piece's bottom digit, shown in row 3 against
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle59_2.Top = triangle59_1.Top
                                        triangle59_2.Left = triangle59_1.Left
                                        triangle59_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Occupancy check over the even-suffix names (_2, _4, _6). If a placed one sits at exactly
        ' the same Top and Left, the drop is undone. triangle59_2 has suffix 2 and is disabled
        ' once snapped, so the name test keeps it from matching itself. This check runs even when
        ' attempt 1 found no anchor.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle59_2.Top = ctrl4.Top And triangle59_2.Left = ctrl4.Left And ctrl4.Name <> "triangle59_2" Then
                                triangle59_2.Enabled = True
                                triangle59_2.Top = triangle59_1.Top
                                triangle59_2.Left = triangle59_1.Left
                                triangle59_2.Enabled = True
                                ' Leaving here skips the calculation window and the placement
                                ' counter.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Calculation window for attempt 1. Row 1 always pairs the anchor's right-side digit with
        ' chiffre1g; rows 2 and 3 are filled only when trd1 or trh1 found a neighbour. operation
        ' picks the sign: 1 is +, 2 is −, 3 is ×, 4 is :.
        If trg1 = 1 Then
            ' A new calculseul form is created for every successful placement; earlier ones are
            ' not closed by this handler.
            Dim nouveaucalcul As New calculseul
            ' The form is shown before its labels are set, and the Text assignments below still
            ' update the open window.
            nouveaucalcul.Show()
            If operation = 1 Then
                nouveaucalcul.chiffre1.Text = chiffre2d
                nouveaucalcul.chiffre2.Text = chiffre1g
                nouveaucalcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value is placed first, so the first operand is never
                ' the smaller one. Example: chiffre2d 7 and chiffre1g 9 show 9 − 7. Equal values
                ' fall to the Else branch, which gives the same pair either way.
                If chiffre2d > chiffre1g Then
                    nouveaucalcul.chiffre1.Text = chiffre2d
                    nouveaucalcul.chiffre2.Text = chiffre1g
                Else
                    nouveaucalcul.chiffre1.Text = chiffre1g
                    nouveaucalcul.chiffre2.Text = chiffre2d
                End If
                nouveaucalcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication order is random. Rnd returns a value in [0,1), so Int(2 * Rnd +
                ' 1) is 1 or 2; for example, Rnd 0.7 gives Int(2.4) = 2, which puts chiffre1g
                ' first. Randomize reseeds from the system timer before each draw.
                Randomize()
                mul = Int((1 + 1) * Rnd() + 1)
                If mul = 1 Then
                    nouveaucalcul.chiffre1.Text = chiffre2d
                    nouveaucalcul.chiffre2.Text = chiffre1g
                Else
                    nouveaucalcul.chiffre1.Text = chiffre1g
                    nouveaucalcul.chiffre2.Text = chiffre2d
                End If
                nouveaucalcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction.
                If chiffre2d > chiffre1g Then
                    nouveaucalcul.chiffre1.Text = chiffre2d
                    nouveaucalcul.chiffre2.Text = chiffre1g
                Else
                    nouveaucalcul.chiffre1.Text = chiffre1g
                    nouveaucalcul.chiffre2.Text = chiffre2d
                End If
                nouveaucalcul.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's left-side digit with chiffre1d and uses the same
            ' sign and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    nouveaucalcul.chiffre3.Text = chiffre3g
                    nouveaucalcul.chiffre4.Text = chiffre1d
                    nouveaucalcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        nouveaucalcul.chiffre3.Text = chiffre3g
                        nouveaucalcul.chiffre4.Text = chiffre1d
                    Else
                        nouveaucalcul.chiffre3.Text = chiffre1d
                        nouveaucalcul.chiffre4.Text = chiffre3g
                    End If
                    nouveaucalcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so rows of one window can differ in
                    ' operand order.
                    Randomize()
                    mul = Int((1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        nouveaucalcul.chiffre3.Text = chiffre3g
                        nouveaucalcul.chiffre4.Text = chiffre1d
                    Else
                        nouveaucalcul.chiffre3.Text = chiffre1d
                        nouveaucalcul.chiffre4.Text = chiffre3g
                    End If
                    nouveaucalcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        nouveaucalcul.chiffre3.Text = chiffre3g
                        nouveaucalcul.chiffre4.Text = chiffre1d
                    Else
                        nouveaucalcul.chiffre3.Text = chiffre1d
                        nouveaucalcul.chiffre4.Text = chiffre3g
                    End If
                    nouveaucalcul.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper piece's bottom digit with chiffre1h and uses the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    nouveaucalcul.chiffre5.Text = chiffre4b
                    nouveaucalcul.chiffre6.Text = chiffre1h
                    nouveaucalcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        nouveaucalcul.chiffre5.Text = chiffre4b
                        nouveaucalcul.chiffre6.Text = chiffre1h
                    Else
                        nouveaucalcul.chiffre5.Text = chiffre1h
                        nouveaucalcul.chiffre6.Text = chiffre4b
                    End If
                    nouveaucalcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        nouveaucalcul.chiffre5.Text = chiffre4b
                        nouveaucalcul.chiffre6.Text = chiffre1h
                    Else
                        nouveaucalcul.chiffre5.Text = chiffre1h
                        nouveaucalcul.chiffre6.Text = chiffre4b
                    End If
                    nouveaucalcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        nouveaucalcul.chiffre5.Text = chiffre4b
                        nouveaucalcul.chiffre6.Text = chiffre1h
                    Else
                        nouveaucalcul.chiffre5.Text = chiffre1h
                        nouveaucalcul.chiffre6.Text = chiffre4b
                    End If
                    nouveaucalcul.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in its operands and result, and its result box is
            ' disabled, so only real joins ask for an answer.
            If trd1 = 0 Then
                nouveaucalcul.chiffre3.Text = "/"
                nouveaucalcul.chiffre4.Text = "/"
                nouveaucalcul.resultat2.Text = "/"
                nouveaucalcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                nouveaucalcul.chiffre5.Text = "/"
                nouveaucalcul.chiffre6.Text = "/"
                nouveaucalcul.resultat3.Text = "/"
                nouveaucalcul.resultat3.Enabled = False
            End If
            ' With only the row-1 join there is nothing to add up, so the total box is disabled as
            ' well.
            If trd1 = 0 And trh1 = 0 Then
                nouveaucalcul.total.Text = "/"
                nouveaucalcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the operand labels of each filled row get the
            ' nombrechiffre multiplier text. Rows shown as "/" keep their labels untouched.
            If chiffremultiple = 1 Then
                nouveaucalcul.m1.Text = nombrechiffre & " x"
                nouveaucalcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    nouveaucalcul.m3.Text = nombrechiffre & " x"
                    nouveaucalcul.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    nouveaucalcul.m5.Text = nombrechiffre & " x"
                    nouveaucalcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Attempt 2 runs only when attempt 1 found no anchor. It snaps triangle59_2 into the slot
        ' 30 pixels left of a placed piece, joining that piece's left side (g key) with code 3 or
        ' 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle59_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This is the same 10 pixel window, centred on ctrl.Left − 30.
                                ' Example: an anchor at 200, 100 and a drop at 165, 108 give
                                ' offsets −5 and 8, so the piece snaps to 170, 100.
                                If ((triangle59_2.Top - ctrl.Top) <= 10 And (triangle59_2.Top - ctrl.Top) >= -10) And ((triangle59_2.Left - (ctrl.Left - 30)) <= 10 And (triangle59_2.Left - (ctrl.Left - 30)) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's left-side digit, paired with chiffre1d in
                                        ' row 1.
                                        chiffre2g = chiffreg
                                        triangle59_2.Top = ctrl.Top
                                        triangle59_2.Left = ctrl.Left - 30
                                        triangle59_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        ' Rejection before snapping: only the position is
                                        ' restored, because Enabled is still True.
                                        triangle59_2.Top = triangle59_1.Top
                                        triangle59_2.Left = triangle59_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The far neighbour of attempt 2 sits exactly 30 pixels left of the snapped spot and
            ' joins through its right side (d key) with code 2 or 4. Its digit pairs with
            ' chiffre1g in row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle59_2.Left - 30 = ctrl2.Left And triangle59_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A wrong colour undoes the snap, restoring the home
                                            ' position and Enabled.
                                            triangle59_2.Top = triangle59_1.Top
                                            triangle59_2.Left = triangle59_1.Left
                                            triangle59_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same piece-above check as in attempt 1: exactly 53 pixels higher, same
            ' Left, any code from 1 to 4. Its digit also lands in chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle59_2.Top - 53 = ctrl3.Top And triangle59_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle59_2.Top = triangle59_1.Top
                                            triangle59_2.Left = triangle59_1.Left
                                            triangle59_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same occupancy check runs for attempt 2, and again it runs even when no anchor
            ' was found.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle59_2.Top = ctrl4.Top And triangle59_2.Left = ctrl4.Left And ctrl4.Name <> "triangle59_2" Then
                                    triangle59_2.Enabled = True
                                    triangle59_2.Top = triangle59_1.Top
                                    triangle59_2.Left = triangle59_1.Left
                                    triangle59_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for attempt 2. Row 1 is chiffre2g with chiffre1d, row 2 is chiffre3d with
            ' chiffre1g, and row 3 is chiffre4b with chiffre1h. Sign and ordering follow the
            ' attempt 1 rules.
            If trg2 = 1 Then
                Dim nouveaucalcul As New calculseul
                nouveaucalcul.Show()
                If operation = 1 Then
                    nouveaucalcul.chiffre1.Text = chiffre2g
                    nouveaucalcul.chiffre2.Text = chiffre1d
                    nouveaucalcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        nouveaucalcul.chiffre1.Text = chiffre2g
                        nouveaucalcul.chiffre2.Text = chiffre1d
                    Else
                        nouveaucalcul.chiffre1.Text = chiffre1d
                        nouveaucalcul.chiffre2.Text = chiffre2g
                    End If
                    nouveaucalcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random multiplication order: mul is 1 or 2, as in attempt 1.
                    Randomize()
                    mul = Int((1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        nouveaucalcul.chiffre1.Text = chiffre2g
                        nouveaucalcul.chiffre2.Text = chiffre1d
                    Else
                        nouveaucalcul.chiffre1.Text = chiffre1d
                        nouveaucalcul.chiffre2.Text = chiffre2g
                    End If
                    nouveaucalcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        nouveaucalcul.chiffre1.Text = chiffre2g
                        nouveaucalcul.chiffre2.Text = chiffre1d
                    Else
                        nouveaucalcul.chiffre1.Text = chiffre1d
                        nouveaucalcul.chiffre2.Text = chiffre2g
                    End If
                    nouveaucalcul.signe1.Text = ":"
                End If
                ' Row 2 is filled only if the far-left neighbour was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        nouveaucalcul.chiffre3.Text = chiffre3d
                        nouveaucalcul.chiffre4.Text = chiffre1g
                        nouveaucalcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nouveaucalcul.chiffre3.Text = chiffre3d
                            nouveaucalcul.chiffre4.Text = chiffre1g
                        Else
                            nouveaucalcul.chiffre3.Text = chiffre1g
                            nouveaucalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaucalcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            nouveaucalcul.chiffre3.Text = chiffre3d
                            nouveaucalcul.chiffre4.Text = chiffre1g
                        Else
                            nouveaucalcul.chiffre3.Text = chiffre1g
                            nouveaucalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaucalcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nouveaucalcul.chiffre3.Text = chiffre3d
                            nouveaucalcul.chiffre4.Text = chiffre1g
                        Else
                            nouveaucalcul.chiffre3.Text = chiffre1g
                            nouveaucalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaucalcul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        nouveaucalcul.chiffre5.Text = chiffre4b
                        nouveaucalcul.chiffre6.Text = chiffre1h
                        nouveaucalcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            nouveaucalcul.chiffre5.Text = chiffre4b
                            nouveaucalcul.chiffre6.Text = chiffre1h
                        Else
                            nouveaucalcul.chiffre5.Text = chiffre1h
                            nouveaucalcul.chiffre6.Text = chiffre4b
                        End If
                        nouveaucalcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            nouveaucalcul.chiffre5.Text = chiffre4b
                            nouveaucalcul.chiffre6.Text = chiffre1h
                        Else
                            nouveaucalcul.chiffre5.Text = chiffre1h
                            nouveaucalcul.chiffre6.Text = chiffre4b
                        End If
                        nouveaucalcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            nouveaucalcul.chiffre5.Text = chiffre4b
                            nouveaucalcul.chiffre6.Text = chiffre1h
                        Else
                            nouveaucalcul.chiffre5.Text = chiffre1h
                            nouveaucalcul.chiffre6.Text = chiffre4b
                        End If
                        nouveaucalcul.signe3.Text = ":"
                    End If
                End If
                ' Missing joins turn into "/" rows with disabled results, and the total is
                ' disabled when both are missing.
                If trd2 = 0 Then
                    nouveaucalcul.chiffre3.Text = "/"
                    nouveaucalcul.chiffre4.Text = "/"
                    nouveaucalcul.resultat2.Text = "/"
                    nouveaucalcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    nouveaucalcul.chiffre5.Text = "/"
                    nouveaucalcul.chiffre6.Text = "/"
                    nouveaucalcul.resultat3.Text = "/"
                    nouveaucalcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    nouveaucalcul.total.Text = "/"
                    nouveaucalcul.total.Enabled = False
                End If
                ' Multiplier labels follow the same rule as in attempt 1, driven by trd2 and trh2.
                If chiffremultiple = 1 Then
                    nouveaucalcul.m1.Text = nombrechiffre & " x"
                    nouveaucalcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        nouveaucalcul.m3.Text = nombrechiffre & " x"
                        nouveaucalcul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        nouveaucalcul.m5.Text = nombrechiffre & " x"
                        nouveaucalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Attempt 3 runs only when neither side snap happened. It hangs triangle59_2 directly
        ' under a placed piece, 53 pixels lower with the same Left, through that piece's bottom
        ' side (b key), which accepts any code from 1 to 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle59_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred on ctrl.Top + 53. Example: an anchor at
                                ' Top 100 and a drop at Top 160 give 160 − 100 − 53 = 7, which is
                                ' inside, so the piece snaps to Top 153 at the anchor's Left.
                                If ((triangle59_2.Top - ctrl.Top - 53) <= 10 And (triangle59_2.Top - ctrl.Top - 53) >= -10) And ((triangle59_2.Left - ctrl.Left) <= 10 And (triangle59_2.Left - ctrl.Left) >= -10) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' The anchor's bottom digit, paired with chiffre1h in row
                                        ' 1.
                                        chiffre2b = chiffreb
                                        triangle59_2.Top = ctrl.Top + 53
                                        triangle59_2.Left = ctrl.Left
                                        triangle59_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle59_2.Top = triangle59_1.Top
                                        triangle59_2.Left = triangle59_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour of the hanging piece: exactly 30 pixels left, joined through its
            ' right side (d key) with code 2 or 4. Its digit pairs with chiffre1g in row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle59_2.Left - 30 = ctrl2.Left And triangle59_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle59_2.Top = triangle59_1.Top
                                            triangle59_2.Left = triangle59_1.Left
                                            triangle59_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right neighbour: exactly 30 pixels right, joined through its left side (g key) with
            ' code 3 or 4. Unlike the other attempts, row 3 here holds this side join (chiffre4g
            ' with chiffre1d), not a vertical one, and its flag is trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle59_2.Left + 30 = ctrl3.Left And triangle59_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            ' A wrong colour here also undoes the snap and enables
                                            ' the piece again.
                                            triangle59_2.Top = triangle59_1.Top
                                            triangle59_2.Left = triangle59_1.Left
                                            triangle59_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same occupancy check against placed even-suffix pieces.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle59_2.Top = ctrl4.Top And triangle59_2.Left = ctrl4.Left And ctrl4.Name <> "triangle59_2" Then
                                    triangle59_2.Enabled = True
                                    triangle59_2.Top = triangle59_1.Top
                                    triangle59_2.Left = triangle59_1.Left
                                    triangle59_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for attempt 3. Row 1 is chiffre2b with chiffre1h, row 2 is chiffre3d with
            ' chiffre1g, and row 3 is chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim nouveaucalcul As New calculseul
                nouveaucalcul.Show()
                If operation = 1 Then
                    nouveaucalcul.chiffre1.Text = chiffre2b
                    nouveaucalcul.chiffre2.Text = chiffre1h
                    nouveaucalcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        nouveaucalcul.chiffre1.Text = chiffre2b
                        nouveaucalcul.chiffre2.Text = chiffre1h
                    Else
                        nouveaucalcul.chiffre1.Text = chiffre1h
                        nouveaucalcul.chiffre2.Text = chiffre2b
                    End If
                    nouveaucalcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        nouveaucalcul.chiffre1.Text = chiffre2b
                        nouveaucalcul.chiffre2.Text = chiffre1h
                    Else
                        nouveaucalcul.chiffre1.Text = chiffre1h
                        nouveaucalcul.chiffre2.Text = chiffre2b
                    End If
                    nouveaucalcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        nouveaucalcul.chiffre1.Text = chiffre2b
                        nouveaucalcul.chiffre2.Text = chiffre1h
                    Else
                        nouveaucalcul.chiffre1.Text = chiffre1h
                        nouveaucalcul.chiffre2.Text = chiffre2b
                    End If
                    nouveaucalcul.signe1.Text = ":"
                End If
                ' Row 2 is filled only if the left neighbour was found.
                If trd3 = 1 Then
                    If operation = 1 Then
                        nouveaucalcul.chiffre3.Text = chiffre3d
                        nouveaucalcul.chiffre4.Text = chiffre1g
                        nouveaucalcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nouveaucalcul.chiffre3.Text = chiffre3d
                            nouveaucalcul.chiffre4.Text = chiffre1g
                        Else
                            nouveaucalcul.chiffre3.Text = chiffre1g
                            nouveaucalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaucalcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            nouveaucalcul.chiffre3.Text = chiffre3d
                            nouveaucalcul.chiffre4.Text = chiffre1g
                        Else
                            nouveaucalcul.chiffre3.Text = chiffre1g
                            nouveaucalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaucalcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nouveaucalcul.chiffre3.Text = chiffre3d
                            nouveaucalcul.chiffre4.Text = chiffre1g
                        Else
                            nouveaucalcul.chiffre3.Text = chiffre1g
                            nouveaucalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaucalcul.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only if the right neighbour was found, and it uses chiffre1d
                ' rather than chiffre1h.
                If trh3 = 1 Then
                    If operation = 1 Then
                        nouveaucalcul.chiffre5.Text = chiffre4g
                        nouveaucalcul.chiffre6.Text = chiffre1d
                        nouveaucalcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            nouveaucalcul.chiffre5.Text = chiffre4g
                            nouveaucalcul.chiffre6.Text = chiffre1d
                        Else
                            nouveaucalcul.chiffre5.Text = chiffre1d
                            nouveaucalcul.chiffre6.Text = chiffre4g
                        End If
                        nouveaucalcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            nouveaucalcul.chiffre5.Text = chiffre4g
                            nouveaucalcul.chiffre6.Text = chiffre1d
                        Else
                            nouveaucalcul.chiffre5.Text = chiffre1d
                            nouveaucalcul.chiffre6.Text = chiffre4g
                        End If
                        nouveaucalcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            nouveaucalcul.chiffre5.Text = chiffre4g
                            nouveaucalcul.chiffre6.Text = chiffre1d
                        Else
                            nouveaucalcul.chiffre5.Text = chiffre1d
                            nouveaucalcul.chiffre6.Text = chiffre4g
                        End If
                        nouveaucalcul.signe3.Text = ":"
                    End If
                End If
                ' Unfilled rows show "/" and are disabled, and the total is disabled when both are
                ' empty, as in the other attempts.
                If trd3 = 0 Then
                    nouveaucalcul.chiffre3.Text = "/"
                    nouveaucalcul.chiffre4.Text = "/"
                    nouveaucalcul.resultat2.Text = "/"
                    nouveaucalcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    nouveaucalcul.chiffre5.Text = "/"
                    nouveaucalcul.chiffre6.Text = "/"
                    nouveaucalcul.resultat3.Text = "/"
                    nouveaucalcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    nouveaucalcul.total.Text = "/"
                    nouveaucalcul.total.Enabled = False
                End If
                ' Multiplier labels follow trd3 and trh3 in the same way as the other attempts.
                If chiffremultiple = 1 Then
                    nouveaucalcul.m1.Text = nombrechiffre & " x"
                    nouveaucalcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        nouveaucalcul.m3.Text = nombrechiffre & " x"
                        nouveaucalcul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        nouveaucalcul.m5.Text = nombrechiffre & " x"
                        nouveaucalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' If no attempt snapped, the piece goes back to triangle59_1's position. Every reject path
        ' that already moved it has left the handler before this point.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle59_2.Top = triangle59_1.Top
            triangle59_2.Left = triangle59_1.Left
        End If
        ' Each successful placement raises the shared counter by one and shows it in compteur.
        ' Rejected drops never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
