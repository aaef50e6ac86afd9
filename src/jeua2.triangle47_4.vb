' Handles the release of the mouse over the tile triangle47_4 in Panel1, tries to dock it against
' a tile already placed there, and on success opens a calculseul window with one to three
' arithmetic exercises. Three docking passes run in a fixed order: to the right of a placed tile,
' then to its left, then below it. Each later pass runs only if the earlier ones found nothing. A
' passing docking then checks the other touching edges by exact position. Each touching edge's
' colour code must be allowed, or the tile goes back to triangle47_1's position and the handler
' leaves. Everything flows through form fields shared with couleur_triangle and chiffrage: flags,
' loop counters, candidate names, colour codes and edge numbers.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The handler returns nothing. Its effects are the tile's Top, Left and Enabled, a new
    ''' calculseul window when docking succeeds, the fields chiffre2d to chiffre4g, gauche, and the
    ''' compteur label. Every rejection path leaves through Exit Sub before the window or the
    ''' counter is touched.
    ''' </summary>
    Private Sub triangle47_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle47_4.MouseUpEvent
        ' The right button (2) hides this tile and shows triangle47_5 on top in its place. The
        ' checks below do not run on triangle47_4.
        If e.Button = 2 Then
            triangle47_4.Visible = False
            triangle47_5.Visible = True
            triangle47_5.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. Button codes other than 1 and 2 skip this line but
        ' still run the full docking search below, exactly as a left release does.
        If e.Button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are form fields that keep their values between events. trgN marks that
        ' pass N docked the tile, trdN and trhN mark the second and third neighbour found in that
        ' pass. They must be zeroed first, or a stale 1 from an earlier release would skip a pass
        ' or fill a row of the exercise window.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own numbers for its g, d and h edges, set as constants 3, 2 and 7.
        ' Each one is later paired with the number read from the edge of a neighbour that touches
        ' it, for example chiffre1g with a left-hand neighbour's d edge.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1h = 7
        'on teste les triangles

        a = 1
        ' Walks candidate names triangle1_1 to triangle61_5, with the second index stepping 1, 3,
        ' 5, which gives 183 names. Because the second index is always odd here, triangle47_4
        ' itself is never a candidate in this search.
        Do While a <= 61
            b = 1
            Do While b <= 5
                triangle = "triangle" & a & "_" & b
                ' The lookup compares Name against every control in Panel1 for each candidate
                ' name. The work is therefore the number of candidates times the number of
                ' controls in the panel. A name with no matching control simply produces no
                ' iteration that does anything.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A control counts as a placed tile only when it is disabled, since
                        ' docking disables triangle47_4 further down. Docking is also attempted
                        ' only while the tile's Top is less than socle1.Top minus
                        ' triangle1_1.Height. For example, with socle1.Top 500 and a height of 50,
                        ' the tile's Top must be under 450.
                        If ctrl.Enabled = False And triangle47_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle". So
                            ' "triangle12_3" yields "12_3" and couleur1 becomes "coul12_3d". The
                            ' length 12 exceeds any suffix these names produce, so the whole
                            ' remainder is kept.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is assigned before this call and couleur is tested right
                            ' after it. Both are shared fields, so this order of assignment, call
                            ' and test has to stay as it is.
                            couleur_triangle()

                            ' Accepts the drop when the tile lies within 10 units, in both
                            ' directions, of the spot 30 to the right of the candidate. For a
                            ' candidate at Left 100, Top 200, a drop at Left 135, Top 195 gives
                            ' 135-130=5 and 195-200=-5, so it docks.
                            If triangle47_4.Top - ctrl.Top <= 10 And triangle47_4.Top - ctrl.Top >= -10 And triangle47_4.Left - (ctrl.Left + 30) <= 10 And triangle47_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' The candidate's d edge faces this tile's g edge, and only colour
                                ' codes 2 or 4 are allowed there. Any other code rejects the drop
                                ' at once instead of trying further candidates.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre is built from the same suffix and edge letter as
                                    ' couleur1. chiffred is read right after chiffrage returns and
                                    ' is kept in chiffre2d, the left operand partner of chiffre1g
                                    ' in row 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to the exact offset matters because the neighbour
                                    ' searches below test Left and Top with strict equality, such
                                    ' as Left + 30 and Top - 53. Without this snap, a drop inside
                                    ' the 10-unit tolerance could never meet them.
                                    triangle47_4.Top = ctrl.Top
                                    triangle47_4.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed. It then becomes a
                                    ' valid target for other tiles' searches, and rejection paths
                                    ' after this point set Enabled back to True.
                                    triangle47_4.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A wrong colour sends the tile back to triangle47_1's
                                    ' position. The handler then exits without opening a window or
                                    ' counting a placement.
                                    triangle47_4.Top = triangle47_1.Top
                                    triangle47_4.Left = triangle47_1.Left
                                    Exit Sub

                                End If
                            End If

                        End If
                    End If
                Next
                ' The step of 2 keeps the second index odd (1, 3, 5). The even indices are covered
                ' only by the overlap check further down.
                b = b + 2
            Loop
            a = a + 1
        Loop
        'end_if _ fin du test si triangle1 placé

        If trg1 = 1 Then
            ' Once docked on the right of a tile, this looks for a placed tile exactly 30 to the
            ' right on the same row. Its g edge touches this tile's d edge. For example, with the
            ' tile at Left 130, Top 200, the neighbour must sit at Left 160, Top 200.
            c = 1
            Do While c <= 61
                d = 1
                Do While d <= 5
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The edge letter is g here because the right-hand neighbour
                                ' touches this tile with its left edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()
                                ' Equality rather than a tolerance works because the tile was just
                                ' snapped to whole offsets. It relies on placed tiles also sitting
                                ' on exact 30 and 53 steps.
                                If triangle47_4.Left + 30 = ctrl2.Left And triangle47_4.Top = ctrl2.Top Then
                                    ' Any colour code from 1 to 4 is allowed on a neighbour's g
                                    ' edge. The accepted number goes to chiffre3g, which row 2
                                    ' pairs with chiffre1d.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' The tile was disabled when it snapped, so this rejection
                                        ' also sets Enabled back to True. That way it is not left
                                        ' counting as a placed tile at triangle47_1's position.
                                        triangle47_4.Top = triangle47_1.Top
                                        triangle47_4.Left = triangle47_1.Left
                                        triangle47_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    d = d + 2
                Loop
                c = c + 1
            Loop
        End If


        'end_if _fin du test si triangle de droite posé by Moved

        'on cherche un triangle haut de droite

        If trg1 = 1 Then

            ' Looks for a placed tile exactly 53 above at the same Left, whose b edge touches this
            ' tile's upper edge. For a tile at Top 200, Left 130, the neighbour must be at Top
            ' 147, Left 130. Only codes 1 or 4 pass, and the number is kept in chiffre4b.
            f = 1
            Do While f <= 61
                g = 1
                Do While g <= 5
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()
                                If triangle47_4.Top - 53 = ctrl3.Top And triangle47_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle47_4.Top = triangle47_1.Top
                                        triangle47_4.Left = triangle47_1.Left
                                        triangle47_4.Enabled = True
                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If
                    Next
                    g = g + 2
                Loop
                f = f + 1
            Loop
        End If
        ' Overlap check over the even-indexed names _2, _4 and _6. This list includes triangle47_4
        ' itself, which is why it is excluded by name. Another disabled even tile at exactly the
        ' same Top and Left undoes the drop. The check runs whether or not the first pass docked
        ' the tile.
        h = 1
        Do While h <= 61
            i = 2
            Do While i <= 6
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle47_4.Top = ctrl4.Top And triangle47_4.Left = ctrl4.Left And ctrl4.Name <> "triangle47_4" Then
                                triangle47_4.Enabled = True
                                triangle47_4.Top = triangle47_1.Top
                                triangle47_4.Left = triangle47_1.Left
                                triangle47_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
                i = i + 2
            Loop

            h = h + 1
        Loop
        ' The exercise window is built only when the first pass docked the tile. Row 1 always
        ' holds the docking pair, and rows 2 and 3 hold the right and upper neighbours when they
        ' were found.
        If trg1 = 1 Then


            ' calculseul is opened with Show, so this handler keeps running and fills the window's
            ' controls after it is already visible.
            Dim calcultriangle As New calculseul
            calcultriangle.Show()


            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x", 4 is ":". Rows 2 and 3 below
            ' repeat the same four-way choice with their own pair of numbers.
            If operation = 1 Then
                calcultriangle.chiffre1.Text = chiffre2d
                calcultriangle.chiffre2.Text = chiffre1g
                calcultriangle.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction, the value that compares greater is written first. With
                ' chiffre2d 5 and chiffre1g 3 the row reads 5 - 3, and with chiffre2d 2 it reads 3
                ' - 2. Equal values take the Else branch, which gives the same text either way.
                If chiffre2d > chiffre1g Then
                    calcultriangle.chiffre1.Text = chiffre2d
                    calcultriangle.chiffre2.Text = chiffre1g
                Else
                    calcultriangle.chiffre1.Text = chiffre1g
                    calcultriangle.chiffre2.Text = chiffre2d
                End If
                calcultriangle.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. The order of the two factors is therefore random. Randomize reseeds from
                ' the timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcultriangle.chiffre1.Text = chiffre2d
                    calcultriangle.chiffre2.Text = chiffre1g
                Else
                    calcultriangle.chiffre1.Text = chiffre1g
                    calcultriangle.chiffre2.Text = chiffre2d

                End If
                calcultriangle.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the greater value first. For example, 6 and 3 become 6 : 3
                ' whichever edge holds the 6.
                If chiffre2d > chiffre1g Then
                    calcultriangle.chiffre1.Text = chiffre2d
                    calcultriangle.chiffre2.Text = chiffre1g

                Else
                    calcultriangle.chiffre1.Text = chiffre1g
                    calcultriangle.chiffre2.Text = chiffre2d

                End If
                calcultriangle.signe1.Text = ":"

            End If


            ' Row 2 is filled only when the right-hand neighbour was accepted. It pairs that
            ' neighbour's g number, chiffre3g, with this tile's chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcultriangle.chiffre3.Text = chiffre3g
                    calcultriangle.chiffre4.Text = chiffre1d
                    calcultriangle.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcultriangle.chiffre3.Text = chiffre3g
                        calcultriangle.chiffre4.Text = chiffre1d
                    Else
                        calcultriangle.chiffre3.Text = chiffre1d
                        calcultriangle.chiffre4.Text = chiffre3g
                    End If
                    calcultriangle.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcultriangle.chiffre3.Text = chiffre3g
                        calcultriangle.chiffre4.Text = chiffre1d
                    Else
                        calcultriangle.chiffre3.Text = chiffre1d
                        calcultriangle.chiffre4.Text = chiffre3g

                    End If
                    calcultriangle.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcultriangle.chiffre3.Text = chiffre3g
                        calcultriangle.chiffre4.Text = chiffre1d

                    Else
                        calcultriangle.chiffre3.Text = chiffre1d
                        calcultriangle.chiffre4.Text = chiffre3g

                    End If
                    calcultriangle.signe2.Text = ":"

                End If

            End If
            ' Row 3 pairs the upper neighbour's b number, chiffre4b, with chiffre1h, using the
            ' same ordering rules as rows 1 and 2.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcultriangle.chiffre5.Text = chiffre4b
                    calcultriangle.chiffre6.Text = chiffre1h
                    calcultriangle.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcultriangle.chiffre5.Text = chiffre4b
                        calcultriangle.chiffre6.Text = chiffre1h
                    Else
                        calcultriangle.chiffre5.Text = chiffre1h
                        calcultriangle.chiffre6.Text = chiffre4b
                    End If
                    calcultriangle.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcultriangle.chiffre5.Text = chiffre4b
                        calcultriangle.chiffre6.Text = chiffre1h
                    Else
                        calcultriangle.chiffre5.Text = chiffre1h
                        calcultriangle.chiffre6.Text = chiffre4b

                    End If
                    calcultriangle.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcultriangle.chiffre5.Text = chiffre4b
                        calcultriangle.chiffre6.Text = chiffre1h

                    Else
                        calcultriangle.chiffre5.Text = chiffre1h
                        calcultriangle.chiffre6.Text = chiffre4b

                    End If
                    calcultriangle.signe3.Text = ":"

                End If
            End If

            ' Rows with no neighbour get "/" in both numbers and in their result box, and the
            ' result box is disabled so no answer can be typed there.
            If trd1 = 0 Then
                calcultriangle.chiffre3.Text = "/"
                calcultriangle.chiffre4.Text = "/"
                calcultriangle.resultat2.Text = "/"
                calcultriangle.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                calcultriangle.chiffre5.Text = "/"
                calcultriangle.chiffre6.Text = "/"
                calcultriangle.resultat3.Text = "/"
                calcultriangle.resultat3.Enabled = False

            End If
            ' The total box is disabled only when both extra rows are missing, that is when the
            ' window holds the single docking exercise.
            If trd1 = 0 And trh1 = 0 Then
                calcultriangle.total.Text = "/"
                calcultriangle.total.Enabled = False

            End If


            ' When chiffremultiple is 1, each filled row's m labels get nombrechiffre followed by
            ' " x". For example, nombrechiffre 10 gives "10 x". The labels of rows marked "/" stay
            ' untouched.
            If chiffremultiple = 1 Then
                calcultriangle.m1.Text = nombrechiffre & " x"
                calcultriangle.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcultriangle.m3.Text = nombrechiffre & " x"
                    calcultriangle.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcultriangle.m5.Text = nombrechiffre & " x"
                    calcultriangle.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        If trg1 = 0 Then
            ' Second pass, run only when the tile did not dock on the right of anything. It tries
            ' the spot 30 to the left of a placed tile. For a candidate at Left 100 the target
            ' Left is 70, so drops between 60 and 80 are accepted, with Top within 10 of the
            ' candidate's.
            a = 1
            Do While a <= 61
                b = 1
                Do While b <= 5
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle47_4.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the candidate's g edge faces this tile's d edge. Any code
                                ' from 1 to 4 is allowed, and the number is kept in chiffre2g for
                                ' row 1 with chiffre1d.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                If triangle47_4.Top - ctrl.Top <= 10 And triangle47_4.Top - ctrl.Top >= -10 And triangle47_4.Left - (ctrl.Left - 30) <= 10 And triangle47_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle47_4.Top = ctrl.Top
                                        triangle47_4.Left = ctrl.Left - 30
                                        triangle47_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not reset
                                        ' anywhere in this handler. A value of 1 can therefore
                                        ' remain from an earlier successful left docking.
                                        gauche = 1
                                    Else
                                        triangle47_4.Top = triangle47_1.Top
                                        triangle47_4.Left = triangle47_1.Left
                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If
                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop
            If trg2 = 1 Then
                ' With the tile now on the left of its target, this looks for a placed tile
                ' exactly 30 further left on the same row. Its d edge must carry code 2 or 4, and
                ' its number goes to chiffre3d to pair with chiffre1g in row 2.
                c = 1
                Do While c <= 61
                    d = 1
                    Do While d <= 5
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    If triangle47_4.Left - 30 = ctrl2.Left And triangle47_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle47_4.Top = triangle47_1.Top
                                            triangle47_4.Left = triangle47_1.Left
                                            triangle47_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If
            If trg2 = 1 Then
                ' The upper-neighbour test is the same as in the first pass. It writes the same
                ' shared chiffre4b and sets trh2.
                f = 1
                Do While f <= 61
                    g = 1
                    Do While g <= 5
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()
                                    If triangle47_4.Top - 53 = ctrl3.Top And triangle47_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle47_4.Top = triangle47_1.Top
                                            triangle47_4.Left = triangle47_1.Left
                                            triangle47_4.Enabled = True
                                            Exit Sub


                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If
            ' Same even-index overlap check, repeated after the second pass so that a left docking
            ' onto an occupied spot is also undone.
            h = 1
            Do While h <= 61
                i = 2
                Do While i <= 6
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_4.Top = ctrl4.Top And triangle47_4.Left = ctrl4.Left And ctrl4.Name <> "triangle47_4" Then
                                    triangle47_4.Enabled = True
                                    triangle47_4.Top = triangle47_1.Top
                                    triangle47_4.Left = triangle47_1.Left
                                    triangle47_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop

                h = h + 1
            Loop
            If trg2 = 1 Then


                ' Window for the second pass. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs
                ' chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h.
                Dim calcultriangle As New calculseul
                calcultriangle.Show()

                If operation = 1 Then
                    calcultriangle.chiffre1.Text = chiffre2g
                    calcultriangle.chiffre2.Text = chiffre1d
                    calcultriangle.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcultriangle.chiffre1.Text = chiffre2g
                        calcultriangle.chiffre2.Text = chiffre1d
                    Else
                        calcultriangle.chiffre1.Text = chiffre1d
                        calcultriangle.chiffre2.Text = chiffre2g
                    End If
                    calcultriangle.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcultriangle.chiffre1.Text = chiffre2g
                        calcultriangle.chiffre2.Text = chiffre1d
                    Else
                        calcultriangle.chiffre1.Text = chiffre1d
                        calcultriangle.chiffre2.Text = chiffre2g

                    End If
                    calcultriangle.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcultriangle.chiffre1.Text = chiffre2g
                        calcultriangle.chiffre2.Text = chiffre1d

                    Else
                        calcultriangle.chiffre1.Text = chiffre1d
                        calcultriangle.chiffre2.Text = chiffre2g

                    End If
                    calcultriangle.signe1.Text = ":"

                End If


                If trd2 = 1 Then
                    If operation = 1 Then
                        calcultriangle.chiffre3.Text = chiffre3d
                        calcultriangle.chiffre4.Text = chiffre1g
                        calcultriangle.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcultriangle.chiffre3.Text = chiffre3d
                            calcultriangle.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle.chiffre3.Text = chiffre1g
                            calcultriangle.chiffre4.Text = chiffre3d
                        End If
                        calcultriangle.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcultriangle.chiffre3.Text = chiffre3d
                            calcultriangle.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle.chiffre3.Text = chiffre1g
                            calcultriangle.chiffre4.Text = chiffre3d

                        End If
                        calcultriangle.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcultriangle.chiffre3.Text = chiffre3d
                            calcultriangle.chiffre4.Text = chiffre1g

                        Else
                            calcultriangle.chiffre3.Text = chiffre1g
                            calcultriangle.chiffre4.Text = chiffre3d

                        End If
                        calcultriangle.signe2.Text = ":"

                    End If

                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcultriangle.chiffre5.Text = chiffre4b
                        calcultriangle.chiffre6.Text = chiffre1h
                        calcultriangle.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcultriangle.chiffre5.Text = chiffre4b
                            calcultriangle.chiffre6.Text = chiffre1h
                        Else
                            calcultriangle.chiffre5.Text = chiffre1h
                            calcultriangle.chiffre6.Text = chiffre4b
                        End If
                        calcultriangle.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcultriangle.chiffre5.Text = chiffre4b
                            calcultriangle.chiffre6.Text = chiffre1h
                        Else
                            calcultriangle.chiffre5.Text = chiffre1h
                            calcultriangle.chiffre6.Text = chiffre4b

                        End If
                        calcultriangle.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcultriangle.chiffre5.Text = chiffre4b
                            calcultriangle.chiffre6.Text = chiffre1h

                        Else
                            calcultriangle.chiffre5.Text = chiffre1h
                            calcultriangle.chiffre6.Text = chiffre4b

                        End If
                        calcultriangle.signe3.Text = ":"

                    End If
                End If

                If trd2 = 0 Then
                    calcultriangle.chiffre3.Text = "/"
                    calcultriangle.chiffre4.Text = "/"
                    calcultriangle.resultat2.Text = "/"
                    calcultriangle.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calcultriangle.chiffre5.Text = "/"
                    calcultriangle.chiffre6.Text = "/"
                    calcultriangle.resultat3.Text = "/"
                    calcultriangle.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcultriangle.total.Text = "/"
                    calcultriangle.total.Enabled = False

                End If


                If chiffremultiple = 1 Then
                    calcultriangle.m1.Text = nombrechiffre & " x"
                    calcultriangle.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcultriangle.m3.Text = nombrechiffre & " x"
                        calcultriangle.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcultriangle.m5.Text = nombrechiffre & " x"
                        calcultriangle.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If

        If trg1 = 0 And trg2 = 0 Then
            ' Third pass, tried only when neither side docking happened. It places the tile under
            ' a placed tile, at Top + 53 with the same Left. For a candidate at Top 147, Left 100,
            ' drops with Top 190 to 210 and Left 90 to 110 snap to Top 200, Left 100.
            a = 1
            Do While a <= 61
                b = 1
                Do While b <= 5
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle47_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The candidate's b edge faces this tile's upper edge and must
                                ' carry code 1 or 4. Its number is stored in chiffre2b and paired
                                ' with chiffre1h.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                If triangle47_4.Top - ctrl.Top - 53 <= 10 And triangle47_4.Top - ctrl.Top - 53 >= -10 And triangle47_4.Left - ctrl.Left <= 10 And triangle47_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb


                                        triangle47_4.Top = ctrl.Top + 53
                                        triangle47_4.Left = ctrl.Left
                                        triangle47_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle47_4.Top = triangle47_1.Top
                                        triangle47_4.Left = triangle47_1.Left
                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If
                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop
            If trg3 = 1 Then
                ' Below a tile, the left-hand neighbour sits exactly 30 to the left on the same
                ' row. Its d edge must be 2 or 4, and its number, chiffre3d, pairs with chiffre1g.
                c = 1
                Do While c <= 61
                    d = 1
                    Do While d <= 5
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    If triangle47_4.Left - 30 = ctrl2.Left And triangle47_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle47_4.Top = triangle47_1.Top
                                            triangle47_4.Left = triangle47_1.Left
                                            triangle47_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If
            If trg3 = 1 Then
                ' In this pass the third neighbour searched for is the one 30 to the right, not
                ' one above. trh3 and chiffre4g therefore describe that right-hand neighbour,
                ' whose g edge accepts any code from 1 to 4.
                f = 1
                Do While f <= 61
                    g = 1
                    Do While g <= 5
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()
                                    If triangle47_4.Left + 30 = ctrl3.Left And triangle47_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle47_4.Top = triangle47_1.Top
                                            triangle47_4.Left = triangle47_1.Left
                                            triangle47_4.Enabled = True
                                            Exit Sub


                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If

            ' Same even-index overlap check, applied after the third pass.
            h = 1
            Do While h <= 61
                i = 2
                Do While i <= 6
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_4.Top = ctrl4.Top And triangle47_4.Left = ctrl4.Left And ctrl4.Name <> "triangle47_4" Then
                                    triangle47_4.Enabled = True
                                    triangle47_4.Top = triangle47_1.Top
                                    triangle47_4.Left = triangle47_1.Left
                                    triangle47_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop

                h = h + 1
            Loop
            If trg3 = 1 Then


                ' Window for the third pass. Row 1 pairs chiffre2b with chiffre1h, row 2 pairs
                ' chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
                Dim calcultriangle As New calculseul
                calcultriangle.Show()


                If operation = 1 Then
                    calcultriangle.chiffre1.Text = chiffre2b
                    calcultriangle.chiffre2.Text = chiffre1h
                    calcultriangle.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcultriangle.chiffre1.Text = chiffre2b
                        calcultriangle.chiffre2.Text = chiffre1h
                    Else
                        calcultriangle.chiffre1.Text = chiffre1h
                        calcultriangle.chiffre2.Text = chiffre2b
                    End If
                    calcultriangle.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcultriangle.chiffre1.Text = chiffre2b
                        calcultriangle.chiffre2.Text = chiffre1h
                    Else
                        calcultriangle.chiffre1.Text = chiffre1h
                        calcultriangle.chiffre2.Text = chiffre2b

                    End If
                    calcultriangle.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcultriangle.chiffre1.Text = chiffre2b
                        calcultriangle.chiffre2.Text = chiffre1h

                    Else
                        calcultriangle.chiffre1.Text = chiffre1h
                        calcultriangle.chiffre2.Text = chiffre2b

                    End If
                    calcultriangle.signe1.Text = ":"

                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        calcultriangle.chiffre3.Text = chiffre3d
                        calcultriangle.chiffre4.Text = chiffre1g
                        calcultriangle.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcultriangle.chiffre3.Text = chiffre3d
                            calcultriangle.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle.chiffre3.Text = chiffre1g
                            calcultriangle.chiffre4.Text = chiffre3d
                        End If
                        calcultriangle.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcultriangle.chiffre3.Text = chiffre3d
                            calcultriangle.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle.chiffre3.Text = chiffre1g
                            calcultriangle.chiffre4.Text = chiffre3d

                        End If
                        calcultriangle.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcultriangle.chiffre3.Text = chiffre3d
                            calcultriangle.chiffre4.Text = chiffre1g

                        Else
                            calcultriangle.chiffre3.Text = chiffre1g
                            calcultriangle.chiffre4.Text = chiffre3d

                        End If
                        calcultriangle.signe2.Text = ":"

                    End If

                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcultriangle.chiffre5.Text = chiffre4g
                        calcultriangle.chiffre6.Text = chiffre1d
                        calcultriangle.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcultriangle.chiffre5.Text = chiffre4g
                            calcultriangle.chiffre6.Text = chiffre1d
                        Else
                            calcultriangle.chiffre5.Text = chiffre1d
                            calcultriangle.chiffre6.Text = chiffre4g
                        End If
                        calcultriangle.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcultriangle.chiffre5.Text = chiffre4g
                            calcultriangle.chiffre6.Text = chiffre1d
                        Else
                            calcultriangle.chiffre5.Text = chiffre1d
                            calcultriangle.chiffre6.Text = chiffre4g

                        End If
                        calcultriangle.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcultriangle.chiffre5.Text = chiffre4g
                            calcultriangle.chiffre6.Text = chiffre1d

                        Else
                            calcultriangle.chiffre5.Text = chiffre1d
                            calcultriangle.chiffre6.Text = chiffre4g

                        End If
                        calcultriangle.signe3.Text = ":"

                    End If
                End If

                If trd3 = 0 Then
                    calcultriangle.chiffre3.Text = "/"
                    calcultriangle.chiffre4.Text = "/"
                    calcultriangle.resultat2.Text = "/"
                    calcultriangle.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    calcultriangle.chiffre5.Text = "/"
                    calcultriangle.chiffre6.Text = "/"
                    calcultriangle.resultat3.Text = "/"
                    calcultriangle.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcultriangle.total.Text = "/"
                    calcultriangle.total.Enabled = False

                End If


                If chiffremultiple = 1 Then
                    calcultriangle.m1.Text = nombrechiffre & " x"
                    calcultriangle.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcultriangle.m3.Text = nombrechiffre & " x"
                        calcultriangle.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcultriangle.m5.Text = nombrechiffre & " x"
                        calcultriangle.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If

        ' Reached without an early exit only when no pass found a candidate in range. The tile
        ' then returns to triangle47_1's position, and its Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle47_4.Top = triangle47_1.Top
            triangle47_4.Left = triangle47_1.Left
        End If
        ' At most one pass can succeed, so the counter rises by exactly 1 per accepted drop. The
        ' new value is written to the compteur label as text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
