' Handles the mouse release over the draggable tile triangle53_1 on Panel1. It tries to snap the
' tile next to a tile already placed, which the code marks by Enabled = False, checks the colours
' of the sides that touch, and opens a calculseul form with one arithmetic row for each touching
' side. Three anchor strategies run in a fixed order: right of a tile, then left of a tile, then
' above a tile. Each one runs only if the ones before it set no flag, so at most one of trg1, trg2
' and trg3 ends up as 1. In every step couleur is read right after couleur_triangle() runs with
' couleur1 set, and chiffred, chiffreg or chiffreh right after chiffrage() runs with chiffre set,
' so each pair must stay in that order. A failed colour check or an overlap puts the tile back at
' triangle53_2's position and stops; a successful snap increments compteurtriangle.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' None of the flags and values this handler writes (trg1 to trh3, the chiffre fields, couleur,
    ''' mul, gauche) is declared here, so each keeps the value from the last drop until it is
    ''' overwritten.
    ''' </summary>
    Private Sub triangle53_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle53_1.MouseUpEvent
        ' The right button (2) hides this tile and shows triangle53_2 in front of it. The placement
        ' checks below do not run for triangle53_1.
        If e.button = 2 Then
            triangle53_1.Visible = False
            triangle53_2.Visible = True
            triangle53_2.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only a left release clears _mouseDown. A middle or other button falls through with
            ' _mouseDown unchanged and still runs every placement check below.
            _mouseDown = False
        End If

        ' All nine flags are reset on every drop so that neighbours found on an earlier drop
        ' cannot carry into this one. trg1, trg2 and trg3 record which anchor strategy snapped the
        ' tile, and the trd and trh flags record the extra neighbours found under that strategy.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0

        ' These are the tile's own side values: 1 on the g side, 1 on the d side and 4 on the b
        ' side. Each is paired in the calculseul rows with the value of the neighbour side it
        ' touches, for example chiffre2d with chiffre1g when the tile sits right of its anchor.
        chiffre1g = 1 : chiffre1d = 1 : chiffre1b = 4
        '''' Placement triangle ligne A gauche

        For a = 1 To 61 'le A est une colonne de triangles
            '''' placement par a b
            For b = 2 To 6 Step 2

                ' Names are built for columns 1 to 61 and only the even suffixes 2, 4 and 6, so
                ' only even-suffixed tiles can act as an anchor. Each name is then matched by a
                ' full walk of Panel1.Controls, which is 183 walks for one pass.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The anchor must also be higher than socle1.Top minus triangle1_1.Height.
                        ' For example, with socle1.Top 500 and a height of 53, only tiles whose
                        ' Top is under 447 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" becomes "coul12_4d". The d entry is the anchor side
                            ' that is later paired with the tile's g value.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The test uses a 10-pixel window on each axis around the slot 30
                            ' pixels right of the anchor. With the anchor at Left 200 and Top 100,
                            ' a drop at Left 236 and Top 104 passes, because 236 - 230 = 6 and 104
                            ' - 100 = 4.
                            If triangle53_1.Top - (ctrl.Top) <= 10 And triangle53_1.Top - (ctrl.Top) >= -10 And triangle53_1.Left - (ctrl.Left + 30) <= 10 And triangle53_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colours 1 to 4 are accepted on this side; any other couleur
                                ' value rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffred was produced by chiffrage() from the anchor's d
                                    ' entry just set in chiffre, so chiffre2d holds the
                                    ' anchor-side operand for row A.
                                    chiffre2d = chiffred
                                    ' The tile is snapped exactly onto the slot and disabled, so
                                    ' later scans that look for Enabled = False count it as
                                    ' placed. The loops keep running after this, and any later
                                    ' anchor is tested against the new snapped position.
                                    triangle53_1.Top = ctrl.Top
                                    triangle53_1.Left = ctrl.Left + 30
                                    triangle53_1.Enabled = False
                                    trg1 = 1

                                Else

                                    ' A wrong colour puts the tile back at triangle53_2's position
                                    ' and ends the handler, so no form opens and the counter does
                                    ' not change.
                                    triangle53_1.Top = triangle53_2.Top
                                    triangle53_1.Left = triangle53_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If


                    End If

                Next

            Next
        Next
        '''' Placement triangle ligne A droite

        If trg1 = 1 Then
            ' This runs only after a right-of-anchor snap. Exact equality is used here instead of
            ' the window, because the tile now sits on exact anchor-relative coordinates. Only a
            ' placed tile exactly 30 pixels to its right, on the same Top, can match.
            For c = 1 To 61 'le A est une colonne de triangles
                '''' placement par a b
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The candidate's g entry is read here. It faces the tile's d
                                ' side, so its value chiffre3g is later paired with chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle53_1.Left + 30 = ctrl2.Left And triangle53_1.Top = ctrl2.Top Then
                                    ' Only colours 3 and 4 pass on this side, a narrower set than
                                    ' the anchor's 1 to 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        ' Rejecting a neighbour undoes the whole placement. The
                                        ' position is reset and Enabled goes back to True, so
                                        ' scans for disabled tiles no longer count triangle53_1 as
                                        ' placed. Exit Sub skips the form and the counter.
                                        triangle53_1.Top = triangle53_2.Top
                                        triangle53_1.Left = triangle53_2.Left
                                        triangle53_1.Enabled = True
                                        Exit Sub

                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '''' Placement triangle X ligne h

        If trg1 = 1 Then
            ' This looks for a placed tile exactly 53 pixels below with the same Left. Its h entry
            ' must be colour 1 or 4, and its value goes to chiffre4h, which is paired later with
            ' the tile's b value chiffre1b.
            For f = 1 To 61 'le A est une colonne de triangles
                '''' placement par a b
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle53_1.Top + 53 = ctrl3.Top And triangle53_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else

                                        triangle53_1.Top = triangle53_2.Top
                                        triangle53_1.Left = triangle53_2.Left
                                        triangle53_1.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '''' si aucun triangle à coté

        For h = 1 To 61 'le A est une colonne de triangles
            '''' placement par a b
            For i = 1 To 5 Step 2

                ' This overlap scan covers the odd suffixes 1, 3 and 5. Any disabled tile at
                ' exactly the same Top and Left sends triangle53_1 back. The name test skips
                ' triangle53_1 itself, which is in this list (h = 53, i = 1) and, once snapped, is
                ' disabled at that very spot.
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle53_1.Top = ctrl4.Top And triangle53_1.Left = ctrl4.Left And ctrl4.Name <> "triangle53_1" Then

                                triangle53_1.Enabled = True
                                triangle53_1.Top = triangle53_2.Top
                                triangle53_1.Left = triangle53_2.Left
                                triangle53_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' The first form is built only for a right-of-anchor placement. Show() runs before the
        ' labels are filled, so the fields are written on a form that is already visible.
        If trg1 = 1 Then

            ''''Calcul du A
            Dim opg As New calculseul
            opg.Show()
            ' operation picks the sign. With 1, the anchor value comes first, then the tile value.
            ' With 2 and 4, the larger value comes first, so subtraction and division start from
            ' the bigger number. With 3, the order is random. Any other value leaves chiffre1,
            ' chiffre2 and signe1 as the form set them.
            If operation = 1 Then
                opg.chiffre1.Text = chiffre2d
                opg.chiffre2.Text = chiffre1g
                opg.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: chiffre2d 3 and chiffre1g 1 give "3 - 1". With equal values the Else
                ' branch puts chiffre1g first, which shows the same two numbers.
                If chiffre2d > chiffre1g Then
                    opg.chiffre1.Text = chiffre2d
                    opg.chiffre2.Text = chiffre1g
                Else
                    opg.chiffre1.Text = chiffre1g
                    opg.chiffre2.Text = chiffre2d
                End If
                opg.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' (2 - 1 + 1) * Rnd() + 1 lies in [1, 3) and Int truncates it, so mul is 1 or 2,
                ' each about half the time. Randomize with no argument reseeds from the system
                ' timer before each draw.
                mul = Int((2 - 1 + 1) * Rnd() + 1)
                If mul = 1 Then
                    opg.chiffre1.Text = chiffre2d
                    opg.chiffre2.Text = chiffre1g
                Else
                    opg.chiffre1.Text = chiffre1g
                    opg.chiffre2.Text = chiffre2d
                End If
                opg.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    opg.chiffre1.Text = chiffre2d
                    opg.chiffre2.Text = chiffre1g
                Else
                    opg.chiffre1.Text = chiffre1g
                    opg.chiffre2.Text = chiffre2d
                End If
                opg.signe1.Text = ":"
            End If

            ''''Calcul du B

            If trd1 = 1 Then
                ' Row B is filled only when the right neighbour was found. It pairs that
                ' neighbour's chiffre3g with the tile's chiffre1d, ordered by operation the same
                ' way as row A.
                If operation = 1 Then
                    opg.chiffre3.Text = chiffre3g
                    opg.chiffre4.Text = chiffre1d
                    opg.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        opg.chiffre3.Text = chiffre3g
                        opg.chiffre4.Text = chiffre1d
                    Else
                        opg.chiffre3.Text = chiffre1d
                        opg.chiffre4.Text = chiffre3g
                    End If
                    opg.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        opg.chiffre3.Text = chiffre3g
                        opg.chiffre4.Text = chiffre1d
                    Else
                        opg.chiffre3.Text = chiffre1d
                        opg.chiffre4.Text = chiffre3g
                    End If
                    opg.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        opg.chiffre3.Text = chiffre3g
                        opg.chiffre4.Text = chiffre1d
                    Else
                        opg.chiffre3.Text = chiffre1d
                        opg.chiffre4.Text = chiffre3g
                    End If
                    opg.signe2.Text = ":"
                End If
            End If

            ''''Calcul du c
            If trh1 = 1 Then
                ' Row C pairs the lower neighbour's chiffre4h with the tile's chiffre1b, which is
                ' 4. For example, operation 2 with chiffre4h 2 gives "4 - 2", because the larger
                ' value goes first.
                If operation = 1 Then
                    opg.chiffre5.Text = chiffre4h
                    opg.chiffre6.Text = chiffre1b
                    opg.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        opg.chiffre5.Text = chiffre4h
                        opg.chiffre6.Text = chiffre1b
                    Else
                        opg.chiffre5.Text = chiffre1b
                        opg.chiffre6.Text = chiffre4h
                    End If
                    opg.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        opg.chiffre5.Text = chiffre4h
                        opg.chiffre6.Text = chiffre1b
                    Else
                        opg.chiffre5.Text = chiffre1b
                        opg.chiffre6.Text = chiffre4h
                    End If
                    opg.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        opg.chiffre5.Text = chiffre4h
                        opg.chiffre6.Text = chiffre1b
                    Else
                        opg.chiffre5.Text = chiffre1b
                        opg.chiffre6.Text = chiffre4h
                    End If
                    opg.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in its operands and result, and its result box is
            ' disabled so it takes no input.
            If trd1 = 0 Then

                opg.chiffre3.Text = "/"
                opg.chiffre4.Text = "/"
                opg.resultat2.Text = "/"
                opg.resultat2.Enabled = False

            End If
            If trh1 = 0 Then

                opg.chiffre5.Text = "/"
                opg.chiffre6.Text = "/"
                opg.resultat3.Text = "/"
                opg.resultat3.Enabled = False

            End If
            ' The total is disabled only when both extra rows are missing, which leaves row A as
            ' the only operation shown.
            If trd1 = 0 And trh1 = 0 Then

                opg.total.Text = "/"
                opg.total.Enabled = False

            End If


            ' When chiffremultiple is 1, each shown operand gets a prefix such as "3 x" for
            ' nombrechiffre 3. Rows B and C get the prefix only if their neighbour exists,
            ' matching the rows left filled above.
            If chiffremultiple = 1 Then
                opg.m1.Text = nombrechiffre & " x"
                opg.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    opg.m3.Text = nombrechiffre & " x"
                    opg.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    opg.m5.Text = nombrechiffre & " x"
                    opg.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If



        'placement triangle ligne g à gauche ciffre1g
        If trg1 = 0 Then
            ' Second strategy, tried only when no right-of-anchor snap happened. The slot is 30
            ' pixels left of an even-suffixed placed tile, with the same 10-pixel window and the
            ' same socle1 height limit.
            For a = 1 To 61 'le A est une colonne de triangles
                '''' placement par a b
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's g entry is read because the tile now sits on its
                                ' left. Only colours 3 or 4 pass, and the value becomes chiffre2g,
                                ' paired later with chiffre1d.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 200 targets Left 170, and a drop at
                                ' Left 164 passes because 164 - 170 = -6.
                                If triangle53_1.Top - (ctrl.Top) <= 10 And triangle53_1.Top - (ctrl.Top) >= -10 And triangle53_1.Left - (ctrl.Left - 30) <= 10 And triangle53_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle53_1.Top = ctrl.Top
                                        triangle53_1.Left = ctrl.Left - 30
                                        triangle53_1.Enabled = False
                                        ' trg2 marks this strategy. gauche is also set to 1; it is
                                        ' a value declared outside this method.
                                        trg2 = 1
                                        gauche = 1

                                    Else

                                        triangle53_1.Top = triangle53_2.Top
                                        triangle53_1.Left = triangle53_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If

                    Next

                Next
            Next

            'placement triangle ligne g à droite chiffre3g
            If trg2 = 1 Then
                ' With the tile now 30 pixels left of its anchor, this looks for another placed
                ' tile exactly 30 pixels further left. That tile's d entry, colours 1 to 4, goes
                ' to chiffre3d and is paired with the tile's g value chiffre1g.
                For c = 1 To 61 'le A est une colonne de triangles
                    '''' placement par a b
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle53_1.Left - 30 = ctrl2.Left And triangle53_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else

                                            triangle53_1.Top = triangle53_2.Top
                                            triangle53_1.Left = triangle53_2.Left
                                            triangle53_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '''' Placement triangle ligne h au centre
            If trg2 = 1 Then
                ' This is the same under-the-tile check as in the first strategy, storing into
                ' chiffre4h and setting trh2.
                For f = 1 To 61 'le A est une colonne de triangles
                    '''' placement par a b
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle53_1.Top + 53 = ctrl3.Top And triangle53_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else

                                            triangle53_1.Top = triangle53_2.Top
                                            triangle53_1.Left = triangle53_2.Left
                                            triangle53_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '''si aucun triangle à coté

            For h = 1 To 61 'le A est une colonne de triangles
                '''' placement par a b
                For i = 1 To 5 Step 2

                    ' The overlap check is repeated because this strategy moved the tile to a new
                    ' spot. Any disabled tile already there undoes the placement.
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_1.Top = ctrl4.Top And triangle53_1.Left = ctrl4.Left And ctrl4.Name <> "triangle53_1" Then
                                    triangle53_1.Enabled = True
                                    triangle53_1.Top = triangle53_2.Top
                                    triangle53_1.Left = triangle53_2.Left
                                    triangle53_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Second form: row A pairs the anchor's chiffre2g with chiffre1d, row B the left
            ' neighbour's chiffre3d with chiffre1g, and row C chiffre4h with chiffre1b, each
            ' ordered by operation as in the first form.
            If trg2 = 1 Then
                ''''Calcul du A
                Dim opgg As New calculseul
                opgg.Show()
                If operation = 1 Then
                    opgg.chiffre1.Text = chiffre2g
                    opgg.chiffre2.Text = chiffre1d
                    opgg.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        opgg.chiffre1.Text = chiffre2g
                        opgg.chiffre2.Text = chiffre1d
                    Else
                        opgg.chiffre1.Text = chiffre1d
                        opgg.chiffre2.Text = chiffre2g
                    End If
                    opgg.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' mul is again 1 or 2 and decides only the order of the two factors, not their
                    ' values.
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        opgg.chiffre1.Text = chiffre2g
                        opgg.chiffre2.Text = chiffre1d
                    Else
                        opgg.chiffre1.Text = chiffre1d
                        opgg.chiffre2.Text = chiffre2g
                    End If
                    opgg.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        opgg.chiffre1.Text = chiffre2g
                        opgg.chiffre2.Text = chiffre1d
                    Else
                        opgg.chiffre1.Text = chiffre1d
                        opgg.chiffre2.Text = chiffre2g
                    End If
                    opgg.signe1.Text = ":"
                End If
                ''''Calcul du B
                If trd2 = 1 Then
                    If operation = 1 Then
                        opgg.chiffre3.Text = chiffre3d
                        opgg.chiffre4.Text = chiffre1g
                        opgg.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            opgg.chiffre3.Text = chiffre3d
                            opgg.chiffre4.Text = chiffre1g
                        Else
                            opgg.chiffre3.Text = chiffre1g
                            opgg.chiffre4.Text = chiffre3d
                        End If
                        opgg.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            opgg.chiffre3.Text = chiffre3d
                            opgg.chiffre4.Text = chiffre1g
                        Else
                            opgg.chiffre3.Text = chiffre1g
                            opgg.chiffre4.Text = chiffre3d
                        End If
                        opgg.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            opgg.chiffre3.Text = chiffre3d
                            opgg.chiffre4.Text = chiffre1g
                        Else
                            opgg.chiffre3.Text = chiffre1g
                            opgg.chiffre4.Text = chiffre3d
                        End If
                        opgg.signe2.Text = ":"
                    End If
                End If

                ''''Calcul du H
                If trh2 = 1 Then
                    If operation = 1 Then
                        opgg.chiffre5.Text = chiffre4h
                        opgg.chiffre6.Text = chiffre1b
                        opgg.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            opgg.chiffre5.Text = chiffre4h
                            opgg.chiffre6.Text = chiffre1b
                        Else
                            opgg.chiffre5.Text = chiffre1b
                            opgg.chiffre6.Text = chiffre4h
                        End If
                        opgg.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            opgg.chiffre5.Text = chiffre4h
                            opgg.chiffre6.Text = chiffre1b
                        Else
                            opgg.chiffre5.Text = chiffre1b
                            opgg.chiffre6.Text = chiffre4h
                        End If
                        opgg.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            opgg.chiffre5.Text = chiffre4h
                            opgg.chiffre6.Text = chiffre1b
                        Else
                            opgg.chiffre5.Text = chiffre1b
                            opgg.chiffre6.Text = chiffre4h
                        End If
                        opgg.signe3.Text = ":"
                    End If
                End If

                ' Blank-row handling mirrors the first form, keyed on trd2 and trh2.
                If trd2 = 0 Then

                    opgg.chiffre3.Text = "/"
                    opgg.chiffre4.Text = "/"
                    opgg.resultat2.Text = "/"
                    opgg.resultat2.Enabled = False

                End If
                If trh2 = 0 Then

                    opgg.chiffre5.Text = "/"
                    opgg.chiffre6.Text = "/"
                    opgg.resultat3.Text = "/"
                    opgg.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then

                    opgg.total.Text = "/"
                    opgg.total.Enabled = False

                End If


                ' Operand prefixes follow the same rule as in the first form, keyed on trd2 and
                ' trh2.
                If chiffremultiple = 1 Then
                    opgg.m1.Text = nombrechiffre & " x"
                    opgg.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        opgg.m3.Text = nombrechiffre & " x"
                        opgg.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        opgg.m5.Text = nombrechiffre & " x"
                        opgg.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '''' placement triangle ligne c à gauche 
        If trg1 = 0 And trg2 = 0 Then
            ' Third strategy, used only when neither side snap happened. The slot is 53 pixels
            ' above an even-suffixed placed tile at the same Left, within 10 pixels each way.
            ' Example: an anchor at Top 300 targets Top 247, and a drop at Top 240 gives 240 - 300
            ' + 53 = -7, which passes.
            For a = 1 To 61 'le A est une colonne de triangles
                '''' placement par a b
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's h entry is read here. Only colours 1 or 4 pass, and
                                ' its value becomes chiffre2h, paired later with the tile's
                                ' chiffre1b.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle53_1.Top - (ctrl.Top) + 53 <= 10 And triangle53_1.Top - (ctrl.Top) + 53 >= -10 And triangle53_1.Left - (ctrl.Left) <= 10 And triangle53_1.Left - (ctrl.Left) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The tile is snapped to exactly 53 pixels above the
                                        ' anchor and disabled, so the later scans treat it as
                                        ' placed.
                                        triangle53_1.Top = ctrl.Top - 53
                                        triangle53_1.Left = ctrl.Left
                                        triangle53_1.Enabled = False
                                        trg3 = 1

                                    Else

                                        triangle53_1.Top = triangle53_2.Top
                                        triangle53_1.Left = triangle53_2.Left
                                        Exit Sub

                                    End If

                                End If
                            End If

                        End If


                    Next

                Next
            Next

            ' For the raised tile, a placed tile exactly 30 pixels to the left is checked through
            ' its d entry into chiffre3d. Then a tile exactly 30 pixels to the right is checked
            ' through its g entry. Either match sets trd3.
            If trg3 = 1 Then
                '''' placement triangle ligne g à ganche centre
                For c = 1 To 61 'le A est une colonne de triangles
                    '''' placement par a b
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle53_1.Left - 30 = ctrl2.Left And triangle53_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            triangle53_1.Top = triangle53_2.Top
                                            triangle53_1.Left = triangle53_2.Left
                                            triangle53_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '''' placement triangle ligne g à droite
            If trg3 = 1 Then
                ' A failing colour on this right-hand check also undoes the placement, even when
                ' the left-hand check already passed.
                For f = 1 To 61 'le A est une colonne de triangles
                    '''' placement par a b
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle53_1.Left + 30 = ctrl3.Left And triangle53_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else

                                            triangle53_1.Top = triangle53_2.Top
                                            triangle53_1.Left = triangle53_2.Left
                                            triangle53_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '''' si aucun triangle à coté
            For h = 1 To 61 'le A est une colonne de triangles
                '''' placement par a b
                For i = 1 To 5 Step 2

                    ' The overlap check is repeated for the raised position, again excluding
                    ' triangle53_1 by name.
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_1.Top = ctrl4.Top And triangle53_1.Left = ctrl4.Left And ctrl4.Name <> "triangle53_1" Then

                                    triangle53_1.Enabled = True
                                    triangle53_1.Top = triangle53_2.Top
                                    triangle53_1.Left = triangle53_2.Left
                                    triangle53_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Third form: row A pairs the anchor's chiffre2h with chiffre1b, and row B pairs
            ' chiffre3d with chiffre1g. The rows that follow use the same ordering rules as the
            ' other forms.
            If trg3 = 1 Then
                ''''Calcul du A
                Dim opd As New calculseul
                opd.Show()
                If operation = 1 Then
                    opd.chiffre1.Text = chiffre2h
                    opd.chiffre2.Text = chiffre1b
                    opd.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        opd.chiffre1.Text = chiffre2h
                        opd.chiffre2.Text = chiffre1b
                    Else
                        opd.chiffre1.Text = chiffre1b
                        opd.chiffre2.Text = chiffre2h
                    End If
                    opd.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        opd.chiffre1.Text = chiffre2h
                        opd.chiffre2.Text = chiffre1b
                    Else
                        opd.chiffre1.Text = chiffre1b
                        opd.chiffre2.Text = chiffre2h
                    End If
                    opd.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        opd.chiffre1.Text = chiffre2h
                        opd.chiffre2.Text = chiffre1b
                    Else
                        opd.chiffre1.Text = chiffre1b
                        opd.chiffre2.Text = chiffre2h
                    End If
                    opd.signe1.Text = ":"
                End If
                ''''Calcul du B
                If trd3 = 1 Then
                    If operation = 1 Then
                        opd.chiffre3.Text = chiffre3d
                        opd.chiffre4.Text = chiffre1g
                        opd.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            opd.chiffre3.Text = chiffre3d
                            opd.chiffre4.Text = chiffre1g
                        Else
                            opd.chiffre3.Text = chiffre1g
                            opd.chiffre4.Text = chiffre3d
                        End If
                        opd.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            opd.chiffre3.Text = chiffre3d
                            opd.chiffre4.Text = chiffre1g
                        Else
                            opd.chiffre3.Text = chiffre1g
                            opd.chiffre4.Text = chiffre3d
                        End If
                        opd.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            opd.chiffre3.Text = chiffre3d
                            opd.chiffre4.Text = chiffre1g
                        Else
                            opd.chiffre3.Text = chiffre1g
                            opd.chiffre4.Text = chiffre3d
                        End If
                        opd.signe2.Text = ":"
                    End If
                End If
                ''''Calcul du C
                If trh3 = 1 Then
                    If operation = 1 Then
                        opd.chiffre5.Text = chiffre4h
                        opd.chiffre6.Text = chiffre1b
                        opd.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            opd.chiffre5.Text = chiffre4h
                            opd.chiffre6.Text = chiffre1b
                        Else
                            opd.chiffre5.Text = chiffre1b
                            opd.chiffre6.Text = chiffre4h
                        End If
                        opd.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            opd.chiffre5.Text = chiffre4h
                            opd.chiffre6.Text = chiffre1b
                        Else
                            opd.chiffre5.Text = chiffre1b
                            opd.chiffre6.Text = chiffre4h
                        End If
                        opd.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            opd.chiffre5.Text = chiffre4h
                            opd.chiffre6.Text = chiffre1b
                        Else
                            opd.chiffre5.Text = chiffre1b
                            opd.chiffre6.Text = chiffre4h
                        End If
                        opd.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour flag are blanked and disabled exactly as in the first
                ' form, keyed on trd3 and trh3.
                If trd3 = 0 Then

                    opd.chiffre3.Text = "/"
                    opd.chiffre4.Text = "/"
                    opd.resultat2.Text = "/"
                    opd.resultat2.Enabled = False

                End If
                If trh3 = 0 Then

                    opd.chiffre5.Text = "/"
                    opd.chiffre6.Text = "/"
                    opd.resultat3.Text = "/"
                    opd.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then

                    opd.total.Text = "/"
                    opd.total.Enabled = False

                End If


                ' Operand prefixes for this form follow the same per-row rule, keyed on trd3 and
                ' trh3.
                If chiffremultiple = 1 Then
                    opd.m1.Text = nombrechiffre & " x"
                    opd.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        opd.m3.Text = nombrechiffre & " x"
                        opd.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        opd.m5.Text = nombrechiffre & " x"
                        opd.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'Compteur +1
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' compteurtriangle counts successful placements. It goes up only when one of the three
            ' strategies snapped the tile and no later check sent it back, because every rejection
            ' exits before this point.
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        '''' placement triangle standart.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            ' With no anchor in range for any strategy, the tile goes back to triangle53_2's
            ' position. This call never disabled it, since only a snap does that.
            triangle53_1.Top = triangle53_2.Top
            triangle53_1.Left = triangle53_2.Left

        End If


    End Sub

End Class
