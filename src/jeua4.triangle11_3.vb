' Handles the release of the draggable piece triangle11_3 in Panel1 of jeua4. It tries to snap the
' piece beside an already placed piece, checks the colours on the touching edges of its
' neighbours, and then opens a calculseul window with one arithmetic line for each matched pair of
' edges. Placement is tried in up to three orders: anchor on the left (trg1), anchor on the right
' (trg2), then anchor below (trg3), each tried only when the earlier ones did not snap. Placed
' pieces are recognised by Enabled = False. Each read of couleur comes right after couleur1 is set
' and couleur_triangle is called, and chiffred, chiffreg and chiffreh are read right after chiffre
' is set and chiffrage is called. A colour mismatch or an overlap puts the piece at triangle11_2's
' position and ends the handler; a placement that passes every check increments compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs when a mouse button is released over triangle11_3. Every button other than 2 reaches
    ''' the placement logic, and only button 1 clears _mouseDown. Each path that rejects the drop
    ''' moves the piece onto triangle11_2's Top and Left.
    ''' </summary>
    Private Sub triangle11_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle11_3.MouseUpEvent

        ' On a right-button release this piece is hidden and triangle11_4 is shown in its place.
        ' The drop checks below do not run on triangle11_3.
        If e.button = 2 Then
            triangle11_3.Visible = False
            triangle11_4.Visible = True
            triangle11_4.BringToFront()
            Exit Sub

        End If
        If e.button = 1 Then
            ' Clearing the drag state here means later movement no longer drags the piece while
            ' the drop is being evaluated.
            _mouseDown = False

        End If


        ' These flags are not declared in this handler, so they must be cleared on every release.
        ' A trgN flag marks which anchor placement snapped, and trdN and trhN mark a matching side
        ' neighbour and a matching lower neighbour for that attempt. Every later block branches
        ' only on these values.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers on this piece's own edges: left (g) 5, right (d) 1 and bottom (b)
        ' 8. Each arithmetic line pairs one of them with the number read from the facing edge of a
        ' neighbour. For example, the left number 5 is paired with the right-edge number of a
        ' piece sitting to the left.
        chiffre1g = 5
        chiffre1d = 1
        chiffre1b = 8



        ' First attempt: look for a placed anchor that this piece sits 30 px to the right of.
        ' Names are built as triangle<a>_<b>, with a from 1 to 61 and b in 2, 4, 6. The whole
        ' Panel1.Controls collection is scanned for each name, so only names that exist as
        ' controls take part.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Enabled = False marks a piece as already placed. The Top limit accepts
                        ' only anchors whose top lies above socle1's top minus one piece height
                        ' (triangle1_1.Height). The neighbour scans further down do not apply this
                        ' limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the 8 characters of "triangle", so
                            ' triangle12_4 yields "12_4" and couleur1 becomes "coul12_4d". This
                            ' names the anchor's d edge, which faces this piece's left edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            'comparaison placement

                            If (triangle11_3.Top - ctrl.Top <= 10 And triangle11_3.Top - ctrl.Top >= -10) And (triangle11_3.Left - (ctrl.Left + 30) <= 10 And triangle11_3.Left - (ctrl.Left + 30) >= -10) Then


                                ' This line is reached only when triangle11_3 lies within 10 px on
                                ' both axes of the spot (ctrl.Top, ctrl.Left + 30). Example: an
                                ' anchor at Left 100, Top 200 and the piece at Left 137, Top 195
                                ' give 137 - 130 = 7 and 195 - 200 = -5, both in range. Colour 2
                                ' or 4 on the anchor's d edge accepts the drop.
                                If couleur = 2 Or couleur = 4 Then

                                    ' The same edge name is passed to chiffrage, and the number it
                                    ' leaves in chiffred becomes chiffre2d, the value paired with
                                    ' chiffre1g on the first line.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snap exactly onto the anchor offset (Top 200, Left 130 in
                                    ' the example). The later neighbour and overlap scans compare
                                    ' positions with =, so a position that is only near would
                                    ' never match them. Disabling the piece marks it as placed.
                                    triangle11_3.Top = ctrl.Top
                                    triangle11_3.Left = ctrl.Left + 30
                                    triangle11_3.Enabled = False


                                    ' The scan carries on after a match, so later names are still
                                    ' tested against the snapped position.
                                    trg1 = 1


                                Else
                                    ' The anchor's edge colour does not match, so the piece goes
                                    ' to triangle11_2's position and the handler ends without
                                    ' counting or showing a calculation.
                                    triangle11_3.Top = triangle11_2.Top
                                    triangle11_3.Left = triangle11_2.Left
                                    Exit Sub

                                End If

                            End If
                        End If
                    End If

                Next
            Next
        Next


        ' The piece has snapped, so look for a placed piece exactly 30 px to its right on the same
        ' row. That piece's g edge faces this piece's right edge, whose number is chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' couleur1 now names the neighbour's left edge, for example
                                ' "coul12_6g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle11_3.Left + 30 = ctrl2.Left And triangle11_3.Top = ctrl2.Top Then

                                    ' Colour 1 or 4 accepts the neighbour. Its number becomes
                                    ' chiffre3g, and trd1 makes the second line of the calculation
                                    ' appear.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the snap. The position is reset and
                                        ' Enabled goes back to True, because it was set to False
                                        ' when the piece snapped. The handler then ends without a
                                        ' calculation.
                                        triangle11_3.Top = triangle11_2.Top
                                        triangle11_3.Left = triangle11_2.Left
                                        triangle11_3.Enabled = True

                                        Exit Sub
                                    End If


                                End If

                            End If
                        End If
                    Next
                Next
            Next


        End If


        ' Same check for the piece directly below. One row is 53 px, so a placed piece at Top + 53
        ' with the same Left touches this piece's bottom edge. Example: a piece at Top 200 looks
        ' for a placed piece at Top 253.
        If trg1 = 1 Then


            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle11_3.Top + 53 = ctrl3.Top And triangle11_3.Left = ctrl3.Left Then

                                    ' Colour 3 or 4 on the lower piece's h edge accepts it and
                                    ' keeps its number in chiffre4h for the third line. Any other
                                    ' value rejects the whole drop.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()

                                        chiffre4h = chiffreh

                                        trh1 = 1

                                    Else
                                        triangle11_3.Top = triangle11_2.Top
                                        triangle11_3.Left = triangle11_2.Left
                                        triangle11_3.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next


        End If

        ' Overlap test against placed pieces whose second number is odd (1, 3, 5). If one sits at
        ' exactly this Top and Left, the drop is undone. The name check skips triangle11_3 itself,
        ' which falls in this range and may already be disabled by the snap.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle11_3.Top = ctrl4.Top And triangle11_3.Left = ctrl4.Left And ctrl4.Name <> "triangle11_3" Then
                                ' The overlap test runs after the neighbour scans, so a drop onto
                                ' an occupied slot is refused even when every colour matched.
                                triangle11_3.Enabled = True
                                triangle11_3.Top = triangle11_2.Top
                                triangle11_3.Left = triangle11_2.Left
                                triangle11_3.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Only a snapped first attempt opens a calculseul window. Its first line always pairs the
        ' anchor's chiffre2d with this piece's chiffre1g, and operation picks the sign and the
        ' order of the two numbers.
        If trg1 = 1 Then
            Dim dim_ As New calculseul
            dim_.Show()

            ' With operation 1 the order is fixed: anchor number first, then 5 (chiffre1g).
            If operation = 1 Then
                dim_.chiffre1.Text = chiffre2d
                dim_.chiffre2.Text = chiffre1g
                dim_.signe1.Text = "+"


            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, which keeps the difference from
                ' being negative. For example, chiffre2d 3 and chiffre1g 5 give 5 - 3. Equal
                ' values take the Else branch, which gives the same line.
                If chiffre2d > chiffre1g Then
                    dim_.chiffre1.Text = chiffre2d
                    dim_.chiffre2.Text = chiffre1g
                Else
                    dim_.chiffre1.Text = chiffre1g
                    dim_.chiffre2.Text = chiffre2d


                End If
                dim_.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order is random. Rnd() is in [0, 1), so Int(2 * Rnd() +
                ' 1) is 1 or 2, and 1 puts chiffre2d first. Randomize with no argument reseeds
                ' from the system timer.
                Randomize()
                mul = (Int((2 * Rnd()) + 1))
                If mul = 1 Then

                    dim_.chiffre1.Text = chiffre2d
                    dim_.chiffre2.Text = chiffre1g
                Else
                    dim_.chiffre1.Text = chiffre1g
                    dim_.chiffre2.Text = chiffre2d


                End If
                dim_.signe1.Text = "x"


            ElseIf operation = 4 Then
                ' Division also puts the larger value first, so 2 and 8 read 8 : 2.
                If chiffre2d > chiffre1g Then
                    dim_.chiffre1.Text = chiffre2d
                    dim_.chiffre2.Text = chiffre1g
                Else
                    dim_.chiffre1.Text = chiffre1g
                    dim_.chiffre2.Text = chiffre2d

                End If
                dim_.signe1.Text = ":"

            End If

            ' The second line appears only when the right-hand neighbour matched. It pairs that
            ' neighbour's chiffre3g with this piece's right number chiffre1d and uses the same
            ' per-operation ordering.
            If trd1 = 1 Then
                If operation = 1 Then
                    dim_.chiffre3.Text = chiffre3g
                    dim_.chiffre4.Text = chiffre1d
                    dim_.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        dim_.chiffre3.Text = chiffre3g
                        dim_.chiffre4.Text = chiffre1d

                    Else
                        dim_.chiffre3.Text = chiffre1d
                        dim_.chiffre4.Text = chiffre3g

                    End If


                    dim_.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then

                        dim_.chiffre3.Text = chiffre3g
                        dim_.chiffre4.Text = chiffre1d
                    Else
                        dim_.chiffre3.Text = chiffre1d
                        dim_.chiffre4.Text = chiffre3g


                    End If
                    dim_.signe2.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        dim_.chiffre3.Text = chiffre3g
                        dim_.chiffre4.Text = chiffre1d

                    Else
                        dim_.chiffre3.Text = chiffre1d
                        dim_.chiffre4.Text = chiffre3g

                    End If
                    dim_.signe2.Text = ":"

                End If
            End If
            ' The third line appears only when the lower piece matched. It pairs chiffre4h with
            ' the bottom number chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    dim_.chiffre5.Text = chiffre4h
                    dim_.chiffre6.Text = chiffre1b
                    dim_.signe3.Text = "+"


                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        dim_.chiffre5.Text = chiffre4h
                        dim_.chiffre6.Text = chiffre1b
                    Else
                        dim_.chiffre5.Text = chiffre1b
                        dim_.chiffre6.Text = chiffre4h

                    End If
                    dim_.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        dim_.chiffre5.Text = chiffre4h
                        dim_.chiffre6.Text = chiffre1b
                    Else
                        dim_.chiffre5.Text = chiffre1b
                        dim_.chiffre6.Text = chiffre4h

                    End If
                    dim_.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        dim_.chiffre5.Text = chiffre4h
                        dim_.chiffre6.Text = chiffre1b
                    Else
                        dim_.chiffre5.Text = chiffre1b
                        dim_.chiffre6.Text = chiffre4h

                    End If
                    dim_.signe3.Text = ":"

                End If

            End If
            ' A line with no matching neighbour shows "/" in its operands and result, and its
            ' result box is disabled so nothing can be entered there.
            If trd1 = 0 Then
                dim_.chiffre3.Text = "/"
                dim_.chiffre4.Text = "/"
                dim_.resultat2.Text = "/"
                dim_.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                dim_.chiffre5.Text = "/"
                dim_.chiffre6.Text = "/"
                dim_.resultat3.Text = "/"
                dim_.resultat3.Enabled = False

            End If
            ' The total box is disabled only when both extra lines are missing. It stays usable if
            ' at least one extra line is filled.
            If trd1 = 0 And trh1 = 0 Then
                dim_.total.Text = "/"
                dim_.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand label gets a prefix of nombrechiffre
            ' followed by " x". m1 and m2 are always prefixed here, while m3 to m6 are prefixed
            ' only for the lines that exist.
            If chiffremultiple = 1 Then
                dim_.m1.Text = nombrechiffre & " x"
                dim_.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    dim_.m3.Text = nombrechiffre & " x"
                    dim_.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    dim_.m5.Text = nombrechiffre & " x"
                    dim_.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, run only if the first did not snap. Here the anchor lies 30 px to the
        ' right, so this piece must be within 10 px of (ctrl.Top, ctrl.Left - 30), and the
        ' anchor's g edge faces this piece's right edge.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor is read by its g edge here, where the first attempt
                                ' read the d edge.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                If (triangle11_3.Top - ctrl.Top <= 10 And triangle11_3.Top - ctrl.Top >= -10) And (triangle11_3.Left - (ctrl.Left - 30) <= 10 And triangle11_3.Left - (ctrl.Left - 30) >= -10) Then

                                    ' Colour 1 or 4 accepts the anchor, and chiffre2g is later
                                    ' paired with chiffre1d. Example: an anchor at Left 100 snaps
                                    ' this piece to Left 70.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle11_3.Top = ctrl.Top
                                        triangle11_3.Left = ctrl.Left - 30
                                        triangle11_3.Enabled = False


                                        trg2 = 1

                                        ' gauche is set to 1 only on this path, and nothing in
                                        ' this handler reads it.
                                        gauche = 1


                                    Else
                                        triangle11_3.Top = triangle11_2.Top
                                        triangle11_3.Left = triangle11_2.Left

                                        Exit Sub

                                    End If
                                End If

                            End If

                        End If
                    Next
                Next
            Next

            ' Check for a left neighbour: a placed piece at exactly Left - 30 on the same row. It
            ' is read by its d edge, and its number is paired with chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle11_3.Left - 30 = ctrl2.Left And triangle11_3.Top = ctrl2.Top Then

                                        ' Colour 2 or 4 accepts the neighbour, storing chiffre3d
                                        ' and setting trd2 for the second line.
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A colour mismatch undoes the snap, re-enables the
                                            ' piece and ends the handler without a calculation.
                                            triangle11_3.Top = triangle11_2.Top
                                            triangle11_3.Left = triangle11_2.Left
                                            triangle11_3.Enabled = True

                                            Exit Sub
                                        End If


                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The check below works as in the first attempt, writing chiffre4h and setting trh2.
            If trg2 = 1 Then


                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle11_3.Top + 53 = ctrl3.Top And triangle11_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle11_3.Top = triangle11_2.Top
                                            triangle11_3.Left = triangle11_2.Left
                                            triangle11_3.Enabled = True
                                            Exit Sub

                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap test as after the first attempt. It runs whether or not trg2 was set.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle11_3.Top = ctrl4.Top And triangle11_3.Left = ctrl4.Left And ctrl4.Name <> "triangle11_3" Then
                                    triangle11_3.Enabled = True
                                    triangle11_3.Top = triangle11_2.Top
                                    triangle11_3.Left = triangle11_2.Left
                                    triangle11_3.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This calculation mirrors the first attempt with the side roles swapped: chiffre2g
            ' with chiffre1d, chiffre3d with chiffre1g, and chiffre4h with chiffre1b.
            If trg2 = 1 Then


                Dim dim_ As New calculseul
                dim_.Show()

                If operation = 1 Then
                    dim_.chiffre1.Text = chiffre2g
                    dim_.chiffre2.Text = chiffre1d
                    dim_.signe1.Text = "+"


                ElseIf operation = 2 Then
                    ' Subtraction puts the larger value first, so chiffre2g 4 and chiffre1d 1 give
                    ' 4 - 1.
                    If chiffre2g > chiffre1d Then
                        dim_.chiffre1.Text = chiffre2g
                        dim_.chiffre2.Text = chiffre1d
                    Else
                        dim_.chiffre1.Text = chiffre1d
                        dim_.chiffre2.Text = chiffre2g

                    End If
                    dim_.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The operand order is random here as well, with mul being 1 or 2 and 1
                    ' putting chiffre2g first.
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))

                    If mul = 1 Then

                        dim_.chiffre1.Text = chiffre2g
                        dim_.chiffre2.Text = chiffre1d

                    Else
                        dim_.chiffre1.Text = chiffre1d
                        dim_.chiffre2.Text = chiffre2g

                    End If

                    dim_.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        dim_.chiffre1.Text = chiffre2g
                        dim_.chiffre2.Text = chiffre1d
                    Else
                        dim_.chiffre1.Text = chiffre1d
                        dim_.chiffre2.Text = chiffre2g

                    End If
                    dim_.signe1.Text = ":"

                End If
                ' The second line uses the left neighbour's d number against this piece's left
                ' number 5.
                If trd2 = 1 Then
                    If operation = 1 Then
                        dim_.chiffre3.Text = chiffre3d
                        dim_.chiffre4.Text = chiffre1g
                        dim_.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            dim_.chiffre3.Text = chiffre3d
                            dim_.chiffre4.Text = chiffre1g
                        Else
                            dim_.chiffre3.Text = chiffre1g
                            dim_.chiffre4.Text = chiffre3d

                        End If
                        dim_.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            dim_.chiffre3.Text = chiffre3d
                            dim_.chiffre4.Text = chiffre1g
                        Else
                            dim_.chiffre3.Text = chiffre1g
                            dim_.chiffre4.Text = chiffre3d

                        End If
                        dim_.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            dim_.chiffre3.Text = chiffre3d
                            dim_.chiffre4.Text = chiffre1g
                        Else
                            dim_.chiffre3.Text = chiffre1g
                            dim_.chiffre4.Text = chiffre3d

                        End If
                        dim_.signe2.Text = ":"

                    End If

                End If
                ' The third line follows trh2 and pairs chiffre4h with chiffre1b, using the same
                ' ordering rules.
                If trh2 = 1 Then
                    If operation = 1 Then

                        dim_.chiffre5.Text = chiffre4h
                        dim_.chiffre6.Text = chiffre1b
                        dim_.signe3.Text = "+"


                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            dim_.chiffre5.Text = chiffre4h
                            dim_.chiffre6.Text = chiffre1b
                        Else
                            dim_.chiffre5.Text = chiffre1b
                            dim_.chiffre6.Text = chiffre4h

                        End If
                        dim_.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            dim_.chiffre5.Text = chiffre4h
                            dim_.chiffre6.Text = chiffre1b

                        Else
                            dim_.chiffre5.Text = chiffre1b
                            dim_.chiffre6.Text = chiffre4h

                        End If
                        dim_.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            dim_.chiffre5.Text = chiffre4h
                            dim_.chiffre6.Text = chiffre1b
                        Else
                            dim_.chiffre5.Text = chiffre1b
                            dim_.chiffre6.Text = chiffre4h

                        End If
                        dim_.signe3.Text = ":"

                    End If
                End If
                ' Lines without a match, and the total when both extra lines are missing, are
                ' blanked and disabled as in the first attempt.
                If trd2 = 0 Then
                    dim_.chiffre3.Text = "/"
                    dim_.chiffre4.Text = "/"
                    dim_.resultat2.Text = "/"
                    dim_.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    dim_.chiffre5.Text = "/"
                    dim_.chiffre6.Text = "/"
                    dim_.resultat3.Text = "/"
                    dim_.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    dim_.total.Text = "/"
                    dim_.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    dim_.m1.Text = nombrechiffre & " x"
                    dim_.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        dim_.m3.Text = nombrechiffre & " x"
                        dim_.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        dim_.m5.Text = nombrechiffre & " x"
                        dim_.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If


        End If


        ' Third attempt, run only when neither side placement snapped. The anchor is now below, so
        ' this piece must be within 10 px of the point 53 px above it and within 10 px
        ' horizontally. Example: an anchor at Top 210 and the piece at Top 150 give 150 - 210 + 53
        ' = -7, which is in range, so the piece snaps to Top 157.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor is read by its h edge. Colour 3 or 4 accepts it, and
                                ' its number becomes chiffre2h, later paired with the bottom
                                ' number chiffre1b.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle11_3.Top - ctrl.Top + 53 <= 10 And triangle11_3.Top - ctrl.Top + 53 >= -10) And (triangle11_3.Left - ctrl.Left <= 10 And triangle11_3.Left - ctrl.Left >= -10) Then


                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle11_3.Top = ctrl.Top - 53
                                        triangle11_3.Left = ctrl.Left
                                        triangle11_3.Enabled = False


                                        trg3 = 1


                                    Else
                                        triangle11_3.Top = triangle11_2.Top
                                        triangle11_3.Left = triangle11_2.Left

                                        Exit Sub

                                    End If
                                End If

                            End If

                        End If
                    Next
                Next
            Next


            ' Side checks for the stacked position: a placed piece at Left - 30 is checked by its
            ' d edge, and one at Left + 30 by its g edge. Both set trd3.
            If trg3 = 1 Then


                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle11_3.Left - 30 = ctrl2.Left And triangle11_3.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle11_3.Top = triangle11_2.Top
                                            triangle11_3.Left = triangle11_2.Left
                                            triangle11_3.Enabled = True

                                            Exit Sub
                                        End If


                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-hand neighbour check by the g edge with colour 1 or 4. A mismatch undoes the
            ' placement, just as in the other scans.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle11_3.Left + 30 = ctrl3.Left And triangle11_3.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle11_3.Top = triangle11_2.Top
                                            triangle11_3.Left = triangle11_2.Left
                                            triangle11_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap test on the odd-numbered pieces, run whether or not this attempt
            ' snapped.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle11_3.Top = ctrl4.Top And triangle11_3.Left = ctrl4.Left And ctrl4.Name <> "triangle11_3" Then
                                    triangle11_3.Enabled = True
                                    triangle11_3.Top = triangle11_2.Top
                                    triangle11_3.Left = triangle11_2.Left
                                    triangle11_3.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Calculation for the stacked placement. The first line is chiffre2h with chiffre1b,
            ' and the second line, when trd3 is 1, is chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim dim_ As New calculseul
                dim_.Show()
                If operation = 1 Then

                    dim_.chiffre1.Text = chiffre2h
                    dim_.chiffre2.Text = chiffre1b
                    dim_.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        dim_.chiffre1.Text = chiffre2h
                        dim_.chiffre2.Text = chiffre1b
                    Else
                        dim_.chiffre1.Text = chiffre1b
                        dim_.chiffre2.Text = chiffre2h
                    End If
                    dim_.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' For multiplication, Int(2 * Rnd() + 1) gives 1 or 2, and 1 puts the anchor
                    ' number chiffre2h first.
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        dim_.chiffre1.Text = chiffre2h
                        dim_.chiffre2.Text = chiffre1b
                    Else
                        dim_.chiffre1.Text = chiffre1b
                        dim_.chiffre2.Text = chiffre2h
                    End If
                    dim_.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        dim_.chiffre1.Text = chiffre2h
                        dim_.chiffre2.Text = chiffre1b
                    Else
                        dim_.chiffre1.Text = chiffre1b
                        dim_.chiffre2.Text = chiffre2h
                    End If
                    dim_.signe1.Text = ":"

                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        dim_.chiffre3.Text = chiffre3d
                        dim_.chiffre4.Text = chiffre1g
                        dim_.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            dim_.chiffre3.Text = chiffre3d
                            dim_.chiffre4.Text = chiffre1g
                        Else
                            dim_.chiffre3.Text = chiffre1g
                            dim_.chiffre4.Text = chiffre3d
                        End If
                        dim_.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            dim_.chiffre3.Text = chiffre3d
                            dim_.chiffre4.Text = chiffre1g
                        Else
                            dim_.chiffre3.Text = chiffre1g
                            dim_.chiffre4.Text = chiffre3d

                        End If
                        dim_.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            dim_.chiffre3.Text = chiffre3d
                            dim_.chiffre4.Text = chiffre1g
                        Else
                            dim_.chiffre3.Text = chiffre1g
                            dim_.chiffre4.Text = chiffre3d
                        End If
                        dim_.signe2.Text = ":"

                    End If

                End If

                ' The third line follows trh3 and pairs chiffre4h with chiffre1b, using the same
                ' ordering rules as the lines above.
                If trh3 = 1 Then
                    If operation = 1 Then
                        dim_.chiffre5.Text = chiffre4h
                        dim_.chiffre6.Text = chiffre1b
                        dim_.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            dim_.chiffre5.Text = chiffre4h
                            dim_.chiffre6.Text = chiffre1b
                        Else
                            dim_.chiffre5.Text = chiffre1b
                            dim_.chiffre6.Text = chiffre4h
                        End If
                        dim_.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            dim_.chiffre5.Text = chiffre4h
                            dim_.chiffre6.Text = chiffre1b
                        Else
                            dim_.chiffre5.Text = chiffre1b
                            dim_.chiffre6.Text = chiffre4h
                        End If
                        dim_.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            dim_.chiffre5.Text = chiffre4h
                            dim_.chiffre6.Text = chiffre1b
                        Else
                            dim_.chiffre5.Text = chiffre1b
                            dim_.chiffre6.Text = chiffre4h
                        End If
                        dim_.signe3.Text = ":"

                    End If
                End If
                ' Lines without a match are blanked and disabled, and the total is too when
                ' neither extra line is filled.
                If trd3 = 0 Then
                    dim_.chiffre3.Text = "/"
                    dim_.chiffre4.Text = "/"
                    dim_.resultat2.Text = "/"
                    dim_.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    dim_.chiffre5.Text = "/"
                    dim_.chiffre6.Text = "/"
                    dim_.resultat3.Text = "/"
                    dim_.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    dim_.total.Text = "/"
                    dim_.total.Enabled = False
                End If
                ' The prefix labels follow the same rule as in the other attempts: m1 and m2
                ' always, m3 to m6 only for the lines that are shown.
                If chiffremultiple = 1 Then
                    dim_.m1.Text = nombrechiffre & " x"
                    dim_.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        dim_.m3.Text = nombrechiffre & " x"
                        dim_.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        dim_.m5.Text = nombrechiffre & " x"
                        dim_.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If


        End If


        ' A placement is counted only after every check has passed. Each rejection above exits
        ' before this point, so compteurtriangle counts accepted drops, and compteur shows the
        ' running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle += 1
            compteur.Text = compteurtriangle

        End If

        ' No attempt snapped, so the piece returns to triangle11_2's position. Enabled is left as
        ' it is, because it is set to False only when a placement snaps.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then


            triangle11_3.Top = triangle11_2.Top
            triangle11_3.Left = triangle11_2.Left

        End If

    End Sub


End Class
