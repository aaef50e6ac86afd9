' Handles the release of the draggable tile triangle40_5 on Panel1. It tries to snap the tile next
' to a piece already placed, accepting the snap only when the couleur values on the touching edges
' pass. On success it opens a calculseul form filled with up to three operations. Placement is
' tried in a fixed order: to the right of a piece (trg1), to its left (trg2), then above it
' (trg3), and each later attempt runs only when the earlier ones snapped nothing. Pieces are found
' by building names triangleN_M and scanning Panel1.Controls, and the shared fields
' couleur1/couleur and chiffre/chiffreg/chiffred/chiffreh are set before and read after calls to
' couleur_triangle and chiffrage. A failed check moves the tile back to triangle40_2's position
' and returns, while a successful drop increments compteurtriangle.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle40_5, with e.button holding the button
    ''' code. Apart from the button-2 branch, every path ends with the tile either snapped beside a
    ''' piece (Enabled False) or moved back to triangle40_2's coordinates.
    ''' </summary>
    Private Sub triangle40_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle40_5.MouseUpEvent
        ' Button 2 (right) hides this tile and shows triangle40_6 in its place. The placement logic
        ' below does not run for triangle40_5 afterwards.
        If e.button = 2 Then
            triangle40_5.Visible = False
            triangle40_6.Visible = True
            triangle40_6.BringToFront()
            Exit Sub
        End If


        ' Only button 1 clears _mouseDown. Any button other than 2, which is handled above, still
        ' goes on into the placement logic.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on every release so that a result from an earlier drop cannot
        ' leak into this one. trgN marks that attempt N snapped the tile, and trdN and trhN mark a
        ' second or third neighbour found for that attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed values for this tile's own g, d and b edges, reset on each call. Each is paired on
        ' the calculseul form with the neighbouring piece's value on the touching edge, for
        ' example chiffre1g (7) with the d value of a piece on the left.
        chiffre1g = 7
        chiffre1d = 8
        chiffre1b = 8
        ' The outer loops generate every even-suffixed name from triangle1_2 to triangle61_6 (61 x
        ' 3 = 183 names). Each name is compared against every control in Panel1, so one scan makes
        ' 183 passes over Panel1.Controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. Of those, only pieces
                        ' whose Top is above socle1.Top minus one triangle1_1 height are
                        ' candidates for snapping.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character prefix "triangle": for
                            ' example, "triangle12_4" gives "12_4", so couleur1 becomes
                            ' "coul12_4d". couleur is tested right after couleur_triangle() is
                            ' called.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The tile must lie within 10 pixels vertically of the piece and
                            ' within 10 pixels horizontally of a spot 30 to its right. Example: a
                            ' piece at Top 200, Left 100 and a tile dropped at Top 205, Left 122
                            ' give differences of 5 and -8, both inside the range, so the tile
                            ' snaps to Top 200, Left 130.
                            If triangle40_5.Top - ctrl.Top <= 10 And triangle40_5.Top - ctrl.Top >= -10 And triangle40_5.Left - (ctrl.Left + 30) <= 10 And triangle40_5.Left - (ctrl.Left + 30) >= -10 Then


                                ' The piece's d edge is accepted on couleur 3 or 4. Value 4 is
                                ' also accepted by every g and h check in this handler.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffre names the same edge as couleur1 did, so chiffrage
                                    ' works on the piece that passed the couleur test.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffred is copied into chiffre2d straight away because
                                    ' chiffrage is called again for other edges later in this
                                    ' handler.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The snap copies the piece's exact Top and its Left plus 30,
                                    ' so the neighbour checks that follow can compare with plain
                                    ' equality.
                                    triangle40_5.Top = ctrl.Top
                                    triangle40_5.Left = ctrl.Left + 30
                                    ' Disabling the tile is what the scans here use to recognise a
                                    ' placed piece. It also lets the tile match its own name in
                                    ' the odd-suffix overlap scan below, which is why that scan
                                    ' excludes "triangle40_5".
                                    triangle40_5.Enabled = False
                                    trg1 = 1

                                Else

                                    ' A near match whose couleur is rejected sends the tile back
                                    ' to triangle40_2's position and stops. No form is opened and
                                    ' the counter is not touched.
                                    triangle40_5.Top = triangle40_2.Top
                                    triangle40_5.Left = triangle40_2.Left
                                    Exit Sub

                                End If

                            End If

                        End If

                    End If

                Next
            Next
        Next

        ' With the tile snapped, look for a placed piece exactly 30 pixels to its right at the
        ' same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Same Mid naming as above but with suffix "g", so couleur1 names
                                ' the neighbour's g edge, for example "coul13_2g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle40_5.Left + 30 = ctrl2.Left And triangle40_5.Top = ctrl2.Top Then

                                    ' The right-hand piece must give couleur 2 or 4 on its g edge.
                                    ' Any other value re-enables the tile, moves it back to
                                    ' triangle40_2 and exits, which undoes the snap made above.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        triangle40_5.Top = triangle40_2.Top
                                        triangle40_5.Left = triangle40_2.Left
                                        triangle40_5.Enabled =True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Also look for a placed piece exactly 53 pixels below, at the same Left. Its h edge
        ' supplies chiffre4h for the third row of the form.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' Suffix "h" makes couleur1 name the lower piece's h edge.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()


                                If triangle40_5.Top + 53 = ctrl3.Top And triangle40_5.Left = ctrl3.Left Then

                                    ' The lower neighbour is accepted on couleur 1 or 4. Anything
                                    ' else reverts the placement in the same way as the g-edge
                                    ' check.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1

                                    Else

                                        triangle40_5.Top = triangle40_2.Top
                                        triangle40_5.Left = triangle40_2.Left
                                        triangle40_5.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard over the odd-suffixed names from triangle1_1 to triangle61_5. If a placed
        ' one sits at exactly the tile's Top and Left, the tile is re-enabled, sent back to
        ' triangle40_2 and the handler ends. This guard runs whether or not the first attempt
        ' snapped.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the tile, which is disabled after snapping and
                            ' falls in this odd-suffix range, from colliding with itself.
                            If triangle40_5.Top = ctrl4.Top And triangle40_5.Left = ctrl4.Left And ctrl4.Name <> "triangle40_5" Then
                                triangle40_5.Enabled = True
                                triangle40_5.Top = triangle40_2.Top
                                triangle40_5.Left = triangle40_2.Left
                                triangle40_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' When the first attempt succeeds, a new calculseul form is shown, Timer2 is started and
        ' valide.Text is set to "1", all before the operand boxes are filled.
        If trg1 = 1 Then

            ' c1 is a local variable, but the form stays open after the handler returns because
            ' Show opens it modelessly.
            Dim c1 As calculseul
            c1 = New calculseul
            c1.Show()
            Timer2.Enabled =True
            valide.Text = "1"
            ' Row 1 pairs the left piece's d value (chiffre2d) with this tile's g value
            ' (chiffre1g). operation picks the sign: 1 "+", 2 "-", 3 "x", 4 ":".
            If operation = 1 Then

                c1.chiffre1.Text = chiffre2d
                c1.chiffre2.Text = chiffre1g
                c1.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For "-" the operand that compares greater goes into the first box. On a tie the
                ' Else branch runs, which writes the same two values.
                If chiffre2d > chiffre1g Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd() returns a value in [0,1), so 2*Rnd()+1 falls in [1,3) and Int gives 1 or
                ' 2. For example, Rnd 0.7 gives 2.4, so mul is 2 and the operands are written in
                ' swapped order.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right-hand neighbour was found. It pairs that piece's g
            ' value (chiffre3g) with this tile's d value (chiffre1d).
            If trd1 = 1 Then
                If operation = 1 Then
                    c1.chiffre3.Text = chiffre3g
                    c1.chiffre4.Text = chiffre1d

                    c1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d
                    Else

                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g
                    End If

                    c1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        c1.chiffre3.Text = chiffre3g
                            c1.chiffre4.Text = chiffre1d
                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g
                    End If

                    c1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d
                    Else

                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g
                    End If

                    c1.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the lower piece's h value (chiffre4h) with this tile's b value
            ' (chiffre1b), using the same rules for each operation as row 1.
            If trh1 = 1 Then
                If operation = 1 Then
                    c1.chiffre5.Text = chiffre4h
                    c1.chiffre6.Text = chiffre1b
                    c1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then

                        c1.chiffre5.Text = chiffre4h
                        c1.chiffre6.Text = chiffre1b
                    Else
                        c1.chiffre5.Text = chiffre1b
                        c1.chiffre6.Text = chiffre4h
                    End If
                    c1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c1.chiffre5.Text = chiffre4h
                        c1.chiffre6.Text = chiffre1b
                    Else
                        c1.chiffre5.Text = chiffre1b
                        c1.chiffre6.Text = chiffre4h
                    End If
                    c1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        c1.chiffre5.Text = chiffre4h
                        c1.chiffre6.Text = chiffre1b
                    Else
                        c1.chiffre5.Text = chiffre1b
                        c1.chiffre6.Text = chiffre4h
                    End If
                    c1.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour gets "/" in each of its boxes, and its result box is
            ' disabled so it cannot be typed into.
            If trd1 = 0 Then
                c1.chiffre3.Text = "/"
                c1.chiffre4.Text = "/"
                c1.resultat2.Text = "/"

                c1.resultat2.Enabled =False

            End If
            If trh1 = 0 Then
                c1.chiffre5.Text = "/"
                c1.chiffre6.Text = "/"
                c1.resultat3.Text = "/"

                c1.resultat3.Enabled =False

            End If
            ' When only row 1 is filled, total is also marked "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                c1.total.Text = "/"

                c1.total.Enabled =False

            End If

            ' When chiffremultiple is 1, the m labels of each filled row show nombrechiffre
            ' followed by " x"; for example, nombrechiffre 3 shows "3 x".
            If chiffremultiple = 1 Then
                c1.m1.Text = nombrechiffre & " x"
                c1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    c1.m3.Text = nombrechiffre & " x"
                    c1.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    c1.m5.Text = nombrechiffre & " x"
                    c1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ' The second attempt runs only when the first did not snap. It uses the same scan, but
        ' tests the tile against a spot 30 pixels to the left of each placed piece and checks that
        ' piece's g edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: a piece at Top 200, Left 100 gives a target Left of 70.
                                ' A tile at Top 195, Left 75 gives differences of -5 and 5, so it
                                ' snaps to Top 200, Left 70.
                                If triangle40_5.Top - ctrl.Top <= 10 And triangle40_5.Top - ctrl.Top >= -10 And triangle40_5.Left - (ctrl.Left - 30) <= 10 And triangle40_5.Left - (ctrl.Left - 30) >= -10 Then


                                    ' The piece on the tile's right must give couleur 2 or 4 on
                                    ' its g edge. Its value, chiffre2g, is paired in row 1 with
                                    ' this tile's chiffre1d.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle40_5.Top = ctrl.Top
                                        triangle40_5.Left = ctrl.Left - 30
                                        triangle40_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this left-side placement.
                                        gauche = 1
                                    Else

                                        triangle40_5.Top = triangle40_2.Top
                                        triangle40_5.Left = triangle40_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' From the snapped position, a placed piece exactly 30 pixels to the left supplies a d
            ' value (couleur 3 or 4) for row 2, paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The comparison is exact because the snap above copied the
                                    ' piece's Top and its Left minus 30.
                                    If triangle40_5.Left - 30 = ctrl2.Left And triangle40_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else

                                            triangle40_5.Top = triangle40_2.Top
                                            triangle40_5.Left = triangle40_2.Left
                                            triangle40_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The check below the tile matches the first attempt's: a 53-pixel offset and couleur
            ' 1 or 4, feeding chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle40_5.Top + 53 = ctrl3.Top And triangle40_5.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else

                                            triangle40_5.Top = triangle40_2.Top
                                            triangle40_5.Left = triangle40_2.Left
                                            triangle40_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard as after the first attempt. It also runs when this attempt found
            ' nothing to snap to.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle40_5.Top = ctrl4.Top And triangle40_5.Left = ctrl4.Left And ctrl4.Name <> "triangle40_5" Then
                                    triangle40_5.Enabled = True
                                    triangle40_5.Top = triangle40_2.Top
                                    triangle40_5.Left = triangle40_2.Left
                                    triangle40_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form is filled as in the first attempt with the sides swapped: row 1 uses
            ' chiffre2g with chiffre1d, and row 2 uses chiffre3d with chiffre1g.
            If trg2 = 1 Then

                Dim c2 As calculseul
                c2 = New calculseul
                c2.Show()
                Timer2.Enabled =True
                valide.Text = "1"
                If operation = 1 Then

                    c2.chiffre1.Text = chiffre2g
                    c2.chiffre2.Text = chiffre1d
                    c2.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If
                    c2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If
                    c2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If
                    c2.signe1.Text = ":"
                End If
                ' Row 2 is filled only when trd2 was set by the left-neighbour check.
                If trd2 = 1 Then
                    If operation = 1 Then

                        c2.chiffre3.Text = chiffre3d
                        c2.chiffre4.Text = chiffre1g

                        c2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If

                        c2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If
                        c2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If

                        c2.signe2.Text = ":"
                    End If
                End If

                ' Row 3 reuses chiffre4h, set by the check below the tile in this attempt, paired
                ' with chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then

                        c2.chiffre5.Text = chiffre4h
                        c2.chiffre6.Text = chiffre1b
                        c2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            c2.chiffre5.Text = chiffre4h

                            c2.chiffre6.Text = chiffre1b
                        Else
                            c2.chiffre5.Text = chiffre1b
                            c2.chiffre6.Text = chiffre4h
                        End If

                        c2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            c2.chiffre5.Text = chiffre4h

                            c2.chiffre6.Text = chiffre1b
                        Else
                            c2.chiffre5.Text = chiffre1b

                            c2.chiffre6.Text = chiffre4h
                        End If
                        c2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            c2.chiffre5.Text = chiffre4h

                            c2.chiffre6.Text = chiffre1b
                        Else
                            c2.chiffre5.Text = chiffre1b
                            c2.chiffre6.Text = chiffre4h
                        End If
                        c2.signe3.Text = ":"
                    End If
                End If
                ' Empty rows are blanked and disabled in the same way as for the first attempt.
                If trd2 = 0 Then
                    c2.chiffre3.Text = "/"
                    c2.chiffre4.Text = "/"
                    c2.resultat2.Text = "/"

                    c2.resultat2.Enabled =False

                End If
                If trh2 = 0 Then
                    c2.chiffre5.Text = "/"
                    c2.chiffre6.Text = "/"
                    c2.resultat3.Text = "/"

                    c2.resultat3.Enabled =False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    c2.total.Text = "/"

                    c2.total.Enabled =False

                End If
                ' The m labels follow the same rule as in the first attempt, applied only to the
                ' rows filled here.
                If chiffremultiple = 1 Then
                    c2.m1.Text = nombrechiffre & " x"
                    c2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        c2.m3.Text = nombrechiffre & " x"
                        c2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        c2.m5.Text = nombrechiffre & " x"
                        c2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' The third attempt runs only when neither side placement happened. The tile is tested
        ' against a spot 53 pixels above each placed piece, whose h edge must give couleur 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Adding 53 compares the tile with ctrl.Top - 53. For example, a
                                ' piece at Top 300 and a tile at Top 250 give 250 - 300 + 53 = 3,
                                ' which is inside ±10, so the tile snaps to Top 247 at the piece's
                                ' Left.
                                If triangle40_5.Top - ctrl.Top + 53 <= 10 And triangle40_5.Top - ctrl.Top + 53 >= -10 And triangle40_5.Left - ctrl.Left <= 10 And triangle40_5.Left - ctrl.Left >= -10 Then


                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The tile sits above the piece here, so the piece it
                                        ' snaps to is the one underneath it, unlike the two side
                                        ' attempts.
                                        triangle40_5.Top = ctrl.Top - 53
                                        triangle40_5.Left = ctrl.Left
                                        triangle40_5.Enabled = False
                                        trg3 = 1

                                    Else

                                        triangle40_5.Top = triangle40_2.Top
                                        triangle40_5.Left = triangle40_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' From the raised position, a placed piece exactly 30 pixels to the left supplies a d
            ' value (couleur 3 or 4) and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact equality works because Top and Left were just copied
                                    ' from a piece's coordinates.
                                    If triangle40_5.Left - 30 = ctrl2.Left And triangle40_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            triangle40_5.Top = triangle40_2.Top
                                            triangle40_5.Left = triangle40_2.Left
                                            triangle40_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A placed piece exactly 30 pixels to the right is also tested, on its g edge with
            ' couleur 2 or 4. A match sets chiffre3g and trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle40_5.Left + 30 = ctrl3.Left And triangle40_5.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else

                                            triangle40_5.Top = triangle40_2.Top
                                            triangle40_5.Left = triangle40_2.Left
                                            triangle40_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap guard again, run after this attempt's neighbour checks.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle40_5.Top = ctrl4.Top And triangle40_5.Left = ctrl4.Left And ctrl4.Name <> "triangle40_5" Then
                                    triangle40_5.Enabled = True
                                    triangle40_5.Top = triangle40_2.Top
                                    triangle40_5.Left = triangle40_2.Left
                                    triangle40_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 of this form pairs the lower piece's h value (chiffre2h) with this tile's b
            ' value (chiffre1b).
            If trg3 = 1 Then

                Dim c3 As calculseul
                c3 = New calculseul
                c3.Show()
                Timer2.Enabled =True
                valide.Text = "1"
                If operation = 1 Then

                    c3.chiffre1.Text = chiffre2h
                    c3.chiffre2.Text = chiffre1b
                    c3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        c3.chiffre1.Text = chiffre2h
                        c3.chiffre2.Text = chiffre1b
                    Else
                        c3.chiffre1.Text = chiffre1b
                        c3.chiffre2.Text = chiffre2h
                    End If
                    c3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c3.chiffre1.Text = chiffre2h
                        c3.chiffre2.Text = chiffre1b
                    Else
                        c3.chiffre1.Text = chiffre1b
                        c3.chiffre2.Text = chiffre2h
                    End If
                    c3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        c3.chiffre1.Text = chiffre2h
                        c3.chiffre2.Text = chiffre1b
                    Else
                        c3.chiffre1.Text = chiffre1b
                        c3.chiffre2.Text = chiffre2h
                    End If
                    c3.signe1.Text = ":"

                End If

                ' Row 2 uses chiffre3d, written by the left-neighbour check, paired with
                ' chiffre1g.
                If trd3 = 1 Then

                    If operation = 1 Then
                        c3.chiffre3.Text = chiffre3d

                        c3.chiffre4.Text = chiffre1g

                        c3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c3.chiffre3.Text = chiffre3d

                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If

                        c3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c3.chiffre3.Text = chiffre3d

                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g

                            c3.chiffre4.Text = chiffre3d
                        End If

                        c3.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            c3.chiffre3.Text = chiffre3d

                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If

                        c3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then

                    If operation = 1 Then
                        c3.chiffre5.Text = chiffre4h

                        c3.chiffre6.Text = chiffre1b
                        c3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            c3.chiffre5.Text = chiffre4h

                            c3.chiffre6.Text = chiffre1b
                        Else
                            c3.chiffre5.Text = chiffre1b
                            c3.chiffre6.Text = chiffre4h
                        End If

                        c3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c3.chiffre5.Text = chiffre4h

                            c3.chiffre6.Text = chiffre1b
                        Else
                            c3.chiffre5.Text = chiffre1b

                            c3.chiffre6.Text = chiffre4h
                        End If
                        c3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            c3.chiffre5.Text = chiffre4h
                            c3.chiffre6.Text = chiffre1b
                        Else
                            c3.chiffre5.Text = chiffre1b
                            c3.chiffre6.Text = chiffre4h
                        End If

                        c3.signe3.Text = ":"
                    End If
                End If


                ' Empty rows get the same "/" and disabled boxes as in the other attempts.
                If trd3 = 0 Then
                    c3.chiffre3.Text = "/"
                    c3.chiffre4.Text = "/"
                    c3.resultat2.Text = "/"

                    c3.resultat2.Enabled =False

                End If
                If trh3 = 0 Then
                    c3.chiffre5.Text = "/"
                    c3.chiffre6.Text = "/"
                    c3.resultat3.Text = "/"

                    c3.resultat3.Enabled =False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    c3.total.Text = "/"

                    c3.total.Enabled =False

                End If
                ' The m labels get the same nombrechiffre prefix, only on the rows that trd3 or
                ' trh3 mark as filled.
                If chiffremultiple = 1 Then
                    c3.m1.Text = nombrechiffre & " x"
                    c3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        c3.m3.Text = nombrechiffre & " x"
                        c3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        c3.m5.Text = nombrechiffre & " x"
                        c3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' The counter goes up once per drop that snapped in any attempt. Exit Sub paths never
        ' reach this point, so rejected drops are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' compteur shows the running count after each successful drop.
            compteur.Text = compteurtriangle
        End If
        ' A drop that matched no placed piece returns the tile to triangle40_2's coordinates, the
        ' same resting place used by every rejection above.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle40_5.Top = triangle40_2.Top
            triangle40_5.Left = triangle40_2.Left
        End If
    End Sub
End Class
