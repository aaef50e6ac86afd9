' Handles the release of the draggable tile triangle60_3 on Panel1. It snaps the tile against a
' tile that is already placed and builds a calculseul exercise form from the edge values that are
' paired by that contact. Three anchor positions are tried in a fixed order: right of a tile, left
' of it, then 53 pixels above it. After a snap, neighbour scans look for more touching tiles, and
' an overlap scan rejects any spot that is already taken. Shared fields carry values into and out
' of couleur_triangle and chiffrage, so each input is set just before the call whose result is
' then read.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Release handler for tile triangle60_3. Right button (2) swaps it for triangle60_4, and left
    ''' button (1) ends the drag. After a left release it tries three ways of attaching: to the
    ''' right of a placed tile, to its left, or above it. Each later way is tried only when the
    ''' earlier ones found nothing.
    ''' </summary>
    Private Sub triangle60_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle60_3.MouseUpEvent
        ' Button code 2 hides this tile, brings triangle60_4 to the front and leaves before any
        ' flag reset, snapping or counting, so triangle60_3 keeps whatever position it had.
        If e.button = 2 Then
            triangle60_3.Visible = False
            triangle60_4.Visible = True
            triangle60_4.BringToFront()
            Exit Sub
        End If
        ' Only button code 1 clears _mouseDown. Any other code except 2 still runs all the
        ' snapping below, with _mouseDown left unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are not declared in this handler, so they are cleared on every release.
        ' Without this, a flag left at 1 from an earlier drop would make the branches below build
        ' a form or count a tile for this drop. trg1, trg2 and trg3 record which anchor attempt
        ' succeeded. The trd and trh flags record the extra neighbours found after it.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are fixed values for this tile's own three edges. Each row of the exercise pairs
        ' one of them with the edge value read from a neighbour. For example, a right-side
        ' attachment pairs the anchor's value with chiffre1g = 5.
        chiffre1g = 5
        chiffre1d = 2
        chiffre1b = 7

        'première itération 
        For a = 1 To 61
            ' The candidate anchors are the even-numbered tiles triangleA_2, triangleA_4 and
            ' triangleA_6, for A from 1 to 61. Each name is built first and then compared with
            ' every control in Panel1, so a name that has no control simply matches nothing.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Only disabled tiles qualify, which is the state this handler gives a
                        ' tile when it snaps. They must also have a Top that is above socle1's Top
                        ' by more than one tile height. Tiles lower than that never serve as the
                        ' anchor for this first attachment.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest, so triangle12_4 yields couleur1 = "coul12_4d".
                            ' couleur_triangle is then called, and its outcome is read from
                            ' couleur before couleur1 changes again.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap test for sitting to the right: the tile's Left must be within
                            ' 10 pixels of the anchor's Left + 30, and its Top within 10 pixels of
                            ' the anchor's Top. Example: an anchor at Left 100, Top 200 and a drop
                            ' at Left 137, Top 195 give differences of 7 and -5, so the tile snaps
                            ' to Left 130, Top 200.
                            If triangle60_3.Top - ctrl.Top <= 10 And triangle60_3.Top - ctrl.Top >= -10 And triangle60_3.Left - (ctrl.Left + 30) <= 10 And triangle60_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur values 2 and 4 allow an attachment on this side. A
                                ' tile that passes the distance test with any other value sends
                                ' this tile back to triangle60_2's position and ends the handler.
                                ' In that case no form is built and the counter is untouched.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage gets the same code string and leaves its result in
                                    ' chiffred. That result is copied at once into chiffre2d as
                                    ' the anchor's half of the first row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The position is set to exact offsets from the anchor. The
                                    ' neighbour and overlap scans below rely on this, because they
                                    ' compare with = and allow no tolerance.
                                    triangle60_3.Top = ctrl.Top
                                    triangle60_3.Left = ctrl.Left + 30
                                    ' Disabling marks this tile as placed, the same state the
                                    ' scans require of an anchor. The loop does not stop at this
                                    ' point: a later tile that also passes both tests re-snaps
                                    ' this tile and overwrites chiffre2d.
                                    triangle60_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejection puts the tile back at triangle60_2's position.
                                    ' Enabled is not touched here.
                                    triangle60_3.Top = triangle60_2.Top
                                    triangle60_3.Left = triangle60_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next
        'deuxième itération
        If trg1 = 1 Then

            ' The second scan runs only after a right-side snap. It looks for a placed tile
            ' exactly 30 pixels further right on the same Top and reads that tile's code ending in
            ' "g". The socle1 height limit is not applied to neighbours.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality holds only because the snap above set whole
                                ' offsets. Example: this tile at Left 130, Top 200 matches a tile
                                ' at Left 160, Top 200.
                                If triangle60_3.Left + 30 = ctrl2.Left And triangle60_3.Top = ctrl2.Top Then
                                    ' couleur values 1 to 4 are accepted. Any other value undoes
                                    ' the snap, re-enables this tile so it counts as unplaced
                                    ' again, and leaves without a form.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the neighbour's half of the second
                                        ' row, which the form later pairs with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle60_3.Top = triangle60_2.Top
                                        triangle60_3.Left = triangle60_2.Left
                                        triangle60_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        'troisième itération
        If trg1 = 1 Then

            ' The third scan also runs only after a right-side snap. It looks for a placed tile
            ' exactly 53 pixels lower at the same Left, read with its code ending in "h", and
            ' accepts only couleur 3 or 4. Example: this tile at Top 200 matches a tile at Top
            ' 253.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle60_3.Top + 53 = ctrl3.Top And triangle60_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' All three branches store their third-row neighbour value
                                        ' in the same field, chiffre4h.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' A rejection here also re-enables the tile, because it
                                        ' had already been disabled by the snap.
                                        triangle60_3.Top = triangle60_2.Top
                                        triangle60_3.Left = triangle60_2.Left
                                        triangle60_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        'quatrième itération juste pour resolde triangles 60 
        For h = 1 To 61
            ' This overlap check covers the odd-numbered tiles triangleH_1, _3 and _5. If a placed
            ' one has exactly this tile's Top and Left, the drop is undone and the handler leaves.
            ' The name test skips triangle60_3 itself, which is odd-numbered and has just been
            ' disabled. The check runs even when no anchor was found; in that case the tile is
            ' still where it was dropped.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle60_3.Top = ctrl4.Top And triangle60_3.Left = ctrl4.Left And ctrl4.Name <> "triangle60_3" Then
                                ' Enabled is set to True both before and after the move, so the
                                ' tile always leaves this path in the unplaced state.
                                triangle60_3.Enabled = True
                                triangle60_3.Top = triangle60_2.Top
                                triangle60_3.Left = triangle60_2.Left
                                triangle60_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' A calculseul form is created and shown only when the right-side attachment succeeded.
        ' Its labels are filled after Show, on the form that is already displayed.
        If trg1 = 1 Then
            Dim bloc1 As New calculseul
            bloc1.Show()
            ' operation picks the sign of each row. Codes 1 (addition) and 3 (multiplication) are
            ' the only ones that may keep the anchor value first. Codes 2 (subtraction) and 4
            ' (division) put first whichever value wins the > comparison. Example: with chiffre2d
            ' = 3 and chiffre1g = 5 under operation 2, 3 > 5 is false, so the row reads 5 - 3.
            If operation = 1 Then
                bloc1.chiffre1.Text = chiffre2d
                bloc1.chiffre2.Text = chiffre1g
                bloc1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Putting the value that wins the > comparison first keeps the left operand the
                ' larger one, as in the subtraction example above.
                If chiffre2d > chiffre1g Then
                    bloc1.chiffre1.Text = chiffre2d
                    bloc1.chiffre2.Text = chiffre1g
                Else
                    bloc1.chiffre1.Text = chiffre1g
                    bloc1.chiffre2.Text = chiffre2d
                End If
                bloc1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator. Rnd returns a value in [0, 1), so Int(2 * Rnd()
                ' + 1) is 1 or 2, and the two operand orders are about equally likely.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    bloc1.chiffre1.Text = chiffre2d
                    bloc1.chiffre2.Text = chiffre1g
                Else
                    bloc1.chiffre1.Text = chiffre1g
                    bloc1.chiffre2.Text = chiffre2d
                End If
                bloc1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same ordering rule as subtraction. For example, 7 and 2 give 7
                ' : 2, never 2 : 7.
                If chiffre2d > chiffre1g Then
                    bloc1.chiffre1.Text = chiffre2d
                    bloc1.chiffre2.Text = chiffre1g
                Else
                    bloc1.chiffre1.Text = chiffre1g
                    bloc1.chiffre2.Text = chiffre2d
                End If
                bloc1.signe1.Text = ":"
            End If
            ' The second row is filled only when the right neighbour was found. It pairs chiffre3g
            ' with this tile's chiffre1d under the same ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    bloc1.chiffre3.Text = chiffre3g
                    bloc1.chiffre4.Text = chiffre1d
                    bloc1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        bloc1.chiffre3.Text = chiffre3g
                        bloc1.chiffre4.Text = chiffre1d
                    Else
                        bloc1.chiffre3.Text = chiffre1d
                        bloc1.chiffre4.Text = chiffre3g
                    End If
                    bloc1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        bloc1.chiffre3.Text = chiffre3g
                        bloc1.chiffre4.Text = chiffre1d
                    Else
                        bloc1.chiffre3.Text = chiffre1d
                        bloc1.chiffre4.Text = chiffre3g
                    End If
                    bloc1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        bloc1.chiffre3.Text = chiffre3g
                        bloc1.chiffre4.Text = chiffre1d
                    Else
                        bloc1.chiffre3.Text = chiffre1d
                        bloc1.chiffre4.Text = chiffre3g
                    End If
                    bloc1.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only when the tile below was found. It pairs chiffre4h with
            ' this tile's chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then
                    bloc1.chiffre5.Text = chiffre4h
                    bloc1.chiffre6.Text = chiffre1b
                    bloc1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        bloc1.chiffre5.Text = chiffre4h
                        bloc1.chiffre6.Text = chiffre1b
                    Else
                        bloc1.chiffre5.Text = chiffre1b
                        bloc1.chiffre6.Text = chiffre4h
                    End If
                    bloc1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        bloc1.chiffre5.Text = chiffre4h
                        bloc1.chiffre6.Text = chiffre1b
                    Else
                        bloc1.chiffre5.Text = chiffre1b
                        bloc1.chiffre6.Text = chiffre4h
                    End If
                    bloc1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        bloc1.chiffre5.Text = chiffre4h
                        bloc1.chiffre6.Text = chiffre1b
                    Else
                        bloc1.chiffre5.Text = chiffre1b
                        bloc1.chiffre6.Text = chiffre4h
                    End If
                    bloc1.signe3.Text = ":"
                End If

            End If
            ' A row with no neighbour shows "/" in both operands and in its result box. That
            ' result box is also disabled so it cannot be filled in.
            If trd1 = 0 Then
                bloc1.chiffre3.Text = "/"
                bloc1.chiffre4.Text = "/"
                bloc1.resultat2.Text = "/"
                bloc1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                bloc1.chiffre5.Text = "/"
                bloc1.chiffre6.Text = "/"
                bloc1.resultat3.Text = "/"
                bloc1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing. If at least one
            ' extra row is present, it stays usable.
            If trd1 = 0 And trh1 = 0 Then
                bloc1.total.Text = "/"
                bloc1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels next to the operands show nombrechiffre
            ' followed by " x". Only the first row's labels and those of rows that are actually
            ' present are written.
            If chiffremultiple = 1 Then
                bloc1.m1.Text = nombrechiffre & " x"
                bloc1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    bloc1.m3.Text = nombrechiffre & " x"
                    bloc1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    bloc1.m5.Text = nombrechiffre & " x"
                    bloc1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' The second attempt runs only when no right-side anchor was found. The tile snaps to the
        ' anchor's Left - 30, again within 10 pixels on both axes, and reads the anchor's code
        ' ending in "g", accepting couleur 1 to 4. Example: an anchor at Left 100, Top 200 and a
        ' drop at Left 65, Top 208 give differences of -5 and 8, so the tile snaps to Left 70, Top
        ' 200.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle60_3.Top - ctrl.Top <= 10 And triangle60_3.Top - ctrl.Top >= -10 And triangle60_3.Left - (ctrl.Left - 30) <= 10 And triangle60_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g becomes the anchor's half of the first row,
                                        ' which the form later pairs with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle60_3.Top = ctrl.Top
                                        triangle60_3.Left = ctrl.Left - 30
                                        triangle60_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle60_3.Top = triangle60_2.Top
                                        triangle60_3.Left = triangle60_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' After a left-side snap, the extra neighbour is sought another 30 pixels further left
            ' on the same Top. It is read with its code ending in "d" and accepted only for
            ' couleur 2 or 4. On success its value goes to chiffre3d and trd2 is set.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle60_3.Left - 30 = ctrl2.Left And triangle60_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle60_3.Top = triangle60_2.Top
                                            triangle60_3.Left = triangle60_2.Left
                                            triangle60_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This below-neighbour scan matches the one after the right-side snap: exactly 53
            ' pixels lower at the same Left, code ending in "h", couleur 3 or 4, result in
            ' chiffre4h.
            If trg2 = 1 Then
                '------------------------------------------------------------------nv
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle60_3.Top + 53 = ctrl3.Top And triangle60_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle60_3.Top = triangle60_2.Top
                                            triangle60_3.Left = triangle60_2.Left
                                            triangle60_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' This is the same overlap check as after the first attempt. When trg2 is 0, the tile
            ' has not been moved and is still where it was dropped.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_3.Top = ctrl4.Top And triangle60_3.Left = ctrl4.Left And ctrl4.Name <> "triangle60_3" Then
                                    triangle60_3.Enabled = True
                                    triangle60_3.Top = triangle60_2.Top
                                    triangle60_3.Left = triangle60_2.Left
                                    triangle60_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' The form for a left-side attachment pairs chiffre2g with chiffre1d in its first row.
            ' The second row pairs chiffre3d with chiffre1g, and the third pairs chiffre4h with
            ' chiffre1b, all under the same operation rules as the first form.
            If trg2 = 1 Then
                Dim bloc2 As New calculseul
                bloc2.Show()
                If operation = 1 Then
                    bloc2.chiffre1.Text = chiffre2g
                    bloc2.chiffre2.Text = chiffre1d
                    bloc2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: with chiffre2g = 6 and chiffre1d = 2 under operation 2, 6 > 2
                    ' holds, so the row reads 6 - 2.
                    If chiffre2g > chiffre1d Then
                        bloc2.chiffre1.Text = chiffre2g
                        bloc2.chiffre2.Text = chiffre1d
                    Else
                        bloc2.chiffre1.Text = chiffre1d
                        bloc2.chiffre2.Text = chiffre2g
                    End If
                    bloc2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        bloc2.chiffre1.Text = chiffre2g
                        bloc2.chiffre2.Text = chiffre1d
                    Else
                        bloc2.chiffre1.Text = chiffre1d
                        bloc2.chiffre2.Text = chiffre2g
                    End If
                    bloc2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        bloc2.chiffre1.Text = chiffre2g
                        bloc2.chiffre2.Text = chiffre1d
                    Else
                        bloc2.chiffre1.Text = chiffre1d
                        bloc2.chiffre2.Text = chiffre2g
                    End If
                    bloc2.signe1.Text = ":"
                End If
                ' The second row of this form uses the neighbour found further left and this
                ' tile's chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        bloc2.chiffre3.Text = chiffre3d
                        bloc2.chiffre4.Text = chiffre1g
                        bloc2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            bloc2.chiffre3.Text = chiffre3d
                            bloc2.chiffre4.Text = chiffre1g
                        Else
                            bloc2.chiffre3.Text = chiffre1g
                            bloc2.chiffre4.Text = chiffre3d
                        End If
                        bloc2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            bloc2.chiffre3.Text = chiffre3d
                            bloc2.chiffre4.Text = chiffre1g
                        Else
                            bloc2.chiffre3.Text = chiffre1g
                            bloc2.chiffre4.Text = chiffre3d
                        End If
                        bloc2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            bloc2.chiffre3.Text = chiffre3d
                            bloc2.chiffre4.Text = chiffre1g
                        Else
                            bloc2.chiffre3.Text = chiffre1g
                            bloc2.chiffre4.Text = chiffre3d
                        End If
                        bloc2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then

                    If operation = 1 Then
                        bloc2.chiffre5.Text = chiffre4h
                        bloc2.chiffre6.Text = chiffre1b
                        bloc2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            bloc2.chiffre5.Text = chiffre4h
                            bloc2.chiffre6.Text = chiffre1b
                        Else
                            bloc2.chiffre5.Text = chiffre1b
                            bloc2.chiffre6.Text = chiffre4h
                        End If
                        bloc2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            bloc2.chiffre5.Text = chiffre4h
                            bloc2.chiffre6.Text = chiffre1b
                        Else
                            bloc2.chiffre5.Text = chiffre1b
                            bloc2.chiffre6.Text = chiffre4h
                        End If
                        bloc2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            bloc2.chiffre5.Text = chiffre4h
                            bloc2.chiffre6.Text = chiffre1b
                        Else
                            bloc2.chiffre5.Text = chiffre1b
                            bloc2.chiffre6.Text = chiffre4h
                        End If
                        bloc2.signe3.Text = ":"
                    End If

                End If

                ' The "/" filling and disabling for missing rows follow the same rules as the
                ' first form, driven here by trd2 and trh2.
                If trd2 = 0 Then
                    bloc2.chiffre3.Text = "/"
                    bloc2.chiffre4.Text = "/"
                    bloc2.resultat2.Text = "/"
                    bloc2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    bloc2.chiffre5.Text = "/"
                    bloc2.chiffre6.Text = "/"
                    bloc2.resultat3.Text = "/"
                    bloc2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    bloc2.total.Text = "/"
                    bloc2.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as in the first form, keyed on trd2
                ' and trh2.
                If chiffremultiple = 1 Then
                    bloc2.m1.Text = nombrechiffre & " x"
                    bloc2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        bloc2.m3.Text = nombrechiffre & " x"
                        bloc2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        bloc2.m5.Text = nombrechiffre & " x"
                        bloc2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' The third attempt runs only when both side attachments failed. Here the anchor must lie
        ' about 53 pixels below the drop, with the same Left within 10 pixels. The test adds 53 to
        ' Top - ctrl.Top. Example: a drop at Top 150 over an anchor at Top 200 gives 150 - 200 +
        ' 53 = 3, which is within 10, so the tile snaps to Top 147 at the anchor's Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle60_3.Top - ctrl.Top + 53 <= 10 And triangle60_3.Top - ctrl.Top + 53 >= -10 And triangle60_3.Left - ctrl.Left <= 10 And triangle60_3.Left - ctrl.Left >= -10 Then
                                    ' Only couleur 3 or 4 on the anchor's code ending in "h"
                                    ' accepts the tile above it. Any other value sends the tile
                                    ' back to triangle60_2's spot and leaves.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h becomes the anchor's half of the first row,
                                        ' which the form later pairs with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle60_3.Top = ctrl.Top - 53
                                        triangle60_3.Left = ctrl.Left
                                        triangle60_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle60_3.Top = triangle60_2.Top
                                        triangle60_3.Left = triangle60_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' After snapping above an anchor, a neighbour exactly 30 pixels to the left on the
            ' same Top is read with its code ending in "d". It is accepted only for couleur 2 or 4
            ' and stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle60_3.Left - 30 = ctrl2.Left And triangle60_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle60_3.Top = triangle60_2.Top
                                            triangle60_3.Left = triangle60_2.Left
                                            triangle60_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A neighbour exactly 30 pixels to the right on the same Top is also looked for, with
            ' its code ending in "g" and couleur 1 to 4 accepted. The value is stored in
            ' chiffre3g, and the same flag trd3 is set, so a neighbour on either side marks the
            ' second row as present.
            If trg3 = 1 Then
                '------------------------------------------------------------------nv
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle60_3.Left + 30 = ctrl3.Left And triangle60_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle60_3.Top = triangle60_2.Top
                                            triangle60_3.Left = triangle60_2.Left
                                            triangle60_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' This overlap check is the same one used after the other two attempts. It runs
            ' whether or not the third attempt found an anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_3.Top = ctrl4.Top And triangle60_3.Left = ctrl4.Left And ctrl4.Name <> "triangle60_3" Then
                                    triangle60_3.Enabled = True
                                    triangle60_3.Top = triangle60_2.Top
                                    triangle60_3.Left = triangle60_2.Left
                                    triangle60_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' The form for an attachment above an anchor pairs chiffre2h with chiffre1b in its
            ' first row and chiffre3d with chiffre1g in its second.
            If trg3 = 1 Then
                Dim bloc3 As New calculseul
                bloc3.Show()
                If operation = 1 Then
                    bloc3.chiffre1.Text = chiffre2h
                    bloc3.chiffre2.Text = chiffre1b
                    bloc3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        bloc3.chiffre1.Text = chiffre2h
                        bloc3.chiffre2.Text = chiffre1b
                    Else
                        bloc3.chiffre1.Text = chiffre1b
                        bloc3.chiffre2.Text = chiffre2h
                    End If
                    bloc3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        bloc3.chiffre1.Text = chiffre2h
                        bloc3.chiffre2.Text = chiffre1b
                    Else
                        bloc3.chiffre1.Text = chiffre1b
                        bloc3.chiffre2.Text = chiffre2h
                    End If
                    bloc3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        bloc3.chiffre1.Text = chiffre2h
                        bloc3.chiffre2.Text = chiffre1b
                    Else
                        bloc3.chiffre1.Text = chiffre1b
                        bloc3.chiffre2.Text = chiffre2h
                    End If
                    bloc3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        bloc3.chiffre3.Text = chiffre3d
                        bloc3.chiffre4.Text = chiffre1g
                        bloc3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            bloc3.chiffre3.Text = chiffre3d
                            bloc3.chiffre4.Text = chiffre1g
                        Else
                            bloc3.chiffre3.Text = chiffre1g
                            bloc3.chiffre4.Text = chiffre3d
                        End If
                        bloc3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            bloc3.chiffre3.Text = chiffre3d
                            bloc3.chiffre4.Text = chiffre1g
                        Else
                            bloc3.chiffre3.Text = chiffre1g
                            bloc3.chiffre4.Text = chiffre3d
                        End If
                        bloc3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            bloc3.chiffre3.Text = chiffre3d
                            bloc3.chiffre4.Text = chiffre1g
                        Else
                            bloc3.chiffre3.Text = chiffre1g
                            bloc3.chiffre4.Text = chiffre3d
                        End If
                        bloc3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then

                    If operation = 1 Then
                        bloc3.chiffre5.Text = chiffre4h
                        bloc3.chiffre6.Text = chiffre1b
                        bloc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            bloc3.chiffre5.Text = chiffre4h
                            bloc3.chiffre6.Text = chiffre1b
                        Else
                            bloc3.chiffre5.Text = chiffre1b
                            bloc3.chiffre6.Text = chiffre4h
                        End If
                        bloc3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            bloc3.chiffre5.Text = chiffre4h
                            bloc3.chiffre6.Text = chiffre1b
                        Else
                            bloc3.chiffre5.Text = chiffre1b
                            bloc3.chiffre6.Text = chiffre4h
                        End If
                        bloc3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            bloc3.chiffre5.Text = chiffre4h
                            bloc3.chiffre6.Text = chiffre1b
                        Else
                            bloc3.chiffre5.Text = chiffre1b
                            bloc3.chiffre6.Text = chiffre4h
                        End If
                        bloc3.signe3.Text = ":"
                    End If

                End If

                ' Missing rows are shown as "/" and their result boxes disabled, as in the other
                ' two forms, driven here by trd3 and trh3.
                If trd3 = 0 Then
                    bloc3.chiffre3.Text = "/"
                    bloc3.chiffre4.Text = "/"
                    bloc3.resultat2.Text = "/"
                    bloc3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    bloc3.chiffre5.Text = "/"
                    bloc3.chiffre6.Text = "/"
                    bloc3.resultat3.Text = "/"
                    bloc3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    bloc3.total.Text = "/"
                    bloc3.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as in the other forms, keyed on trd3
                ' and trh3.
                If chiffremultiple = 1 Then
                    bloc3.m1.Text = nombrechiffre & " x"
                    bloc3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        bloc3.m3.Text = nombrechiffre & " x"
                        bloc3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        bloc3.m5.Text = nombrechiffre & " x"
                        bloc3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Any successful attachment adds one to the count of placed tiles and writes it into the
        ' compteur label, even when the form has no extra rows.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
        ' With no anchor found, the tile goes back to triangle60_2's position. Its Enabled state
        ' is unchanged, because none of the attempts changed it in this case.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle60_3.Top = triangle60_2.Top
            triangle60_3.Left = triangle60_2.Left
        End If
    End Sub
End Class
