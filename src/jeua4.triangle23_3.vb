' Handles the mouse release on the triangle23_3 picture tile: it tries to snap the tile against an
' already placed tile in Panel1 and opens a calculseul window showing the calculations the tile
' forms with its neighbours. A right-button release swaps the tile for triangle23_4. Any other
' release tries three placements in a fixed order: just right of a tile, just left of a tile, then
' just above one. Each scan looks up controls named triangle<a>_<b> and checks a side code through
' couleur_triangle. An accepted snap disables the tile, and chiffrage reads the numbers of
' touching neighbours, which are paired with this tile's fixed side values 3, 7 and 8. Any
' rejection, any overlap or a failed snap moves the tile back onto triangle23_2's position, and
' all matching state lives in fields shared with the helper routines.
Imports AxTransPicture

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle23_3. A later placement attempt runs only when
    ''' every earlier attempt found no snap, so at most one calculseul window opens per release. Any
    ''' early Exit Sub skips all remaining steps, including the counter update at the end.
    ''' </summary>
    Private Sub triangle23_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle23_3.MouseUpEvent
        ' There is one window variable per placement attempt. Only the attempt that snapped
        ' creates and shows its window; the other two variables stay Nothing.
        Dim jeu2 As calculseul
        Dim jeu3 As calculseul
        Dim jeu4 As calculseul


        ' A right-button release hides this tile and shows triangle23_4 on top. The handler leaves
        ' here, so the placement checks below do not run.
        If e.button = 2 Then
            triangle23_3.Visible = False
            triangle23_4.Visible = True
            triangle23_4.BringToFront()
            Exit Sub

        End If

        If e.button = 1 Then

            ' Only a left-button release clears _mouseDown. A release with any other button code
            ' except 2 still runs the placement checks but leaves _mouseDown unchanged.
            _mouseDown = False


        End If
        ' These flags are not declared in this handler, so values from the previous drop would
        ' otherwise remain; clearing them first makes each release start with no match. The trg
        ' flags mark the main snap of attempts 1, 2 and 3, the trd flags a side neighbour found
        ' afterwards, and the trh flags a neighbour found below.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed numbers for this tile's three sides. chiffre1g is paired with a
        ' neighbour's right-side number, chiffre1d with a left-side number and chiffre1b with the
        ' number of a tile above or below. They are set again on each release because they are not
        ' local to this handler.
        chiffre1g = 3
        chiffre1d = 7
        chiffre1b = 8

        ' Attempt 1 looks for a placed tile that triangle23_3 was dropped just to the right of.
        ' The loops build the even-suffixed names triangle1_2 through triangle61_6, which is 183
        ' names, and walk all of Panel1.Controls for each name, so the cost grows with both the
        ' name range and the number of controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b
                ' Only direct children of Panel1 are searched, so a tile inside another container
                ' is never matched by name here.
                For Each ctrl In Panel1.Controls

                    If (ctrl.Name = triangle) Then

                        ' A candidate must be disabled, which is how this handler marks a tile it
                        ' has placed. Its Top must also lie more than one tile height above
                        ' socle1.Top. For example, with socle1.Top = 500 and triangle1_1.Height =
                        ' 53, only tiles whose Top is below 447 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from position 9 skips the eight characters of "triangle" and
                            ' keeps the index part, so "triangle5_4" gives couleur1 = "coul5_4d";
                            ' the length 12 is only an upper bound. The handler reads couleur
                            ' right after couleur_triangle returns and depends on it being set by
                            ' that call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' This snap test allows a ±10 pixel tolerance around the spot 30
                            ' pixels right of the candidate, at the same height. Example: a
                            ' candidate at Left 100, Top 200 and a drop at Left 137, Top 195 give
                            ' 137 - 130 = 7 and 195 - 200 = -5. Both values are in range, so the
                            ' tile snaps to Left 130, Top 200.
                            If (triangle23_3.Top - ctrl.Top <= 10 And triangle23_3.Top - ctrl.Top >= -10) And (triangle23_3.Left - (ctrl.Left + 30) <= 10 And triangle23_3.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only codes 1 and 4 are accepted on the candidate's "d" side; any
                                ' other code sends the tile back and ends the handler. The loops
                                ' keep running after an accepted snap, so a later in-range
                                ' candidate that also passes replaces both the position and
                                ' chiffre2d.
                                If couleur = 1 Or couleur = 4 Then

                                    ' The same "coul..d" name is handed to chiffrage, and its
                                    ' result is read from chiffred. That value becomes chiffre2d,
                                    ' which is paired with chiffre1g in row 1 of the window.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Exact alignment matters here, because the neighbour checks
                                    ' and overlap guards below compare positions with = and fixed
                                    ' offsets of 30 and 53, with no tolerance.
                                    triangle23_3.Top = ctrl.Top
                                    triangle23_3.Left = ctrl.Left + 30

                                    ' Disabling the tile marks it as placed, so the Enabled =
                                    ' False tests used in these scans count it as a placed tile
                                    ' from now on.
                                    triangle23_3.Enabled = False

                                    trg1 = 1

                                Else
                                    ' On rejection the tile returns to triangle23_2's position,
                                    ' the resting spot used by every failure path in this handler.
                                    triangle23_3.Top = triangle23_2.Top
                                    triangle23_3.Left = triangle23_2.Left

                                    Exit Sub

                                End If

                            End If

                        End If

                    End If

                Next

            Next


        Next

        ' The neighbour checks for attempt 1 run only after a snap. This check looks for a
        ' disabled tile exactly 30 pixels right of the new position at the same Top; after a snap
        ' to Left 130, Top 200, a tile at Left 160, Top 200 qualifies. Unlike the snap scan, there
        ' is no socle1 height limit here.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If (ctrl2.Name = triangle2) Then

                            If ctrl2.Enabled = False Then


                                ' The neighbour's "g" code is read because its left side touches
                                ' this tile's right side; codes 2 and 4 are accepted.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle23_3.Left + 30 = ctrl2.Left And triangle23_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g fills row 2, where it is paired with chiffre1d
                                        ' (7).
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else

                                        ' A touching neighbour with a wrong code undoes the snap:
                                        ' the tile goes back to triangle23_2's spot and is enabled
                                        ' again, so it no longer counts as placed. trg1 stays 1,
                                        ' but nothing after this line runs, so no window opens and
                                        ' the counter is not increased.
                                        triangle23_3.Top = triangle23_2.Top
                                        triangle23_3.Left = triangle23_2.Left

                                        triangle23_3.Enabled = True


                                        Exit Sub

                                    End If

                                End If
                            End If

                        End If

                    Next
                Next
            Next

        End If

        ' The second neighbour check looks for a disabled tile exactly 53 pixels lower at the same
        ' Left. Its "h" code must be 3 or 4, and a match stores chiffre4h for row 3 and sets trh1.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If (ctrl3.Name = triangle3) Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle23_3.Top + 53 = ctrl3.Top And triangle23_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else

                                        triangle23_3.Top = triangle23_2.Top
                                        triangle23_3.Left = triangle23_2.Left

                                        triangle23_3.Enabled = True

                                        Exit Sub

                                    End If

                                End If
                            End If

                        End If

                    Next
                Next
            Next
        End If

        ' This overlap guard scans the odd-suffixed names triangle1_1 to triangle61_5 for a
        ' disabled tile at exactly the same Top and Left. The name check is needed because
        ' triangle23_3 lies in that range and, once disabled after a snap, would always match its
        ' own position. On overlap the tile is re-enabled and sent back before any window opens.
        ' The guard runs even when trg1 is 0.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If (ctrl4.Name = triangle4) Then

                        If ctrl4.Enabled = False Then
                            If (triangle23_3.Top = ctrl4.Top And triangle23_3.Left = ctrl4.Left) And ctrl4.Name <> "triangle23_3" Then
                                triangle23_3.Enabled = True
                                triangle23_3.Top = triangle23_2.Top
                                triangle23_3.Left = triangle23_2.Left
                                triangle23_3.Enabled = True
                                Exit Sub
                            End If


                        End If
                    End If
                Next
            Next

        Next

        ' Opens the window for attempt 1. Row 1 is always filled; rows 2 and 3 are filled only
        ' when trd1 or trh1 is set. The operation value picks the sign: 1 gives "+", 2 gives "-",
        ' 3 gives "x" and 4 gives ":". Any other value leaves the numbers and signs of the filled
        ' rows unset.
        If trg1 = 1 Then
            jeu2 = New calculseul
            jeu2.Show()

            If (operation = 1) Then
                jeu2.chiffre1.Text = chiffre2d
                jeu2.chiffre2.Text = chiffre1g
                jeu2.signe1.Text = "+"
            ElseIf (operation = 2) Then
                ' For subtraction the operand that compares greater is written first: with
                ' chiffre2d = 5 against chiffre1g = 3, the row reads 5 - 3. Equal values take the
                ' Else order.
                If (chiffre2d > chiffre1g) Then
                    jeu2.chiffre1.Text = chiffre2d
                    jeu2.chiffre2.Text = chiffre1g
                Else
                    jeu2.chiffre1.Text = chiffre1g
                    jeu2.chiffre2.Text = chiffre2d

                End If

                jeu2.signe1.Text = "-"
            ElseIf (operation = 3) Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int gives 1 or 2. For example, Rnd() = 0.7 gives 2.4 and mul = 2.
                ' This coin flip only decides which operand is shown first for multiplication.
                mul = Int((2 - 1 + 1) * Rnd() + 1)

                If (mul = 1) Then
                    jeu2.chiffre1.Text = chiffre2d
                    jeu2.chiffre2.Text = chiffre1g
                Else
                    jeu2.chiffre1.Text = chiffre1g
                    jeu2.chiffre2.Text = chiffre2d

                End If


                jeu2.signe1.Text = "x"

            ElseIf (operation = 4) Then
                ' Division uses the same greater-first order as subtraction.
                If (chiffre2d > chiffre1g) Then
                    jeu2.chiffre1.Text = chiffre2d
                    jeu2.chiffre2.Text = chiffre1g
                Else
                    jeu2.chiffre1.Text = chiffre1g
                    jeu2.chiffre2.Text = chiffre2d

                End If
                jeu2.signe1.Text = ":"

            End If

            ' Row 2 pairs the right neighbour's chiffre3g with this tile's chiffre1d, using the
            ' same sign and ordering rules as row 1.
            If trd1 = 1 Then

                If (operation = 1) Then
                    jeu2.chiffre3.Text = chiffre3g
                    jeu2.chiffre4.Text = chiffre1d
                    jeu2.signe2.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre3g > chiffre1d) Then
                        jeu2.chiffre3.Text = chiffre3g
                        jeu2.chiffre4.Text = chiffre1d
                    Else
                        jeu2.chiffre3.Text = chiffre1d
                        jeu2.chiffre4.Text = chiffre3g
                    End If
                    jeu2.signe2.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If (mul = 1) Then
                        jeu2.chiffre3.Text = chiffre3g
                        jeu2.chiffre4.Text = chiffre1d
                    Else
                        jeu2.chiffre3.Text = chiffre1d
                        jeu2.chiffre4.Text = chiffre3g
                    End If
                    jeu2.signe2.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre3g > chiffre1d) Then
                        jeu2.chiffre3.Text = chiffre3g
                        jeu2.chiffre4.Text = chiffre1d
                    Else
                        jeu2.chiffre3.Text = chiffre1d
                        jeu2.chiffre4.Text = chiffre3g
                    End If
                    jeu2.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs chiffre4h, taken from the tile below, with chiffre1b.
            If trh1 = 1 Then


                If (operation = 1) Then
                    jeu2.chiffre5.Text = chiffre4h
                    jeu2.chiffre6.Text = chiffre1b
                    jeu2.signe3.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre4h > chiffre1b) Then
                        jeu2.chiffre5.Text = chiffre4h
                        jeu2.chiffre6.Text = chiffre1b

                    Else
                        jeu2.chiffre5.Text = chiffre1b
                        jeu2.chiffre6.Text = chiffre4h
                    End If


                    jeu2.signe3.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If (mul = 1) Then
                        jeu2.chiffre5.Text = chiffre4h
                        jeu2.chiffre6.Text = chiffre1b
                    Else
                        jeu2.chiffre5.Text = chiffre1b
                        jeu2.chiffre6.Text = chiffre4h
                    End If

                    jeu2.signe3.Text = "x"

                ElseIf (operation = 4) Then

                    If (chiffre4h > chiffre1b) Then
                        jeu2.chiffre5.Text = chiffre4h
                        jeu2.chiffre6.Text = chiffre1b
                    Else
                        jeu2.chiffre5.Text = chiffre1b
                        jeu2.chiffre6.Text = chiffre4h
                    End If


                    jeu2.signe3.Text = ":"

                End If
            End If

            ' A row with no neighbour is filled with "/" and its result box is disabled, so only
            ' rows built from real neighbours accept an answer.
            If trd1 = 0 Then
                jeu2.chiffre3.Text = "/"
                jeu2.chiffre4.Text = "/"
                jeu2.resultat2.Text = "/"
                jeu2.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                jeu2.chiffre5.Text = "/"
                jeu2.chiffre6.Text = "/"
                jeu2.resultat3.Text = "/"
                jeu2.resultat3.Enabled = False

            End If

            ' The total box is disabled only when both extra rows are empty, that is, when the
            ' window holds a single calculation.
            If trd1 = 0 And trh1 = 0 Then

                jeu2.total.Text = "/"
                jeu2.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each filled row shows nombrechiffre followed by " x" in
            ' its two m labels; labels of empty rows are left as they are.
            If chiffremultiple = 1 Then


                jeu2.m1.Text = nombrechiffre & " x"
                jeu2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    jeu2.m3.Text = nombrechiffre & " x"
                    jeu2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    jeu2.m5.Text = nombrechiffre & " x"
                    jeu2.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If
        ' Attempt 2 runs only when attempt 1 did not snap, and covers a drop just left of a placed
        ' tile. It follows the same sequence of snap scan, neighbour checks, overlap guard and
        ' window, with the sides mirrored.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If (ctrl.Name = triangle) Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target spot is 30 pixels left of the candidate. Example: a
                                ' candidate at Left 200, Top 100 and a drop at Left 165, Top 108
                                ' give 165 - 170 = -5 and 108 - 100 = 8, so the tile snaps to Left
                                ' 170, Top 100. The candidate's "g" side must carry code 2 or 4.
                                If (triangle23_3.Top - ctrl.Top <= 10 And triangle23_3.Top - ctrl.Top >= -10) And (triangle23_3.Left - (ctrl.Left - 30) <= 10 And triangle23_3.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is paired with chiffre1d (7) in row 1 of this
                                        ' attempt's window.
                                        chiffre2g = chiffreg
                                        triangle23_3.Top = ctrl.Top
                                        triangle23_3.Left = ctrl.Left - 30

                                        triangle23_3.Enabled = False

                                        trg2 = 1
                                        ' gauche is set here but not read in this handler.
                                        gauche = 1

                                    Else
                                        triangle23_3.Top = triangle23_2.Top
                                        triangle23_3.Left = triangle23_2.Left

                                        Exit Sub

                                    End If


                                End If

                            End If

                        End If

                    Next

                Next

            Next
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If (ctrl2.Name = triangle2) Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' With the tile now left of its target, the other side
                                    ' neighbour is the tile exactly 30 pixels further left. That
                                    ' tile's "d" code must be 1 or 4, and its number goes to
                                    ' chiffre3d for row 2, paired with chiffre1g.
                                    If triangle23_3.Left - 30 = ctrl2.Left And triangle23_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else

                                            triangle23_3.Top = triangle23_2.Top
                                            triangle23_3.Left = triangle23_2.Left

                                            triangle23_3.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If

                            End If

                        Next
                    Next
                Next
            End If
            ' This below check works like attempt 1's, but it sets trh2 instead of trh1.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If (ctrl3.Name = triangle3) Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle23_3.Top + 53 = ctrl3.Top And triangle23_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else
                                            triangle23_3.Top = triangle23_2.Top
                                            triangle23_3.Left = triangle23_2.Left

                                            triangle23_3.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If

                            End If

                        Next
                    Next
                Next
            End If


            ' The same overlap guard is applied to the position chosen by attempt 2.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If (ctrl4.Name = triangle4) Then

                            If ctrl4.Enabled = False Then
                                If (triangle23_3.Top = ctrl4.Top And triangle23_3.Left = ctrl4.Left) And ctrl4.Name <> "triangle23_3" Then
                                    triangle23_3.Enabled = True
                                    triangle23_3.Top = triangle23_2.Top
                                    triangle23_3.Left = triangle23_2.Left
                                    triangle23_3.Enabled = True
                                    Exit Sub
                                End If


                            End If
                        End If
                    Next
                Next

            Next

            ' Attempt 2's window pairs chiffre2g with chiffre1d in row 1, and uses the same sign
            ' and ordering rules as the first window.
            If trg2 = 1 Then
                jeu3 = New calculseul
                jeu3.Show()

                If (operation = 1) Then
                    jeu3.chiffre1.Text = chiffre2g
                    jeu3.chiffre2.Text = chiffre1d
                    jeu3.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre2g > chiffre1d) Then
                        jeu3.chiffre1.Text = chiffre2g
                        jeu3.chiffre2.Text = chiffre1d
                    Else
                        jeu3.chiffre1.Text = chiffre1d
                        jeu3.chiffre2.Text = chiffre2g
                    End If

                    jeu3.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If (mul = 1) Then
                        jeu3.chiffre1.Text = chiffre2g
                        jeu3.chiffre2.Text = chiffre1d
                    Else
                        jeu3.chiffre1.Text = chiffre1d
                        jeu3.chiffre2.Text = chiffre2g
                    End If

                    jeu3.signe1.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre2g > chiffre1d) Then
                        jeu3.chiffre1.Text = chiffre2g
                        jeu3.chiffre2.Text = chiffre1d
                    Else
                        jeu3.chiffre1.Text = chiffre1d
                        jeu3.chiffre2.Text = chiffre2g
                    End If
                    jeu3.signe1.Text = ":"

                End If

                ' Row 2 pairs chiffre3d from the left neighbour with chiffre1g (3).
                If trd2 = 1 Then


                    If (operation = 1) Then
                        jeu3.chiffre3.Text = chiffre3d
                        jeu3.chiffre4.Text = chiffre1g
                        jeu3.signe2.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre3d > chiffre1g) Then
                            jeu3.chiffre3.Text = chiffre3d
                            jeu3.chiffre4.Text = chiffre1g
                        Else
                            jeu3.chiffre3.Text = chiffre1g
                            jeu3.chiffre4.Text = chiffre3d
                        End If


                        jeu3.signe2.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If (mul = 1) Then
                            jeu3.chiffre3.Text = chiffre3d
                            jeu3.chiffre4.Text = chiffre1g
                        Else
                            jeu3.chiffre3.Text = chiffre1g
                            jeu3.chiffre4.Text = chiffre3d
                        End If


                        jeu3.signe2.Text = "x"

                    ElseIf (operation = 4) Then
                        If (chiffre3d > chiffre1g) Then
                            jeu3.chiffre3.Text = chiffre3d
                            jeu3.chiffre4.Text = chiffre1g
                        Else
                            jeu3.chiffre3.Text = chiffre1g
                            jeu3.chiffre4.Text = chiffre3d
                        End If


                        jeu3.signe2.Text = ":"

                    End If
                End If

                ' Row 3 pairs chiffre4h with chiffre1b (8), as in the first window.
                If trh2 = 1 Then


                    If (operation = 1) Then
                        jeu3.chiffre5.Text = chiffre4h
                        jeu3.chiffre6.Text = chiffre1b
                        jeu3.signe3.Text = "+"
                    ElseIf (operation = 2) Then

                        If (chiffre4h > chiffre1b) Then
                            jeu3.chiffre5.Text = chiffre4h
                            jeu3.chiffre6.Text = chiffre1b

                        Else
                            jeu3.chiffre5.Text = chiffre1b
                            jeu3.chiffre6.Text = chiffre4h
                        End If


                        jeu3.signe3.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If (mul = 1) Then
                            jeu3.chiffre5.Text = chiffre4h
                            jeu3.chiffre6.Text = chiffre1b
                        Else
                            jeu3.chiffre5.Text = chiffre1b
                            jeu3.chiffre6.Text = chiffre4h
                        End If
                        jeu3.signe3.Text = "x"

                    ElseIf (operation = 4) Then
                        If (chiffre4h > chiffre1b) Then
                            jeu3.chiffre5.Text = chiffre4h
                            jeu3.chiffre6.Text = chiffre1b
                        Else
                            jeu3.chiffre5.Text = chiffre1b
                            jeu3.chiffre6.Text = chiffre4h
                        End If


                        jeu3.signe3.Text = ":"

                    End If
                End If

                ' Empty rows are marked with "/" and disabled as in the first window.
                If trd2 = 0 Then
                    jeu3.chiffre3.Text = "/"
                    jeu3.chiffre4.Text = "/"
                    jeu3.resultat2.Text = "/"
                    jeu3.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    jeu3.chiffre5.Text = "/"
                    jeu3.chiffre6.Text = "/"
                    jeu3.resultat3.Text = "/"
                    jeu3.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then

                    jeu3.total.Text = "/"
                    jeu3.total.Enabled = False

                End If
                ' Multiplier labels follow the same rule as in the first window, driven by trd2
                ' and trh2.
                If chiffremultiple = 1 Then

                    jeu3.m1.Text = nombrechiffre & " x"
                    jeu3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        jeu3.m3.Text = nombrechiffre & " x"
                        jeu3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        jeu3.m5.Text = nombrechiffre & " x"
                        jeu3.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If

        End If


        ' Attempt 3 runs only when neither side snap succeeded, and covers a drop just above a
        ' placed tile.
        If (trg1 = 0 And trg2 = 0) Then

            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If (ctrl.Name = triangle) Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The ±10 tolerance is applied to Top + 53, so the tile must sit
                                ' about 53 pixels above the candidate. Example: a candidate at Top
                                ' 300, Left 100 and a drop at Top 250, Left 95 give 250 - 300 + 53
                                ' = 3 and -5, so the tile snaps to Top 247, Left 100. The
                                ' candidate's "h" code must be 3 or 4.
                                If (triangle23_3.Top - ctrl.Top + 53 <= 10 And triangle23_3.Top - ctrl.Top + 53 >= -10) And (triangle23_3.Left - (ctrl.Left) <= 10 And triangle23_3.Left - (ctrl.Left) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is paired with chiffre1b (8) in row 1 of this
                                        ' attempt's window.
                                        chiffre2h = chiffreh

                                        triangle23_3.Top = ctrl.Top - 53
                                        triangle23_3.Left = ctrl.Left

                                        triangle23_3.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle23_3.Top = triangle23_2.Top
                                        triangle23_3.Left = triangle23_2.Left

                                        Exit Sub

                                    End If


                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' After a snap from above, this check looks for a tile exactly 30 pixels left whose
            ' "d" code is 1 or 4; a match stores chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If (ctrl2.Name = triangle2) Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle23_3.Left - 30 = ctrl2.Left And triangle23_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            triangle23_3.Top = triangle23_2.Top
                                            triangle23_3.Left = triangle23_2.Left

                                            triangle23_3.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' This check looks for a tile exactly 30 pixels right whose "g" code is 2 or 4; a
            ' match stores chiffre3g and also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If (ctrl3.Name = triangle3) Then

                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle23_3.Left + 30 = ctrl3.Left And triangle23_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else

                                            triangle23_3.Top = triangle23_2.Top
                                            triangle23_3.Left = triangle23_2.Left

                                            triangle23_3.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If


            ' The overlap guard is applied to the position chosen by attempt 3.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If (ctrl4.Name = triangle4) Then

                            If ctrl4.Enabled = False Then
                                If (triangle23_3.Top = ctrl4.Top And triangle23_3.Left = ctrl4.Left) And ctrl4.Name <> "triangle23_3" Then

                                    triangle23_3.Enabled = True
                                    triangle23_3.Top = triangle23_2.Top
                                    triangle23_3.Left = triangle23_2.Left
                                    triangle23_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' Attempt 3's window pairs chiffre2h with chiffre1b in row 1, and fills row 2 from
            ' chiffre3d and chiffre1g when trd3 is set.
            If trg3 = 1 Then

                jeu4 = New calculseul
                jeu4.Show()

                If (operation = 1) Then
                    jeu4.chiffre1.Text = chiffre2h
                    jeu4.chiffre2.Text = chiffre1b
                    jeu4.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre2h > chiffre1b) Then
                        jeu4.chiffre1.Text = chiffre2h
                        jeu4.chiffre2.Text = chiffre1b
                    Else
                        jeu4.chiffre1.Text = chiffre1b
                        jeu4.chiffre2.Text = chiffre2h
                    End If

                    jeu4.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If (mul = 1) Then
                        jeu4.chiffre1.Text = chiffre2h
                        jeu4.chiffre2.Text = chiffre1b
                    Else
                        jeu4.chiffre1.Text = chiffre1b
                        jeu4.chiffre2.Text = chiffre2h
                    End If
                    jeu4.signe1.Text = "x"

                ElseIf (operation = 4) Then

                    If (chiffre2h > chiffre1b) Then
                        jeu4.chiffre1.Text = chiffre2h
                        jeu4.chiffre2.Text = chiffre1b
                    Else
                        jeu4.chiffre1.Text = chiffre1b
                        jeu4.chiffre2.Text = chiffre2h
                    End If


                    jeu4.signe1.Text = ":"
                End If

                If trd3 = 1 Then


                    If (operation = 1) Then
                        jeu4.chiffre3.Text = chiffre3d
                        jeu4.chiffre4.Text = chiffre1g
                        jeu4.signe2.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre3d > chiffre1g) Then
                            jeu4.chiffre3.Text = chiffre3d
                            jeu4.chiffre4.Text = chiffre1g
                        Else
                            jeu4.chiffre3.Text = chiffre1g
                            jeu4.chiffre4.Text = chiffre3d
                        End If

                        jeu4.signe2.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If (mul = 1) Then
                            jeu4.chiffre3.Text = chiffre3d
                            jeu4.chiffre4.Text = chiffre1g
                        Else
                            jeu4.chiffre3.Text = chiffre1g
                            jeu4.chiffre4.Text = chiffre3d
                        End If

                        jeu4.signe2.Text = "x"

                    ElseIf (operation = 4) Then
                        If (chiffre3d > chiffre1g) Then
                            jeu4.chiffre3.Text = chiffre3d
                            jeu4.chiffre4.Text = chiffre1g
                        Else
                            jeu4.chiffre3.Text = chiffre1g
                            jeu4.chiffre4.Text = chiffre3d
                        End If


                        jeu4.signe2.Text = ":"

                    End If
                End If

                If trh3 = 1 Then
                    If (operation = 1) Then
                        jeu4.chiffre5.Text = chiffre4h
                        jeu4.chiffre6.Text = chiffre1b
                        jeu4.signe3.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre4h > chiffre1b) Then
                            jeu4.chiffre5.Text = chiffre4h
                            jeu4.chiffre6.Text = chiffre1b
                        Else
                            jeu4.chiffre5.Text = chiffre1b
                            jeu4.chiffre6.Text = chiffre4h
                        End If


                        jeu4.signe3.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If (mul = 1) Then
                            jeu4.chiffre5.Text = chiffre4h
                            jeu4.chiffre6.Text = chiffre1b
                        Else
                            jeu4.chiffre5.Text = chiffre1b
                            jeu4.chiffre6.Text = chiffre4h
                        End If

                        jeu4.signe3.Text = "x"

                    ElseIf (operation = 4) Then
                        If (chiffre4h > chiffre1b) Then
                            jeu4.chiffre5.Text = chiffre4h
                            jeu4.chiffre6.Text = chiffre1b
                        Else
                            jeu4.chiffre5.Text = chiffre1b
                            jeu4.chiffre6.Text = chiffre4h
                        End If

                        jeu4.signe3.Text = ":"

                    End If
                End If

                ' Empty rows are marked with "/" and disabled as in the other two windows.
                If trd3 = 0 Then
                    jeu4.chiffre3.Text = "/"
                    jeu4.chiffre4.Text = "/"
                    jeu4.resultat2.Text = "/"
                    jeu4.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    jeu4.chiffre5.Text = "/"
                    jeu4.chiffre6.Text = "/"
                    jeu4.resultat3.Text = "/"
                    jeu4.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then

                    jeu4.total.Text = "/"
                    jeu4.total.Enabled = False

                End If

                ' The multiplier labels of the filled rows are set as in the other windows.
                If chiffremultiple = 1 Then

                    jeu4.m1.Text = nombrechiffre & " x"
                    jeu4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        jeu4.m3.Text = nombrechiffre & " x"
                        jeu4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        jeu4.m5.Text = nombrechiffre & " x"
                        jeu4.m6.Text = nombrechiffre & " x"
                    End If

                End If


            End If
        End If
        ' Because each later attempt runs only when the earlier ones failed, at most one trg flag
        ' is 1, and the counter rises by exactly one per accepted placement before its value is
        ' written into compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle


        End If

        ' If nothing snapped, including a drop far from every tile, the tile goes back onto
        ' triangle23_2; Enabled is not changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle23_3.Top = triangle23_2.Top
            triangle23_3.Left = triangle23_2.Left
        End If
    End Sub

End Class
