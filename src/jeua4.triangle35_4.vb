' Handles the release of the triangle35_4 tile on the jeua4 form, where even-numbered tiles are
' laid against disabled, already placed odd-numbered tiles in Panel1. A drop is tried in up to
' three ways, in order: just right of a placed tile, just left of it, then just below it. The
' first match snaps the tile and disables it, and the other two neighbours are then found by exact
' position. Each touching edge must carry an accepted colour code from couleur_triangle, and its
' number from chiffrage is paired with this tile's own edge number. A calculseul form is then
' shown with one calculation row per touching edge, using the shared operation, chiffremultiple
' and nombrechiffre values, and the placement counter is raised.
Imports AxTransPicture

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over the tile. A right-button release swaps tiles and leaves the
    ''' board state untouched; a release with any other button tries to place the tile where it was
    ''' dropped.
    ''' </summary>
    Private Sub triangle35_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle35_4.MouseUpEvent
        ' Button 2 is the right button in this ActiveX event, as in VB6. It hides this tile and
        ' brings triangle35_5 to the front in its place. The rest of the handler does not run for
        ' triangle35_4.
        If e.button = 2 Then
            triangle35_4.Visible = False
            triangle35_5.Visible = True
            triangle35_5.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only a left release ends the drag here. For a button other than 1 or 2, _mouseDown
            ' keeps its value, but the placement logic below still runs.
            _mouseDown = False
        End If
        ' All nine flags start at 0 on every drop. trg1 to trg3 record whether attempts 1 to 3
        ' made their first contact, and trd and trh record their second and third neighbours.
        ' Every later block branches only on these flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this tile's own edge numbers: 3 on the g side, 4 on the d side and 9 on the h
        ' side. Each is paired with the number of the neighbour edge it touches; for example, a
        ' neighbour's d edge is paired with chiffre1g.
        chiffre1g = 3
        chiffre1d = 4
        chiffre1h = 9

        ' Attempt 1 looks for a placed odd-numbered tile (suffix 1, 3 or 5, numbers 1 to 61) that
        ' this tile was dropped just right of. Each of the 183 candidate names is searched for
        ' across all of Panel1.Controls, and a name with no control simply matches nothing.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed tiles. The height test accepts
                        ' the drop only while this tile's top is more than one tile height
                        ' (triangle1_1.Height) above socle1's top. A drop lower down leaves trg1
                        ' at 0 and falls through to the later attempts.
                        If ctrl.Enabled = False And triangle35_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 strips the 8-letter "triangle" prefix: for
                            ' triangle12_3 it yields "12_3", so couleur1 becomes "coul12_3d",
                            ' naming that tile's d edge. couleur_triangle is called with couleur1
                            ' set, and couleur is read after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window requires the drop to be within 10 pixels, on each
                            ' axis, of the point 30 pixels right of the placed tile. Example: a
                            ' placed tile at Left 200, Top 100 and a drop at Left 235, Top 95 give
                            ' 235 - 230 = 5 and 95 - 100 = -5, so the tile snaps to Left 230, Top
                            ' 100.
                            If (triangle35_4.Top - ctrl.Top) <= 10 And (triangle35_4.Top - ctrl.Top) >= -10 And (triangle35_4.Left - (ctrl.Left + 30)) <= 10 And (triangle35_4.Left - (ctrl.Left + 30)) >= -10 Then
                                ' The neighbour's d edge accepts colour codes 3 and 4. Any other
                                ' code sends the tile back to triangle35_1's position and ends the
                                ' handler with no form shown and no counter change.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with chiffre naming the same edge, and
                                    ' the neighbour's number is read from chiffred afterwards.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping copies the placed tile's Top exactly and offsets
                                    ' Left by exactly 30, so the exact-position neighbour tests
                                    ' below can line up.
                                    triangle35_4.Top = ctrl.Top
                                    triangle35_4.Left = ctrl.Left + 30
                                    ' Disabling marks this tile as placed, which is the state the
                                    ' Enabled = False tests in these scans look for.
                                    triangle35_4.Enabled = False
                                    trg1 = 1

                                Else
                                    triangle35_4.Top = triangle35_1.Top
                                    triangle35_4.Left = triangle35_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' This is the second neighbour for attempt 1: an odd tile exactly 30 pixels to the right
        ' at the same Top, whose g edge touches this tile's d side. Unlike the first scan, this
        ' scan has no socle1 height guard.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle35_4.Left + 30) = ctrl2.Left And triangle35_4.Top = ctrl2.Top Then
                                    ' The g edge accepts colour codes 1 and 4. On a mismatch the
                                    ' tile goes back to triangle35_1's position and is re-enabled.
                                    ' trg1 stays 1, but the handler exits before any form is shown
                                    ' or the counter is changed.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's g number, read from chiffreg, is later
                                        ' paired with chiffre1d (4) in row 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle35_4.Top = triangle35_1.Top
                                        triangle35_4.Left = triangle35_1.Left
                                        triangle35_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        ' This is the third neighbour for attempt 1: an odd tile exactly 53 pixels higher at the
        ' same Left, whose b edge meets this tile's h side. For example, this tile at Top 153
        ' matches a tile at Top 100.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If (triangle35_4.Top - 53) = ctrl3.Top And triangle35_4.Left = ctrl3.Left Then
                                    ' The b edge accepts colour codes 2 and 4. A mismatch is
                                    ' handled the same way as for the g edge above.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is paired with chiffre1h (9) in row 3.
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle35_4.Top = triangle35_1.Top
                                        triangle35_4.Left = triangle35_1.Left
                                        triangle35_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If


        ' This overlap check looks for another placed even-numbered tile (suffix 2, 4 or 6) at
        ' exactly this position. A match means the spot is taken, so the tile returns home
        ' re-enabled and the handler ends before any form or counter change. The name test stops
        ' the tile from matching itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            If triangle35_4.Top = ctrl4.Top And triangle35_4.Left = ctrl4.Left And ctrl4.Name <> "triangle35_4" Then
                                triangle35_4.Enabled = True
                                triangle35_4.Top = triangle35_1.Top
                                triangle35_4.Left = triangle35_1.Left
                                triangle35_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        '-----------------------------------------------------------------------------------------------------------------------------------------------------
        If trg1 = 1 Then
            ' Attempt 1 succeeded, so a new calculseul form is created and shown for this drop.
            ' The local variable is the handler's only reference to it.
            Dim calcul As New calculseul
            calcul.Show()
            ' operation selects the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            ' Row 1 pairs the neighbour's d number with this tile's g number (3).
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division the larger number goes first. Example: chiffre2d 7
                ' and chiffre1g 3 show 7 - 3, while chiffre2d 2 shows 3 - 2. Equal values take the
                ' Else branch, which shows the same numbers either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Int(2 * Rnd() + 1) is 1 or 2, since Rnd lies
                ' in [0, 1), and it only decides which factor is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"

            End If

            ' Row 2 is filled only when the right-hand neighbour was found. It holds that
            ' neighbour's g number against this tile's d number (4), with the same ordering per
            ' operation.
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
                    mul = Int((2 * Rnd()) + 1)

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
            ' Row 3 is filled only when the neighbour above was found. It holds that neighbour's b
            ' number against this tile's h number (9).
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' A row with no touching neighbour shows "/" in both number fields and in its result
            ' field, which is disabled.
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
            ' When only row 1 is filled, the total field is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, m1 and m2 get the text nombrechiffre followed by " x",
            ' for example "10 x" for nombrechiffre 10. m3/m4 and m5/m6 get the same text only for
            ' rows whose neighbour was found.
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


        '--------------------------------------------------------------------------------------------------------------------------------------------------------------

        'parti pour le G:
        '----------------------------------------------------------------

        If trg1 = 0 Then
            ' Attempt 2 runs only when attempt 1 found no contact, and tests the point 30 pixels
            ' left of a placed odd tile, whose g edge then touches this tile's d side. Example: a
            ' placed tile at Left 200, Top 100 and a drop at Left 175, Top 104 give 175 - 170 = 5
            ' and 4, so the tile snaps to Left 170, Top 100.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle35_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle35_4.Top - ctrl.Top) <= 10 And (triangle35_4.Top - ctrl.Top) >= -10 And (triangle35_4.Left - (ctrl.Left - 30)) <= 10 And (triangle35_4.Left - (ctrl.Left - 30)) >= -10 Then
                                    ' The g edge accepts codes 1 and 4. A mismatch returns the
                                    ' tile home and ends the handler.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle35_4.Top = ctrl.Top
                                        triangle35_4.Left = ctrl.Left - 30
                                        triangle35_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this left-side snap and is
                                        ' not read in this handler.
                                        gauche = 1

                                    Else
                                        triangle35_4.Top = triangle35_1.Top
                                        triangle35_4.Left = triangle35_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' With the placed tile now on the right, the second neighbour is an odd tile exactly
            ' 30 pixels to the left at the same Top. Its d edge, with code 3 or 4, meets this
            ' tile's g side.
            If trg2 = 1 Then
                'parti pour le D:
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle35_4.Left - 30) = ctrl2.Left And triangle35_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle35_4.Top = triangle35_1.Top
                                            triangle35_4.Left = triangle35_1.Left
                                            triangle35_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' The third neighbour is found as in attempt 1: an odd tile 53 pixels higher at the
            ' same Left, with a b edge of code 2 or 4.
            If trg2 = 1 Then
                'parti pour le H:
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle35_4.Top - 53) = ctrl3.Top And triangle35_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle35_4.Top = triangle35_1.Top
                                            triangle35_4.Left = triangle35_1.Left
                                            triangle35_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' This is the same overlap check as in attempt 1, and it runs whether or not trg2 was
            ' set.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle35_4.Top = ctrl4.Top And triangle35_4.Left = ctrl4.Left And ctrl4.Name <> "triangle35_4" Then
                                    triangle35_4.Enabled = True
                                    triangle35_4.Top = triangle35_1.Top
                                    triangle35_4.Left = triangle35_1.Left
                                    triangle35_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h


            ' In attempt 2, row 1 is the neighbour's g number (chiffre2g) against d (4), row 2 is
            ' the left neighbour's d number against g (3), and row 3 is the upper neighbour's b
            ' number against h (9). Ordering, factor order, "/" filling and the m prefixes follow
            ' the same rules as attempt 1.
            If trg2 = 1 Then
                Dim calcul_g As New calculseul
                calcul_g.Show()
                If operation = 1 Then
                    calcul_g.chiffre1.Text = chiffre2g
                    calcul_g.chiffre2.Text = chiffre1d
                    calcul_g.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul_g.chiffre1.Text = chiffre2g
                        calcul_g.chiffre2.Text = chiffre1d

                    Else
                        calcul_g.chiffre1.Text = chiffre1d
                        calcul_g.chiffre2.Text = chiffre2g

                    End If
                    calcul_g.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_g.chiffre1.Text = chiffre2g
                        calcul_g.chiffre2.Text = chiffre1d
                    Else
                        calcul_g.chiffre1.Text = chiffre1d
                        calcul_g.chiffre2.Text = chiffre2g
                    End If
                    calcul_g.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul_g.chiffre1.Text = chiffre2g
                        calcul_g.chiffre2.Text = chiffre1d
                    Else
                        calcul_g.chiffre1.Text = chiffre1d
                        calcul_g.chiffre2.Text = chiffre2g
                    End If
                    calcul_g.signe1.Text = ":"

                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul_g.chiffre3.Text = chiffre3d
                        calcul_g.chiffre4.Text = chiffre1g
                        calcul_g.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_g.chiffre3.Text = chiffre3d
                            calcul_g.chiffre4.Text = chiffre1g

                        Else
                            calcul_g.chiffre3.Text = chiffre1g
                            calcul_g.chiffre4.Text = chiffre3d

                        End If
                        calcul_g.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_g.chiffre3.Text = chiffre3d
                            calcul_g.chiffre4.Text = chiffre1g
                        Else
                            calcul_g.chiffre3.Text = chiffre1g
                            calcul_g.chiffre4.Text = chiffre3d
                        End If
                        calcul_g.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_g.chiffre3.Text = chiffre3d
                            calcul_g.chiffre4.Text = chiffre1g

                        Else
                            calcul_g.chiffre3.Text = chiffre1g
                            calcul_g.chiffre4.Text = chiffre3d

                        End If
                        calcul_g.signe2.Text = ":"

                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul_g.chiffre5.Text = chiffre4b
                        calcul_g.chiffre6.Text = chiffre1h
                        calcul_g.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul_g.chiffre5.Text = chiffre4b
                            calcul_g.chiffre6.Text = chiffre1h

                        Else
                            calcul_g.chiffre5.Text = chiffre1h
                            calcul_g.chiffre6.Text = chiffre4b
                        End If
                        calcul_g.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_g.chiffre5.Text = chiffre4b
                            calcul_g.chiffre6.Text = chiffre1h
                        Else
                            calcul_g.chiffre5.Text = chiffre1h
                            calcul_g.chiffre6.Text = chiffre4b
                        End If
                        calcul_g.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul_g.chiffre5.Text = chiffre4b
                            calcul_g.chiffre6.Text = chiffre1h

                        Else
                            calcul_g.chiffre5.Text = chiffre1h
                            calcul_g.chiffre6.Text = chiffre4b

                        End If
                        calcul_g.signe3.Text = ":"

                    End If
                End If
                ' Missing rows and the total are blanked with "/" and disabled as in attempt 1.
                If trd2 = 0 Then
                    calcul_g.chiffre3.Text = "/"
                    calcul_g.chiffre4.Text = "/"
                    calcul_g.resultat2.Text = "/"
                    calcul_g.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul_g.chiffre5.Text = "/"
                    calcul_g.chiffre6.Text = "/"
                    calcul_g.resultat3.Text = "/"
                    calcul_g.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul_g.total.Text = "/"
                    calcul_g.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul_g.m1.Text = nombrechiffre & " x"
                    calcul_g.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calcul_g.m3.Text = nombrechiffre & " x"
                        calcul_g.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calcul_g.m5.Text = nombrechiffre & " x"
                        calcul_g.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If




            '------------------------------------------------------------------------------------------------------------------------------------------------------

            If trg1 = 0 And trg2 = 0 Then
                ' Attempt 3 runs only when neither side contact was found, and tests the point 53
                ' pixels below a placed odd tile, whose b edge then touches this tile's h side.
                ' Example: a placed tile at Top 100, Left 200 and a drop at Top 160, Left 195 give
                ' 160 - 100 - 53 = 7 and -5, so the tile snaps to Top 153, Left 200.
                For a = 1 To 61
                    For b = 1 To 5 Step 2
                        triangle = "triangle" & a & "_" & b
                        For Each ctrl In Panel1.Controls
                            If ctrl.Name = triangle Then
                                If ctrl.Enabled = False And triangle35_4.Top < socle1.Top - triangle1_1.Height Then
                                    couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle35_4.Top - ctrl.Top - 53) <= 10 And (triangle35_4.Top - ctrl.Top - 53) >= -10 And (triangle35_4.Left - ctrl.Left) <= 10 And (triangle35_4.Left - ctrl.Left) >= -10 Then
                                        ' The b edge accepts codes 2 and 4. A mismatch returns the
                                        ' tile home and ends the handler.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                            chiffrage()
                                            chiffre2b = chiffreb
                                            ' The tile is placed exactly 53 pixels below, the same
                                            ' offset the upper-neighbour tests in the other
                                            ' attempts use.
                                            triangle35_4.Top = ctrl.Top + 53
                                            triangle35_4.Left = ctrl.Left
                                            triangle35_4.Enabled = False
                                            trg3 = 1

                                        Else
                                            triangle35_4.Top = triangle35_1.Top
                                            triangle35_4.Left = triangle35_1.Left
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl
                    Next b
                Next a

                ' The second neighbour for attempt 3 is an odd tile 30 pixels to the left at the
                ' same Top. Its d edge, with code 3 or 4, meets this tile's g side.
                If trg3 = 1 Then

                    'parti pour le D:
                    For c = 1 To 61
                        For d = 1 To 5 Step 2
                            triangle2 = "triangle" & c & "_" & d
                            For Each ctrl2 In Panel1.Controls
                                If ctrl2.Name = triangle2 Then

                                    If ctrl2.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                        couleur_triangle()
                                        If (triangle35_4.Left - 30) = ctrl2.Left And triangle35_4.Top = ctrl2.Top Then
                                            If couleur = 3 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                                chiffrage()
                                                chiffre3d = chiffred
                                                trd3 = 1

                                            Else
                                                triangle35_4.Top = triangle35_1.Top
                                                triangle35_4.Left = triangle35_1.Left
                                                triangle35_4.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next ctrl2
                        Next d
                    Next c
                End If

                ' The third neighbour here is on the right, not above: an odd tile 30 pixels to
                ' the right at the same Top, with a g edge of code 1 or 4. Its number goes to
                ' chiffre4g under flag trh3, so row 3 pairs with chiffre1d (4) rather than
                ' chiffre1h.
                If trg3 = 1 Then

                    'parti pour le G:
                    For f = 1 To 61
                        For g = 1 To 5 Step 2
                            triangle3 = "triangle" & f & "_" & g
                            For Each ctrl3 In Panel1.Controls
                                If ctrl3.Name = triangle3 Then

                                    If ctrl3.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                        couleur_triangle()
                                        If (triangle35_4.Left + 30) = ctrl3.Left And triangle35_4.Top = ctrl3.Top Then
                                            If couleur = 1 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                                chiffrage()
                                                chiffre4g = chiffreg
                                                trh3 = 1

                                            Else
                                                triangle35_4.Top = triangle35_1.Top
                                                triangle35_4.Left = triangle35_1.Left
                                                triangle35_4.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next ctrl3
                        Next g
                    Next f
                End If

                ' This is the same overlap check as in the earlier attempts.
                For h = 1 To 61
                    For i = 2 To 6 Step 2
                        triangle4 = "triangle" & h & "_" & i
                        For Each ctrl4 In Panel1.Controls
                            If ctrl4.Name = triangle4 Then

                                If ctrl4.Enabled = False Then
                                    If triangle35_4.Top = ctrl4.Top And triangle35_4.Left = ctrl4.Left And ctrl4.Name <> "triangle35_4" Then
                                        triangle35_4.Enabled = True
                                        triangle35_4.Top = triangle35_1.Top
                                        triangle35_4.Left = triangle35_1.Left
                                        triangle35_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next ctrl4
                    Next i
                Next h


                ' In attempt 3, row 1 is the upper neighbour's b number against h (9), row 2 is
                ' the left neighbour's d number against g (3), and row 3 is the right neighbour's
                ' g number against d (4).
                If trg3 = 1 Then
                    Dim calcul_b As New calculseul
                    calcul_b.Show()
                    If operation = 1 Then
                        calcul_b.chiffre1.Text = chiffre2b
                        calcul_b.chiffre2.Text = chiffre1h
                        calcul_b.signe1.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calcul_b.chiffre1.Text = chiffre2b
                            calcul_b.chiffre2.Text = chiffre1h

                        Else
                            calcul_b.chiffre1.Text = chiffre1h
                            calcul_b.chiffre2.Text = chiffre2b

                        End If
                        calcul_b.signe1.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_b.chiffre1.Text = chiffre2b
                            calcul_b.chiffre2.Text = chiffre1h
                        Else
                            calcul_b.chiffre1.Text = chiffre1h
                            calcul_b.chiffre2.Text = chiffre2b
                        End If
                        calcul_b.signe1.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre2b > chiffre1h Then
                            calcul_b.chiffre1.Text = chiffre2b
                            calcul_b.chiffre2.Text = chiffre1h
                        Else
                            calcul_b.chiffre1.Text = chiffre1h
                            calcul_b.chiffre2.Text = chiffre2b
                        End If
                        calcul_b.signe1.Text = ":"

                    End If
                    If trd3 = 1 Then

                        If operation = 1 Then
                            calcul_b.chiffre3.Text = chiffre3d
                            calcul_b.chiffre4.Text = chiffre1g
                            calcul_b.signe2.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul_b.chiffre3.Text = chiffre3d
                                calcul_b.chiffre4.Text = chiffre1g
                            Else
                                calcul_b.chiffre3.Text = chiffre1g
                                calcul_b.chiffre4.Text = chiffre3d
                            End If
                            calcul_b.signe2.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul_b.chiffre3.Text = chiffre3d
                                calcul_b.chiffre4.Text = chiffre1g
                            Else
                                calcul_b.chiffre3.Text = chiffre1g
                                calcul_b.chiffre4.Text = chiffre3d
                            End If
                            calcul_b.signe2.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre3d > chiffre1g Then
                                calcul_b.chiffre3.Text = chiffre3d
                                calcul_b.chiffre4.Text = chiffre1g
                            Else
                                calcul_b.chiffre3.Text = chiffre1g
                                calcul_b.chiffre4.Text = chiffre3d
                            End If
                            calcul_b.signe2.Text = ":"

                        End If
                    End If
                    If trh3 = 1 Then


                        If operation = 1 Then
                            calcul_b.chiffre5.Text = chiffre4g
                            calcul_b.chiffre6.Text = chiffre1d
                            calcul_b.signe3.Text = "+"

                        ElseIf operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calcul_b.chiffre5.Text = chiffre4g
                                calcul_b.chiffre6.Text = chiffre1d
                            Else
                                calcul_b.chiffre5.Text = chiffre1d
                                calcul_b.chiffre6.Text = chiffre4g
                            End If
                            calcul_b.signe3.Text = "-"

                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul_b.chiffre5.Text = chiffre4g
                                calcul_b.chiffre6.Text = chiffre1d
                            Else
                                calcul_b.chiffre5.Text = chiffre1d
                                calcul_b.chiffre6.Text = chiffre4g
                            End If
                            calcul_b.signe3.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre4g > chiffre1d Then
                                calcul_b.chiffre5.Text = chiffre4g
                                calcul_b.chiffre6.Text = chiffre1d
                            Else
                                calcul_b.chiffre5.Text = chiffre1d
                                calcul_b.chiffre6.Text = chiffre4g
                            End If
                            calcul_b.signe3.Text = ":"

                        End If
                    End If
                    ' Missing rows and the total are blanked with "/" and disabled as before.
                    If trd3 = 0 Then
                        calcul_b.chiffre3.Text = "/"
                        calcul_b.chiffre4.Text = "/"
                        calcul_b.resultat2.Text = "/"
                        calcul_b.resultat2.Enabled = False
                    End If
                    If trh3 = 0 Then
                        calcul_b.chiffre5.Text = "/"
                        calcul_b.chiffre6.Text = "/"
                        calcul_b.resultat3.Text = "/"
                        calcul_b.resultat3.Enabled = False

                    End If
                    If trd3 = 0 And trh3 = 0 Then
                        calcul_b.total.Text = "/"
                        calcul_b.total.Enabled = False
                    End If
                    If chiffremultiple = 1 Then
                        calcul_b.m1.Text = nombrechiffre & " x"
                        calcul_b.m2.Text = nombrechiffre & " x"
                        If trd3 = 1 Then
                            calcul_b.m3.Text = nombrechiffre & " x"
                            calcul_b.m4.Text = nombrechiffre & " x"
                        End If
                        If trh3 = 1 Then
                            calcul_b.m5.Text = nombrechiffre & " x"
                            calcul_b.m6.Text = nombrechiffre & " x"
                        End If
                    End If
                End If
            End If
            '-------------------------------------------------------------------

            If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

                ' No attempt set a flag, so this handler never disabled the tile, and it simply
                ' returns to triangle35_1's position.
                triangle35_4.Top = triangle35_1.Top
                triangle35_4.Left = triangle35_1.Left
            End If
            If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
                ' The counter rises once per drop that made a first contact, even if some
                ' neighbours were missing. Drops that exited early through a mismatch or an
                ' overlap never reach this line.
                compteurtriangle = compteurtriangle + 1
                compteur.Text = compteurtriangle
            End If


        End Sub
    End Class
