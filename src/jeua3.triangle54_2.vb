' Handles the release of one draggable triangle piece on a board of picture controls. A right
' click swaps the piece for triangle54_3. A left-button drop tries up to three placements in turn:
' beside a placed (disabled) triangle on its left, on its right, or below one above it. Each
' placement checks the touching side's color code, then looks for further neighbors. Any rejection
' or overlap sends the piece back to triangle54_1's spot. An accepted drop opens a calculseul form
' with one to three arithmetic pairs and raises the placed-piece counter. couleur_triangle and
' chiffrage are fed through couleur1 and chiffre, and read back through couleur and chiffred,
' chiffreg or chiffreb.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The whole drop is decided in this one handler. It resets the per-drop flags, then tries each
    ''' placement only while the earlier ones left their flag at 0 (trg1, then trg2, then trg3). It
    ''' returns through Exit Sub whenever a neighbor's side is rejected or the piece lands on a
    ''' placed even-numbered triangle. Because of those early exits, the form and the counter update
    ''' further down are reached only by drops that pass every check along the way.
    ''' </summary>
    Private Sub triangle54_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle54_2.MouseUpEvent
        ' Button value 2 is the right button. The piece is swapped on screen for triangle54_3, and
        ' BringToFront puts that control on top of the z-order inside Panel1. Returning here skips
        ' all snapping, so no flag, form or counter changes for a right click.
        If e.button = 2 Then
            triangle54_2.Visible = False
            triangle54_3.Visible = True
            triangle54_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the shared drag flag; other button values fall through to
        ' the snapping logic with _mouseDown left as it was.
        If e.button = 1 Then _mouseDown = False


        ' These nine flags are shared fields, and only the passes below ever set them to 1, so
        ' they must be cleared on every drop. Otherwise a row paired on an earlier drop would be
        ' filled again, or a later placement would be skipped. trg1, trg2 and trg3 record which
        ' placement snapped; the trd and trh flags record whether a second or third neighbor was
        ' paired.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed digits for this piece, one per side. chiffre1g is paired with a neighbor 30 px to
        ' the left, chiffre1d with one 30 px to the right, and chiffre1h with one 53 px above.
        chiffre1g = 9
        chiffre1d = 3
        chiffre1h = 2


        ' Placement 1 looks for a neighbor to the left of the piece. Names with an odd suffix (1,
        ' 3, 5) are built for indexes 1 to 61. Each name is matched by scanning all of
        ' Panel1.Controls, so the pass scans the panel 183 times; a name that matches no control
        ' is simply passed over.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + CType(a, String) + "_" + CType(b, String)

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. The height test turns
                        ' snapping off near the base. Example: with socle1.Top at 500 and
                        ' triangle1_1.Height at 50, a piece whose Top is 450 or more is not
                        ' snapped here.
                        If ctrl.Enabled = False And triangle54_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid starts at character 9, just past the eight letters of
                            ' "triangle", and a length of 12 exceeds any remaining text, so the
                            ' whole index part is copied. For example, triangle12_3 gives
                            ' coul12_3d. The trailing letter selects which side's color code is
                            ' wanted, and couleur is read after couleur_triangle returns.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' A tolerance of 10 px on both axes around the spot 30 px right of the
                            ' neighbor. Example: a neighbor at Left 100, Top 200 and a piece
                            ' dropped at Left 135, Top 195 give differences of 5 and -5. That
                            ' matches, and the piece is snapped to Left 130, Top 200.
                            If triangle54_2.Top - ctrl.Top <= 10 And triangle54_2.Top - ctrl.Top >= -10 And triangle54_2.Left - (ctrl.Left + 30) <= 10 And triangle54_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' On this side only color codes 1 and 4 are accepted; any other
                                ' code rejects the drop.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre is set to the same name as couleur1 because
                                    ' chiffrage takes its input from that field. The digit comes
                                    ' back in chiffred and is saved as chiffre2d, the neighbor's
                                    ' operand in row 1.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"

                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters: the later neighbor
                                    ' searches compare positions with = and no tolerance, so they
                                    ' only work from an aligned position. Disabling the piece
                                    ' marks it as placed, like the neighbors it was compared
                                    ' against.
                                    triangle54_2.Top = ctrl.Top
                                    triangle54_2.Left = ctrl.Left + 30
                                    triangle54_2.Enabled = False
                                    trg1 = 1

                                Else
                                    ' The side was rejected, so the piece goes back to
                                    ' triangle54_1's spot. The handler stops there: no form is
                                    ' opened and the counter is unchanged.
                                    triangle54_2.Top = triangle54_1.Top
                                    triangle54_2.Left = triangle54_1.Left
                                    Exit Sub


                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' Second neighbor for placement 1: a placed odd-numbered triangle exactly 30 px to the
        ' right of the snapped piece. Its left-side code (suffix g) must be 3 or 4.
        If trg1 = 1 Then


            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CType(c, String) + "_" + CType(d, String)

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Exact equality works here because the first pass left the piece
                                ' on neighbor-aligned coordinates.
                                If triangle54_2.Left + 30 = ctrl2.Left And triangle54_2.Top = ctrl2.Top Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                        chiffrage()
                                        ' The digit read back from chiffreg becomes chiffre3g,
                                        ' paired later with this piece's chiffre1d in row 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On rejection the piece is also re-enabled, since the
                                        ' first pass disabled it when snapping. trg1 stays 1, but
                                        ' the early exit means no form and no count for this drop.
                                        triangle54_2.Top = triangle54_1.Top
                                        triangle54_2.Left = triangle54_1.Left
                                        triangle54_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third neighbor: a placed odd-numbered triangle exactly 53 px above the piece with the
        ' same Left. Its bottom code (suffix b) is accepted for any value from 1 to 4.
        If trg1 = 1 Then


            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CType(f, String) + "_" + CType(g, String)

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' Example: a piece snapped at Top 200, Left 130 matches a neighbor
                                ' at Top 147, Left 130.
                                If triangle54_2.Top - 53 = ctrl3.Top And triangle54_2.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"

                                        chiffrage()
                                        ' chiffreb is kept as chiffre4b for row 3, where it is
                                        ' paired with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1


                                    Else
                                        ' A code outside 1 to 4 sends the piece back and ends the
                                        ' handler.
                                        triangle54_2.Top = triangle54_1.Top
                                        triangle54_2.Left = triangle54_1.Left
                                        triangle54_2.Enabled = True

                                        Exit Sub


                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check: if the piece now sits exactly on a placed triangle with an even suffix
        ' (2, 4, 6), it goes back to triangle54_1's spot. This check runs whether or not placement
        ' 1 snapped, and its exit also skips placements 2 and 3.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CType(h, String) + "_" + CType(i, String)

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test leaves out the piece itself, which has an even suffix
                            ' and may be disabled by now.
                            If triangle54_2.Top = ctrl4.Top And triangle54_2.Left = ctrl4.Left And ctrl4.Name <> "triangle54_2" Then
                                triangle54_2.Enabled = True
                                triangle54_2.Top = triangle54_1.Top
                                triangle54_2.Left = triangle54_1.Left
                                triangle54_2.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If

                Next

            Next

        Next
        ' Placement 1 passed every check, so a new calculseul form is shown and filled row by row.
        ' Row 1 pairs the first neighbor's chiffre2d with chiffre1g, and operation selects the
        ' sign.
        If trg1 = 1 Then
            Dim calculs9 As New calculseul
            calculs9.Show()

            ' For operation 1 (+), the neighbor's digit goes first.
            If operation = 1 Then
                calculs9.chiffre1.Text = chiffre2d
                calculs9.chiffre2.Text = chiffre1g
                calculs9.signe1.Text = "+"


            ElseIf operation = 2 Then


                ' For subtraction, the operand that compares greater goes first, so 4 and 9 are
                ' shown as 9 - 4. On a tie, the piece's own chiffre1g is placed first.
                If (chiffre2d > chiffre1g) Then
                    calculs9.chiffre1.Text = chiffre2d
                    calculs9.chiffre2.Text = chiffre1g
                Else
                    calculs9.chiffre1.Text = chiffre1g
                    calculs9.chiffre2.Text = chiffre2d
                End If
                calculs9.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For x the order is random. Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1)
                ' is 1 or 2 and each order is equally likely. Randomize reseeds from the system
                ' timer before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculs9.chiffre1.Text = chiffre2d
                    calculs9.chiffre2.Text = chiffre1g
                Else
                    calculs9.chiffre1.Text = chiffre1g
                    calculs9.chiffre2.Text = chiffre2d
                End If
                calculs9.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' For : the greater operand is placed first, just as for subtraction.
                If (chiffre2d > chiffre1g) Then
                    calculs9.chiffre1.Text = chiffre2d
                    calculs9.chiffre2.Text = chiffre1g
                Else
                    calculs9.chiffre1.Text = chiffre1g
                    calculs9.chiffre2.Text = chiffre2d
                End If
                calculs9.signe1.Text = ":"
            End If


            ' Row 2 is filled only when the right-hand neighbor was accepted. It pairs chiffre3g
            ' with chiffre1d under the same per-operation ordering rules.
            If trd1 = 1 Then

                If operation = 1 Then


                    calculs9.chiffre3.Text = chiffre3g
                    calculs9.chiffre4.Text = chiffre1d
                    calculs9.signe2.Text = "+"


                ElseIf operation = 2 Then


                    If (chiffre3g > chiffre1d) Then
                        calculs9.chiffre3.Text = chiffre3g
                        calculs9.chiffre4.Text = chiffre1d

                    Else
                        calculs9.chiffre3.Text = chiffre1d
                        calculs9.chiffre4.Text = chiffre3g
                    End If
                    calculs9.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculs9.chiffre3.Text = chiffre3g
                        calculs9.chiffre4.Text = chiffre1d
                    Else
                        calculs9.chiffre3.Text = chiffre1d
                        calculs9.chiffre4.Text = chiffre3g
                    End If
                    calculs9.signe2.Text = "x"


                ElseIf operation = 4 Then


                    If (chiffre3g > chiffre1d) Then
                        calculs9.chiffre3.Text = chiffre3g
                        calculs9.chiffre4.Text = chiffre1d
                    Else
                        calculs9.chiffre3.Text = chiffre1d
                        calculs9.chiffre4.Text = chiffre3g
                    End If
                    calculs9.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the neighbor above was accepted, and pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then

                If operation = 1 Then


                    calculs9.chiffre5.Text = chiffre4b
                    calculs9.chiffre6.Text = chiffre1h
                    calculs9.signe3.Text = "+"


                ElseIf operation = 2 Then


                    If (chiffre4b > chiffre1h) Then
                        calculs9.chiffre5.Text = chiffre4b
                        calculs9.chiffre6.Text = chiffre1h

                    Else
                        calculs9.chiffre5.Text = chiffre1h
                        calculs9.chiffre6.Text = chiffre4b
                    End If
                    calculs9.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculs9.chiffre5.Text = chiffre4b
                        calculs9.chiffre6.Text = chiffre1h
                    Else
                        calculs9.chiffre5.Text = chiffre1h
                        calculs9.chiffre6.Text = chiffre4b
                    End If
                    calculs9.signe3.Text = "x"


                ElseIf operation = 4 Then


                    If (chiffre4b > chiffre1h) Then
                        calculs9.chiffre5.Text = chiffre4b
                        calculs9.chiffre6.Text = chiffre1h
                    Else
                        calculs9.chiffre5.Text = chiffre1h
                        calculs9.chiffre6.Text = chiffre4b
                    End If
                    calculs9.signe3.Text = ":"
                End If
            End If
            ' A row with no paired neighbor shows slashes and its result box is disabled, so only
            ' the filled rows take an answer.
            If trd1 = 0 Then

                calculs9.chiffre3.Text = "/"
                calculs9.chiffre4.Text = "/"
                calculs9.resultat2.Text = "/"
                calculs9.resultat2.Enabled = False
            End If

            If trh1 = 0 Then

                calculs9.chiffre5.Text = "/"
                calculs9.chiffre6.Text = "/"
                calculs9.resultat3.Text = "/"
                calculs9.resultat3.Enabled = False


            End If
            ' With rows 2 and 3 both empty, the total box is also shown as a slash and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculs9.total.Text = "/"
                calculs9.total.Enabled = False


            End If
            ' When chiffremultiple is 1, row 1's operand labels get nombrechiffre followed by "
            ' x"; for example, nombrechiffre 3 shows "3 x". Rows 2 and 3 get the same labels only
            ' if their neighbor was paired.
            If chiffremultiple = 1 Then
                calculs9.m1.Text = CType(nombrechiffre, String) + " x"
                calculs9.m2.Text = CType(nombrechiffre, String) + " x"
                If trd1 = 1 Then
                    calculs9.m3.Text = CType(nombrechiffre, String) + " x"
                    calculs9.m4.Text = CType(nombrechiffre, String) + " x"

                End If
                If trh1 = 1 Then
                    calculs9.m5.Text = CType(nombrechiffre, String) + " x"
                    calculs9.m6.Text = CType(nombrechiffre, String) + " x"


                End If

            End If


        End If
        ' Placement 2 is tried only when placement 1 did not snap. Here the neighbor lies to the
        ' right, so the target spot is 30 px left of it and the neighbor's left side (suffix g) is
        ' checked.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CType(a, String) + "_" + CType(b, String)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle54_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The same 10 px tolerance as placement 1, mirrored. A neighbor at
                                ' Left 100 accepts a piece dropped with Left between 60 and 80,
                                ' and the piece is snapped to Left 70.
                                If triangle54_2.Top - ctrl.Top <= 10 And triangle54_2.Top - ctrl.Top >= -10 And triangle54_2.Left - (ctrl.Left - 30) <= 10 And triangle54_2.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Codes 3 and 4 are accepted on a left side. The digit is
                                    ' saved as chiffre2g for row 1, paired with chiffre1d.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"

                                        chiffrage()

                                        chiffre2g = chiffreg
                                        triangle54_2.Top = ctrl.Top
                                        triangle54_2.Left = ctrl.Left - 30
                                        triangle54_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set when this placement snaps; it is neither
                                        ' read nor cleared anywhere in this handler.
                                        gauche = 1

                                    Else
                                        triangle54_2.Top = triangle54_1.Top
                                        triangle54_2.Left = triangle54_1.Left
                                        Exit Sub



                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Second neighbor for placement 2: a placed triangle exactly 30 px to the left of the
            ' snapped piece. Its right side (suffix d) must be 1 or 4, and its digit goes to
            ' chiffre3d, paired with chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CType(c, String) + "_" + CType(d, String)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle54_2.Left - 30 = ctrl2.Left And triangle54_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The piece is re-enabled here because the first pass
                                            ' of this placement disabled it when snapping.
                                            triangle54_2.Top = triangle54_1.Top
                                            triangle54_2.Left = triangle54_1.Left
                                            triangle54_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Neighbor above, tested as in placement 1: exactly 53 px higher with the same Left,
            ' any code from 1 to 4, and the digit stored in chiffre4b.
            If trg2 = 1 Then


                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CType(f, String) + "_" + CType(g, String)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle54_2.Top - 53 = ctrl3.Top And triangle54_2.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()

                                            chiffre4b = chiffreb
                                            trh2 = 1


                                        Else
                                            triangle54_2.Top = triangle54_1.Top
                                            triangle54_2.Left = triangle54_1.Left
                                            triangle54_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check against even-numbered placed triangles is repeated because
            ' placement 2 may have moved the piece. It runs even when placement 2 did not snap,
            ' and an exit here also skips placement 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CType(h, String) + "_" + CType(i, String)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle54_2.Top = ctrl4.Top And triangle54_2.Left = ctrl4.Left And ctrl4.Name <> "triangle54_2" Then
                                    triangle54_2.Enabled = True
                                    triangle54_2.Top = triangle54_1.Top
                                    triangle54_2.Left = triangle54_1.Left
                                    triangle54_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' The form layout matches placement 1. Row 1 is chiffre2g against chiffre1d, row 2 is
            ' chiffre3d against chiffre1g, and row 3 is chiffre4b against chiffre1h.
            If trg2 = 1 Then


                Dim calculs As New calculseul
                calculs.Show()

                If operation = 1 Then
                    calculs.chiffre1.Text = chiffre2g
                    calculs.chiffre2.Text = chiffre1d
                    calculs.signe1.Text = "+"

                ElseIf operation = 2 Then


                    ' In a tie, chiffre1d is placed first.
                    If (chiffre2g > chiffre1d) Then
                        calculs.chiffre1.Text = chiffre2g
                        calculs.chiffre2.Text = chiffre1d
                    Else
                        calculs.chiffre1.Text = chiffre1d
                        calculs.chiffre2.Text = chiffre2g
                    End If
                    calculs.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculs.chiffre1.Text = chiffre2g
                        calculs.chiffre2.Text = chiffre1d
                    Else
                        calculs.chiffre1.Text = chiffre1d
                        calculs.chiffre2.Text = chiffre2g
                    End If
                    calculs.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If (chiffre2g > chiffre1d) Then
                        calculs.chiffre1.Text = chiffre2g
                        calculs.chiffre2.Text = chiffre1d
                    Else
                        calculs.chiffre1.Text = chiffre1d
                        calculs.chiffre2.Text = chiffre2g
                    End If
                    calculs.signe1.Text = ":"
                End If

                ' Row 2 exists only when the left-hand neighbor passed its code check.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculs.chiffre3.Text = chiffre3d
                        calculs.chiffre4.Text = chiffre1g
                        calculs.signe2.Text = "+"

                    ElseIf operation = 2 Then


                        If (chiffre3d > chiffre1g) Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If (chiffre3d > chiffre1g) Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = ":"
                    End If
                End If
                ' Row 3 exists only when the neighbor above passed its code check.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculs.chiffre5.Text = chiffre4b
                        calculs.chiffre6.Text = chiffre1h
                        calculs.signe3.Text = "+"

                    ElseIf operation = 2 Then


                        If (chiffre4b > chiffre1h) Then
                            calculs.chiffre5.Text = chiffre4b
                            calculs.chiffre6.Text = chiffre1h
                        Else
                            calculs.chiffre5.Text = chiffre1h
                            calculs.chiffre6.Text = chiffre4b
                        End If
                        calculs.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculs.chiffre5.Text = chiffre4b
                            calculs.chiffre6.Text = chiffre1h
                        Else
                            calculs.chiffre5.Text = chiffre1h
                            calculs.chiffre6.Text = chiffre4b
                        End If
                        calculs.signe3.Text = "x"


                    ElseIf operation = 4 Then


                        If (chiffre4b > chiffre1h) Then
                            calculs.chiffre5.Text = chiffre4b
                            calculs.chiffre6.Text = chiffre1h
                        Else
                            calculs.chiffre5.Text = chiffre1h
                            calculs.chiffre6.Text = chiffre4b
                        End If
                        calculs.signe3.Text = ":"
                    End If
                End If
                ' Unpaired rows are blanked with slashes and disabled, exactly as in placement 1.
                If trd2 = 0 Then
                    calculs.chiffre3.Text = "/"
                    calculs.chiffre4.Text = "/"
                    calculs.resultat2.Text = "/"
                    calculs.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculs.chiffre5.Text = "/"
                    calculs.chiffre6.Text = "/"
                    calculs.resultat3.Text = "/"
                    calculs.resultat3.Enabled = False


                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculs.total.Text = "/"
                    calculs.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule: row 1 always gets them, rows 2 and 3
                ' only when paired.
                If chiffremultiple = 1 Then
                    calculs.m1.Text = CType(nombrechiffre, String) + " x"
                    calculs.m2.Text = CType(nombrechiffre, String) + " x"
                    If trd2 = 1 Then
                        calculs.m3.Text = CType(nombrechiffre, String) + " x"
                        calculs.m4.Text = CType(nombrechiffre, String) + " x"

                    End If
                    If trh2 = 1 Then
                        calculs.m5.Text = CType(nombrechiffre, String) + " x"
                        calculs.m6.Text = CType(nombrechiffre, String) + " x"

                    End If


                End If
            End If

        End If
        ' Placement 3 is tried only when neither side placement snapped. The neighbor lies above
        ' the piece, and its bottom side (suffix b) accepts any code from 1 to 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CType(a, String) + "_" + CType(b, String)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle54_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The piece must be within 10 px of the spot 53 px below the
                                ' neighbor. Example: a neighbor at Top 100, Left 40 accepts a
                                ' piece at Top 160, Left 35 (differences 7 and -5) and snaps it to
                                ' Top 153, Left 40.
                                If triangle54_2.Top - ctrl.Top - 53 <= 10 And triangle54_2.Top - ctrl.Top - 53 >= -10 And triangle54_2.Left - ctrl.Left <= 10 And triangle54_2.Left - ctrl.Left >= -10 Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"

                                        chiffrage()
                                        ' chiffre2b is row 1's neighbor digit, paired with
                                        ' chiffre1h.
                                        chiffre2b = chiffreb


                                        triangle54_2.Top = ctrl.Top + 53
                                        triangle54_2.Left = ctrl.Left
                                        triangle54_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle54_2.Top = triangle54_1.Top
                                        triangle54_2.Left = triangle54_1.Left
                                        Exit Sub


                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Next comes a placed triangle exactly 30 px to the left with a right-side code of 1
            ' or 4. Its digit, kept in chiffre3d, feeds row 2 with chiffre1g.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CType(c, String) + "_" + CType(d, String)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle54_2.Left - 30 = ctrl2.Left And triangle54_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1


                                        Else
                                            triangle54_2.Top = triangle54_1.Top
                                            triangle54_2.Left = triangle54_1.Left
                                            triangle54_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Then a placed triangle exactly 30 px to the right with a left-side code of 3 or 4.
            ' In this placement its digit is kept in chiffre4g and fills row 3 with chiffre1d,
            ' with trh3 marking it.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CType(f, String) + "_" + CType(g, String)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle54_2.Left + 30 = ctrl3.Left And triangle54_2.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"

                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1


                                        Else
                                            triangle54_2.Top = triangle54_1.Top
                                            triangle54_2.Left = triangle54_1.Left
                                            triangle54_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Final overlap check for placement 3, run even when it did not snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CType(h, String) + "_" + CType(i, String)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle54_2.Top = ctrl4.Top And triangle54_2.Left = ctrl4.Left And ctrl4.Name <> "triangle54_2" Then
                                    triangle54_2.Enabled = True
                                    triangle54_2.Top = triangle54_1.Top
                                    triangle54_2.Left = triangle54_1.Left
                                    triangle54_2.Enabled = True


                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next
            ' Form for placement 3: row 1 is chiffre2b against chiffre1h, row 2 is chiffre3d
            ' against chiffre1g, and row 3 is chiffre4g against chiffre1d.
            If trg3 = 1 Then

                Dim calculs7 As New calculseul
                calculs7.Show()

                If operation = 1 Then
                    calculs7.chiffre1.Text = chiffre2b
                    calculs7.chiffre2.Text = chiffre1h
                    calculs7.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' The greater operand goes first; in a tie, chiffre1h leads.
                    If (chiffre2b > chiffre1h) Then
                        calculs7.chiffre1.Text = chiffre2b
                        calculs7.chiffre2.Text = chiffre1h
                    Else
                        calculs7.chiffre1.Text = chiffre1h
                        calculs7.chiffre2.Text = chiffre2b
                    End If
                    calculs7.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculs7.chiffre1.Text = chiffre2b
                        calculs7.chiffre2.Text = chiffre1h
                    Else
                        calculs7.chiffre1.Text = chiffre1h
                        calculs7.chiffre2.Text = chiffre2b
                    End If
                    calculs7.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If (chiffre2b > chiffre1h) Then
                        calculs7.chiffre1.Text = chiffre2b
                        calculs7.chiffre2.Text = chiffre1h
                    Else
                        calculs7.chiffre1.Text = chiffre1h
                        calculs7.chiffre2.Text = chiffre2b
                    End If
                    calculs7.signe1.Text = ":"

                End If

                ' Row 2 is filled only when the left-hand neighbor was accepted.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculs7.chiffre3.Text = chiffre3d
                        calculs7.chiffre4.Text = chiffre1g
                        calculs7.signe2.Text = "+"

                    ElseIf operation = 2 Then


                        If (chiffre3d > chiffre1g) Then
                            calculs7.chiffre3.Text = chiffre3d
                            calculs7.chiffre4.Text = chiffre1g

                        Else
                            calculs7.chiffre3.Text = chiffre1g
                            calculs7.chiffre4.Text = chiffre3d

                        End If
                        calculs7.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculs7.chiffre3.Text = chiffre3d
                            calculs7.chiffre4.Text = chiffre1g
                        Else
                            calculs7.chiffre3.Text = chiffre1g
                            calculs7.chiffre4.Text = chiffre3d
                        End If
                        calculs7.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If (chiffre3d > chiffre1g) Then
                            calculs7.chiffre3.Text = chiffre3d
                            calculs7.chiffre4.Text = chiffre1g

                        Else
                            calculs7.chiffre3.Text = chiffre1g
                            calculs7.chiffre4.Text = chiffre3d
                        End If
                        calculs7.signe2.Text = ":"
                    End If
                End If

                ' Row 3 holds the right-hand neighbor here, not a neighbor above as in the other
                ' two placements.
                If trh3 = 1 Then

                    If operation = 1 Then


                        calculs7.chiffre5.Text = chiffre4g
                        calculs7.chiffre6.Text = chiffre1d
                        calculs7.signe3.Text = "+"


                    ElseIf operation = 2 Then


                        If (chiffre4g > chiffre1d) Then
                            calculs7.chiffre5.Text = chiffre4g
                            calculs7.chiffre6.Text = chiffre1d

                        Else
                            calculs7.chiffre5.Text = chiffre1d
                            calculs7.chiffre6.Text = chiffre4g
                        End If
                        calculs7.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculs7.chiffre5.Text = chiffre4g
                            calculs7.chiffre6.Text = chiffre1d
                        Else
                            calculs7.chiffre5.Text = chiffre1d
                            calculs7.chiffre6.Text = chiffre4g
                        End If
                        calculs7.signe3.Text = "x"


                    ElseIf operation = 4 Then


                        If (chiffre4g > chiffre1d) Then
                            calculs7.chiffre5.Text = chiffre4g
                            calculs7.chiffre6.Text = chiffre1d

                        Else
                            calculs7.chiffre5.Text = chiffre1d
                            calculs7.chiffre6.Text = chiffre4g
                        End If
                        calculs7.signe3.Text = ":"
                    End If
                End If
                ' Unpaired rows are blanked and disabled as before.
                If trd3 = 0 Then
                    calculs7.chiffre3.Text = "/"
                    calculs7.chiffre4.Text = "/"
                    calculs7.resultat2.Text = "/"
                    calculs7.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculs7.chiffre5.Text = "/"
                    calculs7.chiffre6.Text = "/"
                    calculs7.resultat3.Text = "/"
                    calculs7.resultat3.Enabled = False


                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculs7.total.Text = "/"
                    calculs7.total.Enabled = False

                End If
                ' Operand labels get the nombrechiffre prefix under the same rule as in the other
                ' placements.
                If chiffremultiple = 1 Then
                    calculs7.m1.Text = CType(nombrechiffre, String) + " x"
                    calculs7.m2.Text = CType(nombrechiffre, String) + " x"
                    If trd3 = 1 Then
                        calculs7.m3.Text = CType(nombrechiffre, String) + " x"
                        calculs7.m4.Text = CType(nombrechiffre, String) + " x"

                    End If
                    If trh3 = 1 Then
                        calculs7.m5.Text = CType(nombrechiffre, String) + " x"
                        calculs7.m6.Text = CType(nombrechiffre, String) + " x"

                    End If


                End If

            End If


        End If
        ' No placement snapped, so the piece returns to triangle54_1's spot and its Enabled state
        ' is left as it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle54_2.Top = triangle54_1.Top
            triangle54_2.Left = triangle54_1.Left
        End If
        ' At most one of these flags can be 1, since placements 2 and 3 run only while the earlier
        ' flags stay 0. The counter therefore rises by one per accepted drop, and its label shows
        ' the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = CType(compteurtriangle, String)
        End If
    End Sub

End Class
