' Lets the player drop the numbered triangle piece triangle24_2 onto a board of placed pieces on
' Panel1. When the piece fits, it builds an arithmetic exercise from the edges that touch. On
' release the handler tries three attachments in order against disabled pieces whose names end in
' _1, _3 or _5: to their right, to their left, then below them. Each later attempt runs only when
' the earlier ones did not attach. Once attached, the piece's other two sides are checked against
' neighbours at exact offsets of 30 and 53 pixels, and a colour mismatch or an overlap sends it
' back to triangle24_1's position. A successful drop opens a calculseul form filled from the
' shared chiffre, operation and nombrechiffre fields and bumps the placed-piece counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over the piece. Placement is judged from the piece's
    ''' current Top and Left, which the dragging code has already moved. Any Exit Sub below skips
    ''' the counter update at the end, and the early ones also skip opening the exercise form.
    ''' </summary>
    Private Sub triangle24_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle24_2.MouseUpEvent
        ' Button 2 is the right button here. It swaps this piece for its sibling triangle24_3 and
        ' returns at once, so no snapping, no exercise and no counter change happen on a right
        ' click.
        If e.button = 2 Then
            triangle24_2.Visible = False
            triangle24_3.Visible = True
            triangle24_3.BringToFront()
            Exit Sub
        End If

        ' Button 1 ends the drag by clearing the shared _mouseDown flag. Any other button value
        ' falls through to the same placement logic without touching the flag.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags record which sides attached during this release. The digit is the
        ' attempt (1 = right of a piece, 2 = left of a piece, 3 = below a piece), and g/d/h name
        ' the main contact, the horizontal neighbour and the vertical neighbour. They must be
        ' zeroed first because they are shared fields that keep the values of the previous
        ' release.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own edge numbers: 6 on its left side, 9 on its right side and 4 on its top
        ' side. Each is paired with the touching edge of a neighbour to form one line of the
        ' exercise.
        chiffre1g = 6
        chiffre1d = 9
        chiffre1h = 4
        ' Attempt 1 looks for the piece being dropped just to the right of a placed piece. The
        ' names triangle1_1 to triangle61_5 with odd suffixes are built one by one and matched
        ' against every control in Panel1 by name.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed on the board. The drop must
                        ' also be above socle1 by at least one triangle height, so releasing the
                        ' piece over the base area never snaps it.
                        If ctrl.Enabled = False And triangle24_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the 8-character "triangle" prefix. For
                            ' example, "triangle12_3" gives "12_3", so couleur1 becomes
                            ' "coul12_3d", naming the right-hand edge of that placed piece.
                            ' couleur_triangle is called with this name, and its result is read
                            ' from couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is ±10 pixels around the spot 30 pixels right of the
                            ' placed piece at the same height. For example, with ctrl at Left 200,
                            ' Top 100, a drop at Left 236, Top 95 gives differences 6 and -5 and
                            ' snaps. A drop at Left 245 gives 15 and does not.
                            If triangle24_2.Top - ctrl.Top <= 10 And triangle24_2.Top - ctrl.Top >= -10 And triangle24_2.Left - (ctrl.Left + 30) <= 10 And triangle24_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colours 1 and 4 are accepted for a right-hand edge in this
                                ' attempt. Attempt 2 accepts 3 or 4 for a left-hand edge, and the
                                ' bottom checks accept 2 or 4, so 4 fits every side.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage reads the edge number named by chiffre. The result
                                    ' comes back in chiffred for a right-hand edge, chiffreg for a
                                    ' left-hand edge or chiffreb for a bottom edge, and it is
                                    ' copied at once because the next chiffrage call overwrites
                                    ' it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps exactly onto the 30-pixel offset. The later
                                    ' neighbour checks depend on this, since they compare
                                    ' positions with "=" rather than a tolerance.
                                    triangle24_2.Top = ctrl.Top
                                    triangle24_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, both for the board
                                    ' scans of other pieces and for the Enabled tests in this
                                    ' handler.
                                    triangle24_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour in the snap window sends the piece back to
                                    ' triangle24_1's spot and abandons the release, with no
                                    ' exercise and no count.
                                    triangle24_2.Top = triangle24_1.Top
                                    triangle24_2.Left = triangle24_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the left side attached, the next pass looks for a second placed piece exactly 30
        ' pixels further right, touching this piece's right edge.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The "g" suffix selects the neighbour's left-hand edge, since
                                ' that edge faces this piece's right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle24_2.Left + 30 = ctrl2.Left And triangle24_2.Top = ctrl2.Top Then
                                    ' When the right-hand neighbour's colour does not fit, the
                                    ' snap is undone. The piece goes back to triangle24_1's
                                    ' position and is re-enabled so it can be dragged again.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle24_2.Top = triangle24_1.Top
                                        triangle24_2.Left = triangle24_1.Left
                                        triangle24_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' The third side is checked against a placed piece exactly 53 pixels higher at the same
        ' Left, and that piece's bottom edge ("b") is paired with this piece's top value 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Exact equality is used, so a neighbour is found only when both
                                ' pieces sit on the snapped grid. One that is off by a pixel is
                                ' ignored rather than rejected.
                                If triangle24_2.Top - 53 = ctrl3.Top And triangle24_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is the only operand field that attempts 1 and
                                        ' 2 share. Attempt 2 reuses it for the same top contact.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle24_2.Top = triangle24_1.Top
                                        triangle24_2.Left = triangle24_1.Left
                                        triangle24_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Pieces whose names end in _2, _4 or _6 are checked for occupying the exact same spot.
        ' Landing on top of one undoes the move, and excluding its own name keeps the piece from
        ' colliding with itself. This scan runs even when nothing attached, in which case it only
        ' applies to a piece left exactly on such a spot.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle24_2.Top = ctrl4.Top And triangle24_2.Left = ctrl4.Left And ctrl4.Name <> "triangle24_2" Then
                                triangle24_2.Enabled = True
                                triangle24_2.Top = triangle24_1.Top
                                triangle24_2.Left = triangle24_1.Left
                                triangle24_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The exercise form opens only when the main contact of attempt 1 succeeded. Its first
        ' line always uses that contact, and lines two and three exist only if the matching
        ' neighbour was found.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation selects the exercise type: 1 add, 2 subtract, 3 multiply, 4 divide. A
            ' value outside 1 to 4 leaves the operands and signs of the lines that were found
            ' unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the answer is never negative.
                ' For example, a neighbour edge of 3 against this piece's 6 shows "6 - 3". With
                ' equal values the Else branch puts this piece's own number first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) yields 1 or 2 with equal chance, so the multiplication's
                ' operand order is shuffled. Randomize reseeds from the clock before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, so the exercise reads as the larger
                ' divided by the smaller. Whether the result is a whole number depends on the edge
                ' values.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' The second line of the exercise pairs the right-hand neighbour's left edge with this
            ' piece's right value of 9.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' The third line pairs the upper neighbour's bottom edge with this piece's top value
            ' of 4.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' A line with no neighbour is shown as slashes. Its answer box is disabled, so the
            ' player is asked only about contacts that exist.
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
            ' With only the main contact there is nothing to add up, so the total box is disabled
            ' as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label present gets the shared nombrechiffre
            ' and " x" in front. The labels of the missing lines stay untouched.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        ' Attempt 2 runs only if attempt 1 did not attach. It looks for the piece dropped just
        ' left of a placed piece, 30 pixels less than the placed piece's Left.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle24_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The placed piece's left-hand edge ("g") is the one that faces
                                ' this piece's right side, and the colour must be 3 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is ±10 pixels around ctrl.Left - 30. For example,
                                ' ctrl at Left 200 accepts drops from Left 160 to 180.
                                If triangle24_2.Top - ctrl.Top <= 10 And triangle24_2.Top - ctrl.Top >= -10 And triangle24_2.Left - (ctrl.Left - 30) <= 10 And triangle24_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle24_2.Top = ctrl.Top
                                        triangle24_2.Left = ctrl.Left - 30
                                        triangle24_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt, marking a placement
                                        ' to the left of a piece. It is never cleared in this
                                        ' handler.
                                        gauche = 1
                                    Else
                                        triangle24_2.Top = triangle24_1.Top
                                        triangle24_2.Left = triangle24_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The horizontal neighbour for attempt 2 is the placed piece 30 pixels further left.
            ' Its right-hand edge ("d") must be coloured 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle24_2.Left - 30 = ctrl2.Left And triangle24_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle24_2.Top = triangle24_1.Top
                                            triangle24_2.Left = triangle24_1.Left
                                            triangle24_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' The top contact here is the same check as in attempt 1: a piece 53 pixels higher
            ' with a bottom edge of colour 2 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle24_2.Top - 53 = ctrl3.Top And triangle24_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle24_2.Top = triangle24_1.Top
                                            triangle24_2.Left = triangle24_1.Left
                                            triangle24_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap guard as after attempt 1. It runs after the neighbour scans
            ' so an attached piece on an occupied spot is still sent back.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle24_2.Top = ctrl4.Top And triangle24_2.Left = ctrl4.Left And ctrl4.Name <> "triangle24_2" Then
                                    triangle24_2.Enabled = True
                                    triangle24_2.Top = triangle24_1.Top
                                    triangle24_2.Left = triangle24_1.Left
                                    triangle24_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The exercise for attempt 2 pairs the main contact with this piece's right value of
            ' 9, because that is the side touching the placed piece.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                ' This block follows the same operation rules as attempt 1: larger first for 2 and
                ' 4, random order for 3.
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If
                ' Line two pairs the left-hand neighbour's right edge with this piece's left value
                ' of 6.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                ' Line three again pairs the upper neighbour's bottom edge with the top value of
                ' 4.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' This greys out the missing lines and, if both are missing, the total, as for
                ' attempt 1.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' The multiplier prefixes follow the same rule as in attempt 1.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Attempt 3 runs only when neither horizontal attempt attached. It looks for the piece
        ' dropped just below a placed piece.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Here "b" selects the placed piece's bottom edge, and colour 2 or 4
                            ' is needed.
                            If ctrl.Enabled = False And triangle24_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target spot is 53 pixels below the placed piece at the same
                                ' Left, with ±10 pixels on both axes. For example, ctrl at Top 100
                                ' accepts Top values 143 to 163.
                                If triangle24_2.Top - ctrl.Top - 53 <= 10 And triangle24_2.Top - ctrl.Top - 53 >= -10 And triangle24_2.Left - ctrl.Left <= 10 And triangle24_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snapping puts the piece exactly 53 pixels lower, the
                                        ' same offset the top-neighbour checks of the other
                                        ' attempts use in reverse.
                                        triangle24_2.Top = ctrl.Top + 53
                                        triangle24_2.Left = ctrl.Left
                                        triangle24_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle24_2.Top = triangle24_1.Top
                                        triangle24_2.Left = triangle24_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a vertical attach, the side neighbours are searched. The piece 30 pixels to
            ' the left supplies its right-hand edge.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact position match is required, so only pieces on the
                                    ' snapped grid count as neighbours.
                                    If triangle24_2.Left - 30 = ctrl2.Left And triangle24_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle24_2.Top = triangle24_1.Top
                                            triangle24_2.Left = triangle24_1.Left
                                            triangle24_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' The piece 30 pixels to the right supplies its left-hand edge, which must be colour 3
            ' or 4. It fills trh3 even though it is a horizontal contact.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle24_2.Left + 30 = ctrl3.Left And triangle24_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle24_2.Top = triangle24_1.Top
                                            triangle24_2.Left = triangle24_1.Left
                                            triangle24_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap guard is the same as for the other attempts.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle24_2.Top = ctrl4.Top And triangle24_2.Left = ctrl4.Left And ctrl4.Name <> "triangle24_2" Then
                                    triangle24_2.Enabled = True
                                    triangle24_2.Top = triangle24_1.Top
                                    triangle24_2.Left = triangle24_1.Left
                                    triangle24_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' For attempt 3 the first line pairs the upper piece's bottom edge with this piece's
            ' top value of 4.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                ' The operand ordering rules by operation are the same as in the other attempts.
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"
                End If
                ' Line two pairs the left-hand neighbour's right edge with this piece's left value
                ' of 6.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                ' Line three pairs the right-hand neighbour's left edge with this piece's right
                ' value of 9.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' Missing lines and the total are greyed out, as in the other attempts.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                ' The multiplier prefixes are added to the lines present, as in the other
                ' attempts.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' If no attempt attached, for example when the drop was near nothing or below the socle
        ' limit, the piece returns to triangle24_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle24_2.Top = triangle24_1.Top
            triangle24_2.Left = triangle24_1.Left
        End If
        ' The counter grows once per successful drop, no matter which attempt attached. It shows
        ' in compteur through implicit number-to-text conversion.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub


End Class
