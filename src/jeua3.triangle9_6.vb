' Handles the release of the dragged triangle tile triangle9_6 on Panel1 by trying to snap it
' beside an already placed, disabled odd-numbered tile. It tries the anchor's right side first,
' then its left, then below it, and each later try runs only when the earlier ones placed nothing.
' After a snap, the tile's three fixed face values are paired with the values of the neighbour
' faces it touches, read through couleur1/couleur_triangle and chiffre/chiffrage and the
' form-level fields they share. A colour clash or an overlap with a placed even-numbered tile
' sends the tile back to triangle9_1's position and ends the handler. A placement that passes
' every check opens a new calculseul form filled with one to three operand rows according to
' operation, and raises the placed-tile counter.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Raised by the TransPicture control when a button is released over triangle9_6; e.button
    ''' carries the button code tested below.
    ''' </summary>
    Private Sub triangle9_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle9_6.MouseUpEvent
        ' The right button swaps this tile for triangle9_1. The rest of the handler does not run
        ' after a right release.
        If e.button = 2 Then triangle9_6.Visible = False : triangle9_1.Visible = True : triangle9_1.BringToFront() : Exit Sub

        ' Only a left release clears _mouseDown. Any other button value leaves it as it is but
        ' still runs the placement logic below.
        If e.button = 1 Then _mouseDown = False

        ' Every release clears all nine flags first, so a result from an earlier drop cannot carry
        ' into this one. The trg flags record which of the three tries snapped the tile, and the
        ' trd/trh flags record which extra neighbour rows go into the calculation form.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        ' Fixed values for this tile's three faces. Each is paired with the value of whichever
        ' neighbour face it ends up touching. For example, when the tile is placed to the right of
        ' an anchor, the 4 in chiffre1g meets that anchor's face suffixed d.
        chiffre1g = 4 : chiffre1d = 5 : chiffre1h = 9

        ' First try: put the tile to the right of a placed tile. Names are built for tiles 1 to 61
        ' with second index 1, 3 and 5, so only odd-numbered pieces serve as anchors. Each built
        ' name scans the whole control list, so one pass walks 183 times the number of controls on
        ' Panel1.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString

                ' Name, Enabled, Top and Left are read late-bound from each control. The Controls
                ' collection holds only Panel1's direct children, so tiles nested inside another
                ' container are never found.
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled tile counts as already placed. The Top test allows a snap
                        ' only when the tile was dropped more than one tile height above socle1's
                        ' top, so a drop lower than that never matches in this try.
                        If ctrl.Enabled = False And triangle9_6.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" has eight characters, so Mid from position 9 returns the
                            ' part after it. For triangle12_3 this gives 12_3, and couleur1
                            ' becomes coul12_3d.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur1 is set just before this call and couleur is tested just
                            ' after it, so the name must be built before the call and the test
                            ' must follow it.
                            couleur_triangle()
                            ' Snap window: the tile's Top must be within 10 px of the anchor's
                            ' Top, and its Left within 10 px of a point 30 px right of the
                            ' anchor's Left. Example: anchor at Left 100, Top 200 and drop at Left
                            ' 135, Top 195 give offsets 5 and -5, so the tile matches and moves to
                            ' Left 130, Top 200.
                            If triangle9_6.Top - ctrl.Top <= 10 And triangle9_6.Top - ctrl.Top >= -10 And (triangle9_6.Left - (ctrl.Left + 30)) <= 10 And (triangle9_6.Left - (ctrl.Left + 30)) >= -10 Then
                                ' Only colours 2 and 4 accept a tile on this face. Any other
                                ' colour sends the tile back and ends the handler, so no form
                                ' opens and the counter is not raised.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffre passes the face name to chiffrage, and the value for
                                    ' this face is read back from chiffred on the next line.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The exact alignment to Top and Left+30 is needed because the
                                    ' later neighbour and overlap tests compare positions with =
                                    ' and use no window.
                                    triangle9_6.Top = ctrl.Top
                                    triangle9_6.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, the same state the
                                    ' loops use to recognise anchors. The scan does not stop after
                                    ' a match and goes on through the remaining names.
                                    triangle9_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The return spot is triangle9_1's current position. Enabled
                                    ' is not touched on this path.
                                    triangle9_6.Top = triangle9_1.Top
                                    triangle9_6.Left = triangle9_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next


        ' Second step of a right-side placement: look for a placed tile exactly 30 px further
        ' right at the same Top, and check its face suffixed g.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Exact equality works only because the snap has already aligned
                                ' the tile. A neighbour that is off by even one pixel is not
                                ' counted.
                                If (triangle9_6.Left + 30) = ctrl2.Left And triangle9_6.Top = ctrl2.Top Then
                                    ' Colours 1 and 4 accept this face. A mismatch undoes the
                                    ' snap, re-enables the tile and leaves, so a tile never stays
                                    ' between a matching anchor and a clashing neighbour.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' The neighbour's face value is kept in chiffre3g and
                                        ' becomes row 2 of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle9_6.Top = triangle9_1.Top
                                        triangle9_6.Left = triangle9_1.Left
                                        triangle9_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third step: look for a placed tile exactly 53 px higher in the same column, and check
        ' its face suffixed b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Me.Panel1.Controls


                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' Example: with the tile snapped to Top 200, a placed tile at Top
                                ' 147 with the same Left matches.
                                If (triangle9_6.Top - 53) = ctrl3.Top And triangle9_6.Left = ctrl3.Left Then
                                    ' Colours 3 and 4 accept this face. On a match the value goes
                                    ' to chiffre4b, which becomes row 3.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle9_6.Top = triangle9_1.Top
                                        triangle9_6.Left = triangle9_1.Left
                                        triangle9_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over even-numbered tiles (second index 2, 4 and 6). If a placed one sits
        ' exactly at the tile's position, the drop is undone. This check runs even when nothing
        ' snapped. It exits before the form code, so a rejected drop opens no form and is not
        ' counted.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Me.Panel1.Controls


                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test skips triangle9_6 itself. This tile is even-numbered
                            ' and was just disabled by the snap, so without the test it would
                            ' always match its own position.
                            If triangle9_6.Top = ctrl4.Top And triangle9_6.Left = ctrl4.Left And ctrl4.Name <> "triangle9_6" Then
                                triangle9_6.Enabled = True
                                triangle9_6.Top = triangle9_1.Top
                                triangle9_6.Left = triangle9_1.Left
                                triangle9_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The form is built only after every rejection check has passed. A new calculseul is
        ' created on each successful drop, and Show returns at once, so the fields below are
        ' filled while the form is already on screen.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' Row 1 pairs the anchor's face value with this tile's 4. For operation 1 the order is
            ' kept as it is.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For operations 2 and 4, the operand that is greater by the > test goes first.
                ' For example, chiffre2d 7 and chiffre1g 4 give 7 then 4, while 3 and 4 give 4
                ' then 3, so the first operand is never the lesser one.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' génère un nombre aléatoire
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. Randomize reseeds from the system timer just before, and only the display
                ' order of the two factors depends on the draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            ' ligne 2
            If trd1 = 1 Then

                ' Row 2 is filled only when the right-hand neighbour matched. It pairs that
                ' neighbour's face value with this tile's 5 (chiffre1d) and uses the same ordering
                ' rules as row 1.
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' génère un nombre aléatoire
                    Randomize()
                    ' Each row makes its own draw, so the rows of one form can show their factors
                    ' in different orders.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If
            ' ligne 3
            If trh1 = 1 Then
                ' Row 3 pairs the face value of the tile above (chiffre4b) with this tile's 9.
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If

                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    ' génère un nombre aléatoire
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour shows / in its operands and result, and its result box is
            ' disabled, so only the rows that are present can take an answer.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' The total is blanked and disabled only when row 1 is the sole row. For example, trd1
            ' = 1 with trh1 = 0 leaves the total enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, nombrechiffre followed by " x" is written for row 1 and
            ' for each extra row that is present. Absent rows keep their designer text.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ' Second try, reached only when the right-side try placed nothing: put the tile 30 px left
        ' of a placed odd tile, so that anchor's face suffixed g meets this tile's 5 (chiffre1d).
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle9_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()

                                ' The window is centred 30 px left of the anchor. An anchor at
                                ' Left 100 needs a drop Left between 60 and 80, and the tile lands
                                ' at Left 70.
                                If triangle9_6.Top - ctrl.Top <= 10 And triangle9_6.Top - ctrl.Top >= -10 And triangle9_6.Left - (ctrl.Left - 30) <= 10 And (triangle9_6.Left - (ctrl.Left - 30)) >= -10 Then
                                    ' Colours 1 and 4 accept the anchor face in this try. A clash
                                    ' sends the tile back without touching Enabled.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle9_6.Top = ctrl.Top
                                        triangle9_6.Left = ctrl.Left - 30
                                        triangle9_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this try and is neither reset nor
                                        ' read in this handler, so it stays 1 through later
                                        ' releases.
                                        gauche = 1
                                    Else
                                        triangle9_6.Top = triangle9_1.Top
                                        triangle9_6.Left = triangle9_1.Left
                                        Exit Sub
                                    End If


                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' Next neighbour for a left placement: a placed tile exactly 30 px further left, whose
            ' face suffixed d must have colour 2 or 4. Its value goes to chiffre3d and meets this
            ' tile's 4 in row 2.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle9_6.Left - 30) = ctrl2.Left And triangle9_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle9_6.Top = triangle9_1.Top
                                            triangle9_6.Left = triangle9_1.Left
                                            triangle9_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same above-neighbour test as in the first try. The value is again stored in
            ' chiffre4b, this time flagged by trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Me.Panel1.Controls


                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If (triangle9_6.Top - 53) = ctrl3.Top And triangle9_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle9_6.Top = triangle9_1.Top
                                            triangle9_6.Left = triangle9_1.Left
                                            triangle9_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap test over even tiles, again skipping triangle9_6 itself. It runs before
            ' the form, so a rejected position opens no form.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle9_6.Top = ctrl4.Top And triangle9_6.Left = ctrl4.Left And ctrl4.Name <> "triangle9_6" Then
                                    triangle9_6.Enabled = True
                                    triangle9_6.Top = triangle9_1.Top
                                    triangle9_6.Left = triangle9_1.Left
                                    triangle9_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for a left placement: row 1 pairs chiffre2g with 5, row 2 pairs chiffre3d with
            ' 4, and row 3 pairs chiffre4b with 9. The ordering rules per operation are the same
            ' as in the first form.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g 2 and chiffre1d 5 put 5 first and 2 second under the
                    ' minus sign.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' génère un nombre aléatoire
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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

                ' ligne 2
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
                        ' génère un nombre aléatoire
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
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
                ' ligne 3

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
                        ' génère un nombre aléatoire
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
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

                ' Rows with no neighbour are blanked and locked the same way as in the first form,
                ' keyed on trd2 and trh2.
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

                ' The text for row 1 is always set here, and for rows 2 and 3 only when their
                ' neighbour matched.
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


        ' Third try, reached only when neither side snap happened: put the tile 53 px below a
        ' placed odd tile, so that tile's face suffixed b meets this tile's 9.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle9_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The 53 px offset is built into the vertical test. An anchor at
                                ' Top 200 needs a drop Top from 243 to 263, and the tile lands at
                                ' Top 253 in the anchor's column.
                                If triangle9_6.Top - ctrl.Top - 53 <= 10 And triangle9_6.Top - ctrl.Top - 53 >= -10 And (triangle9_6.Left - ctrl.Left) <= 10 And (triangle9_6.Left - ctrl.Left) >= -10 Then
                                    ' Colours 3 and 4 accept the anchor face in this try. The
                                    ' value goes to chiffre2b for row 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle9_6.Top = ctrl.Top + 53
                                        triangle9_6.Left = ctrl.Left
                                        triangle9_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle9_6.Top = triangle9_1.Top
                                        triangle9_6.Left = triangle9_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour for a placement below: a placed tile exactly 30 px to the left, whose
            ' face suffixed d must have colour 2 or 4. Its value goes to chiffre3d and meets this
            ' tile's 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Me.Panel1.Controls


                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle9_6.Left - 30) = ctrl2.Left And triangle9_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle9_6.Top = triangle9_1.Top
                                            triangle9_6.Left = triangle9_1.Left
                                            triangle9_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right neighbour for a placement below: a placed tile exactly 30 px to the right,
            ' whose face suffixed g must have colour 1 or 4. Its value is stored in chiffre4g
            ' under trh3, so row 3 of this form pairs it with 5 rather than with 9.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If (triangle9_6.Left + 30) = ctrl3.Left And triangle9_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle9_6.Top = triangle9_1.Top
                                            triangle9_6.Left = triangle9_1.Left
                                            triangle9_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap test again. A match here undoes a snap below an anchor and leaves before the
            ' form and the counter.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle9_6.Top = ctrl4.Top And triangle9_6.Left = ctrl4.Left And ctrl4.Name <> "triangle9_6" Then
                                    triangle9_6.Enabled = True
                                    triangle9_6.Top = triangle9_1.Top
                                    triangle9_6.Left = triangle9_1.Left
                                    triangle9_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for a placement below: row 1 pairs chiffre2b with 9, row 2 pairs chiffre3d with
            ' 4, and row 3 pairs chiffre4g with 5.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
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
                    ' As in the other forms, Int of 2 * Rnd() + 1 yields 1 or 2 and picks the
                    ' factor order for this row.
                    mul = Int((2 * Rnd()) + 1)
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

                ' ligne 2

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
                        ' génère un nombre aléatoire
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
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
                ' ligne 3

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
                        ' génère un nombre aléatoire
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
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
                ' Rows without a neighbour are blanked and locked as in the other two forms, keyed
                ' on trd3 and trh3.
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

                ' The text from nombrechiffre is applied under the same row rules as in the other
                ' forms.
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

        ' Nothing snapped, for example after a drop far from every placed tile or below the height
        ' limit, so the tile goes back to triangle9_1's position. Drops rejected earlier never get
        ' here because they already returned the tile and left.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle9_6.Top = triangle9_1.Top
            triangle9_6.Left = triangle9_1.Left
        End If
        ' Only a placement that passed every check reaches this point. It adds one to
        ' compteurtriangle and shows the new count in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub

End Class
