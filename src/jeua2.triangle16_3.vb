' Handles the mouse release on the triangle16_3 piece of a placement puzzle drawn inside Panel1.
' It tries to snap the piece beside an already placed piece on its right, then on its left, then
' above one. At each snap it checks that the touching edges' colours match and reads the digits on
' those edges. For every adjoining pair it finds, it opens a calculseul form with a sum,
' difference, product or quotient. Each lookup goes through shared fields: a name goes into
' couleur1 or chiffre, then couleur_triangle or chiffrage is called, then couleur or chiffred,
' chiffreg or chiffreh is read. A placed piece is marked by Enabled = False, and every scan looks
' only at disabled pieces.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per button release. The three placement attempts run in a fixed order: right-of,
    ''' then left-of, then above. A later attempt runs only when every earlier one found no anchor,
    ''' so at most one calculseul form opens per release.
    ''' </summary>
    Private Sub triangle16_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle16_3.MouseUpEvent
        ' Each form variable belongs to one placement direction (calc1 right-of, calc2 left-of,
        ' calc3 above). Only the one whose anchor matched gets created and shown.
        Dim calc1 As calculseul
        Dim calc2 As calculseul
        Dim calc3 As calculseul
        ' The right button only swaps visibility with triangle16_4 and brings it forward. The
        ' placement checks below do not run for triangle16_3 on the same release.
        If e.button = 2 Then
            triangle16_3.Visible = False
            triangle16_4.Visible = True
            triangle16_4.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A release with any other button except the right
        ' one still runs all the placement checks below without clearing it.
        If e.button = 1 Then _mouseDown = False
        ' These nine flags hold this release's results and must start at zero. trg marks that the
        ' piece snapped to an anchor, trd a second side neighbour, trh a vertical neighbour. The
        ' suffix 1, 2 or 3 is the direction attempt. The later If blocks depend on stale 1s never
        ' carrying over from an earlier release.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge digits: 5 on the g side, 2 on the d side and 8 on the b
        ' side. Each arithmetic row pairs a neighbour's digit with the digit on the edge of this
        ' piece that faces it.
        chiffre1g = 5
        chiffre1d = 2
        chiffre1b = 8

        ' Builds the names triangle1_2 through triangle61_6 using only the even suffixes 2, 4 and
        ' 6. Each name is then matched against every control in Panel1, so only pieces of that
        ' naming family can become an anchor.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must already be placed (disabled) and sit strictly higher than
                        ' socle1.Top minus one triangle1_1 height. For example, with socle1.Top =
                        ' 500 and a height of 53, only pieces with Top below 447 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                            ' Mid from character 9 drops the eight letters of "triangle" and keeps
                            ' the suffix. So "triangle16_2" gives "16_2" and couleur1 becomes
                            ' "coul16_2d", the d edge of that neighbour.
                            couleur1 = ("coul" & Mid(triangle, 9, 12) & "d")
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels each way of the slot just right of
                            ' the anchor (ctrl.Left + 30, same Top). For example, an anchor at
                            ' Left 200, Top 100 accepts this piece anywhere from Left 220 to 240
                            ' and Top 90 to 110.
                            If triangle16_3.Top - ctrl.Top <= 10 And triangle16_3.Top - ctrl.Top >= -10 And
                            triangle16_3.Left - (ctrl.Left + 30) <= 10 And triangle16_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour codes 1 and 4 are the two values accepted against an
                                ' anchor's d edge. Any other value sends the piece back and ends
                                ' the handler.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = ("coul" & Mid(triangle, 9, 12) & "d")
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot makes the later steps' strict
                                    ' equality tests work. Setting Enabled to False is what marks
                                    ' this piece as placed for every scan, including scans run by
                                    ' other pieces' handlers.
                                    triangle16_3.Top = ctrl.Top
                                    triangle16_3.Left = ctrl.Left + 30
                                    triangle16_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Returns the piece to triangle16_2's position. Enabled is
                                    ' still True at this point, because the piece is only disabled
                                    ' after a colour match.
                                    triangle16_3.Top = triangle16_2.Top
                                    triangle16_3.Left = triangle16_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'etape2
        If trg1 = 1 Then
            ' With the piece now at an exact slot, step 2 looks for a placed piece exactly 30
            ' pixels to its right on the same row. That piece's g edge touches this piece's g
            ' side.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = ("coul" & Mid(triangle2, 9, 12) & "g")
                                couleur_triangle()
                                If triangle16_3.Left + 30 = ctrl2.Left And triangle16_3.Top = ctrl2.Top Then
                                    ' On a colour mismatch here the piece has already been snapped
                                    ' and disabled. So it is moved back and re-enabled before
                                    ' leaving, and no form opens and the counter does not change.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle2, 9, 12) & "g")
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle16_3.Top = triangle16_2.Top
                                        triangle16_3.Left = triangle16_2.Left
                                        triangle16_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'etape3
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
                                couleur_triangle()

                                ' The vertical neighbour must sit exactly 53 pixels lower at the
                                ' same Left. Its h edge is read, and codes 3 or 4 are accepted.
                                If triangle16_3.Top + 53 = ctrl3.Top And triangle16_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle3, 9, 12) & "h")
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle16_3.Top = triangle16_2.Top
                                        triangle16_3.Left = triangle16_2.Left
                                        triangle16_3.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Checks for overlap with placed pieces using the odd suffixes 1, 3 and 5. If any such
        ' piece has exactly this piece's Top and Left, the placement is cancelled and the piece
        ' goes back.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from matching itself, since
                            ' triangle16_3 has an odd suffix and is disabled once snapped. Enabled
                            ' is set True twice in this block; the second assignment has no
                            ' further effect.
                            If triangle16_3.Top = ctrl4.Top And triangle16_3.Left = ctrl4.Left And ctrl4.Name <> "triangle16_3" Then
                                triangle16_3.Enabled = True
                                triangle16_3.Top = triangle16_2.Top
                                triangle16_3.Left = triangle16_2.Left
                                triangle16_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A snap to the right of an anchor opens one calculseul form. Its first row always pairs
        ' the anchor's d digit (chiffre2d) with this piece's g digit (chiffre1g).
        If trg1 = 1 Then


            calc1 = New calculseul
            calc1.Show()
            ' operation selects the exercise: 1 is addition, 2 subtraction, 3 multiplication, 4
            ' division, shown with ":". Any other value leaves the first row's operands and sign
            ' unset.
            If operation = 1 Then
                calc1.chiffre1.Text = chiffre2d
                calc1.chiffre2.Text = chiffre1g
                calc1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction, the operand that wins the > comparison goes first. With
                ' chiffre2d = 3 and chiffre1g = 5 the test fails, so the row reads 5 - 3.
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If
                calc1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) yields only 1 or 2 because Rnd returns a value in [0, 1). The
                ' order of the two factors is therefore a coin flip. Randomize reseeds from the
                ' system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If
                calc1.signe1.Text = "x"

            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If
                calc1.signe1.Text = ":"

            End If


            ' The second row is filled only when step 2 found a right-hand neighbour. It pairs
            ' that neighbour's g digit (chiffre3g) with this piece's d digit (chiffre1d), using
            ' the same per-operation ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc1.chiffre3.Text = chiffre3g
                    calc1.chiffre4.Text = chiffre1d
                    calc1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g
                    End If
                    calc1.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else

                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g
                    End If
                    calc1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g
                    End If
                    calc1.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the lower neighbour's h digit (chiffre4h) with this piece's b
            ' digit (chiffre1b).
            If trh1 = 1 Then

                If operation = 1 Then
                    calc1.chiffre5.Text = chiffre4h
                    calc1.chiffre6.Text = chiffre1b
                    calc1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calc1.chiffre5.Text = chiffre4h
                        calc1.chiffre6.Text = chiffre1b
                    Else
                        calc1.chiffre5.Text = chiffre1b
                        calc1.chiffre6.Text = chiffre4h
                    End If
                    calc1.signe3.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc1.chiffre5.Text = chiffre4h
                        calc1.chiffre6.Text = chiffre1b
                    Else
                        calc1.chiffre5.Text = chiffre1b
                        calc1.chiffre6.Text = chiffre4h
                    End If
                    calc1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calc1.chiffre5.Text = chiffre4h
                        calc1.chiffre6.Text = chiffre1b
                    Else
                        calc1.chiffre5.Text = chiffre1b
                        calc1.chiffre6.Text = chiffre4h
                    End If
                    calc1.signe3.Text = ":"

                End If


            End If
            ' Rows with no neighbour show "/" in both operands and in their result box. The result
            ' box is also disabled so it cannot be filled in.
            If trd1 = 0 Then
                calc1.chiffre3.Text = "/"
                calc1.chiffre4.Text = "/"
                calc1.resultat2.Text = "/"
                calc1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then

                calc1.chiffre5.Text = "/"
                calc1.chiffre6.Text = "/"
                calc1.resultat3.Text = "/"
                calc1.resultat3.Enabled = False
            End If
            ' When both extra rows are missing, only the first row remains. The total box is then
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calc1.total.Text = "/"
                calc1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets a "nombrechiffre x" prefix on both
            ' operands. Rows shown as "/" are left without the prefix.
            If chiffremultiple = 1 Then
                calc1.m1.Text = nombrechiffre & " x"
                calc1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc1.m3.Text = nombrechiffre & " x"
                    calc1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc1.m5.Text = nombrechiffre & " x"
                    calc1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Reached only when no right-of anchor was found. This attempt uses the same candidate set
        ' but targets the slot 30 pixels to the left of the anchor and reads the anchor's g edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "g")
                                couleur_triangle()
                                ' For example, an anchor at Left 200 accepts a drop with Left from
                                ' 160 to 180 and Top within 10 of the anchor's.
                                If triangle16_3.Top - ctrl.Top <= 10 And triangle16_3.Top - ctrl.Top >= -10 And
                            triangle16_3.Left - (ctrl.Left - 30) <= 10 And triangle16_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "g")
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle16_3.Top = ctrl.Top
                                        triangle16_3.Left = ctrl.Left - 30
                                        triangle16_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this left-of snap. No path in this
                                        ' handler resets it to 0.
                                        gauche = 1
                                    Else
                                        triangle16_3.Top = triangle16_2.Top
                                        triangle16_3.Left = triangle16_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            'etape2

            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    ' The piece now sits to the anchor's left, so a second side
                                    ' neighbour must be exactly 30 pixels further left. Its d edge
                                    ' is the one read, and codes 1 or 4 are accepted.
                                    If triangle16_3.Left - 30 = ctrl2.Left And triangle16_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle16_3.Top = triangle16_2.Top
                                            triangle16_3.Left = triangle16_2.Left
                                            triangle16_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'etape3
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
                                    couleur_triangle()

                                    ' Same downward test as in the first attempt: a placed piece
                                    ' exactly 53 pixels below, with its h edge read into
                                    ' chiffre4h.
                                    If triangle16_3.Top + 53 = ctrl3.Top And triangle16_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "h")
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle16_3.Top = triangle16_2.Top
                                            triangle16_3.Left = triangle16_2.Left
                                            triangle16_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Repeats the overlap guard after the left-of attempt. This guard runs even when the
            ' left-of attempt found nothing.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle16_3.Top = ctrl4.Top And triangle16_3.Left = ctrl4.Left And ctrl4.Name <> "triangle16_3" Then
                                    triangle16_3.Enabled = True
                                    triangle16_3.Top = triangle16_2.Top
                                    triangle16_3.Left = triangle16_2.Left
                                    triangle16_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for a left-of snap pairs the anchor's g digit (chiffre2g) with this piece's
            ' d digit (chiffre1d) in the first row.
            If trg2 = 1 Then
                calc2 = New calculseul
                calc2.Show()
                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = ":"

                End If

                ' The second row pairs the far-left neighbour's d digit (chiffre3d) with this
                ' piece's g digit (chiffre1g).
                If trd2 = 1 Then

                    If operation = 1 Then
                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = ":"

                    End If
                End If
                ' The third row pairs the lower neighbour's h digit with this piece's b digit,
                ' built the same way as in the first attempt.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4h
                        calc2.chiffre6.Text = chiffre1b
                        calc2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If
                        calc2.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If
                        calc2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If
                        calc2.signe3.Text = ":"

                    End If
                End If
                If trd2 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then

                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Reached only when neither side attempt snapped. This attempt places the piece directly
        ' above an anchor and reads the anchor's h edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "h")
                                couleur_triangle()
                                ' Tests whether triangle16_3.Top is within 10 pixels of ctrl.Top -
                                ' 53 and Left within 10 pixels of ctrl.Left. For example, an
                                ' anchor at Top 200 accepts a drop at Top 150, since 150 - 200 +
                                ' 53 = 3.
                                If triangle16_3.Top - ctrl.Top + 53 <= 10 And triangle16_3.Top - ctrl.Top + 53 >= -10 And
                            triangle16_3.Left - ctrl.Left <= 10 And triangle16_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "h")
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snaps to exactly 53 pixels above the anchor, which lines
                                        ' the piece up with the exact-offset tests that follow.
                                        triangle16_3.Top = ctrl.Top - 53
                                        triangle16_3.Left = ctrl.Left
                                        triangle16_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle16_3.Top = triangle16_2.Top
                                        triangle16_3.Left = triangle16_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'etape2

            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    ' A placed piece exactly 30 pixels to the left on the same row
                                    ' contributes its d edge (codes 1 or 4) into chiffre3d.
                                    If triangle16_3.Left - 30 = ctrl2.Left And triangle16_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle16_3.Top = triangle16_2.Top
                                            triangle16_3.Left = triangle16_2.Left
                                            triangle16_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'etape3
            If trg3 = 1 Then

                ' Looks for a placed piece exactly 30 pixels to the right on the same row and
                ' reads its g edge, accepting colour codes 2 or 4.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "g")
                                    couleur_triangle()

                                    If triangle16_3.Left + 30 = ctrl3.Left And triangle16_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "g")
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle16_3.Top = triangle16_2.Top
                                            triangle16_3.Left = triangle16_2.Left
                                            triangle16_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard once more, run after the above-anchor attempt.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle16_3.Top = ctrl4.Top And triangle16_3.Left = ctrl4.Left And ctrl4.Name <> "triangle16_3" Then
                                    triangle16_3.Enabled = True
                                    triangle16_3.Top = triangle16_2.Top
                                    triangle16_3.Left = triangle16_2.Left
                                    triangle16_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for an above-anchor snap pairs the anchor's h digit (chiffre2h) with this
            ' piece's b digit (chiffre1b) in the first row.
            If trg3 = 1 Then
                calc3 = New calculseul
                calc3.Show()

                If operation = 1 Then
                    calc3.chiffre1.Text = chiffre2h
                    calc3.chiffre2.Text = chiffre1b
                    calc3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If
                    calc3.signe1.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If
                    calc3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If
                    calc3.signe1.Text = ":"
                End If
                ' The second row uses chiffre3d and this piece's g digit (chiffre1g). It is filled
                ' only when trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then

                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4h
                        calc3.chiffre6.Text = chiffre1b
                        calc3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If
                        calc3.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If
                        calc3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If
                        calc3.signe3.Text = ":"

                    End If
                End If
                ' Same blanking rules as the other forms: missing rows show "/" and have their
                ' result box disabled. The total box is disabled when both extra rows are missing.
                If trd3 = 0 Then
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then

                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc3.total.Text = "/"
                    calc3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc3.m1.Text = nombrechiffre & " x"
                    calc3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc3.m3.Text = nombrechiffre & " x"
                        calc3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"
                        calc3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Any successful snap adds one to the running placed-piece count shown in the compteur
        ' label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' If no attempt snapped, the piece returns to triangle16_2's position. It stays enabled,
        ' so it can be picked up again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle16_3.Top = triangle16_2.Top
            triangle16_3.Left = triangle16_2.Left
        End If
    End Sub
End Class
