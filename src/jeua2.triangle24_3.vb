' Handles the mouse release on one triangle piece. Button 2 swaps the piece for its alternate
' image, and otherwise the code tries to snap it against a placed piece on Panel1. It makes up to
' three attempts in a fixed order: next to a piece on its left, then next to a piece on its right,
' then on top of a piece below. Each attempt reads a colour code through couleur_triangle and a
' side number through chiffrage, and both hand their input and output through shared form fields
' (couleur1/couleur, chiffre/chiffred/chiffreg/chiffreh). Once an anchor is found, neighbours on
' the other sides must sit at exact offsets and carry accepted colours. Any mismatch or overlap
' sends the piece back to triangle24_2's position. A surviving placement fills a new calculseul
' form with up to three operand rows chosen by operation, and bumps the placement counter.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle24_3. Each Exit Sub below leaves the piece where
    ''' that branch put it and also skips the counter update at the end, so only a release that
    ''' passes every scan counts as a placement.
    ''' </summary>
    Private Sub triangle24_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle24_3.MouseUpEvent
        ' Button 2 swaps this piece for triangle24_4. The handler leaves here, so the placement
        ' scans below do not run.
        If e.button = 2 Then
            triangle24_3.Visible = False
            triangle24_4.Visible = True
            ' Brings the alternate image above any overlapping controls in the same container so
            ' it is the one that shows.
            triangle24_4.BringToFront()
            Exit Sub


        End If

        ' Button 1 ends the drag by clearing _mouseDown. Button values other than 1 and 2 fall
        ' through to the scans without touching that flag.
        If e.button = 1 Then


            _mouseDown = False


        End If
        ' The nine side flags live outside this method. They are cleared on each release so that
        ' matches from the previous drop cannot leak into the form filling and counter checks
        ' further down.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own numbers. chiffre1g is paired with a neighbour's d-side number, chiffre1d
        ' with a g-side number and chiffre1b with an h-side number when the calculseul rows are
        ' filled.
        chiffre1g = 6
        chiffre1d = 4
        chiffre1b = 9

        ' First attempt: find a placed piece that triangle24_3 sits just to the right of. Names
        ' are built as triangleA_B for A from 1 to 61 and B = 2, 4 or 6, and each name is compared
        ' against every control in Panel1, giving 183 full passes over the panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only disabled pieces count as placed. The Top test keeps only anchors
                        ' whose top is more than one triangle1_1 height above socle1's top, so
                        ' pieces lower than that are ignored here.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight-letter prefix, so triangle12_4
                            ' gives couleur1 = "coul12_4d". couleur_triangle then reads couleur1
                            ' and leaves that side's colour code in couleur.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"


                            couleur_triangle()

                            ' The drop must land within 10 pixels of the spot 30 to the right of
                            ' the anchor. Example: an anchor at Top 100, Left 200 and a drop at
                            ' Top 107, Left 222 give differences 7 and 222 - 230 = -8, both inside
                            ' the window.
                            If triangle24_3.Top - ctrl.Top <= 10 And triangle24_3.Top - ctrl.Top >= -10 And triangle24_3.Left - (ctrl.Left + 30) <= 10 And triangle24_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' This side accepts codes 1 and 4, the g checks accept 2 or 4, and
                                ' the h checks accept 3 or 4. Code 4 is therefore accepted on
                                ' every side.
                                If couleur = 1 Or couleur = 4 Then


                                    ' chiffrage reads the same key from chiffre and leaves the
                                    ' d-side number in chiffred. That number is copied to
                                    ' chiffre2d before a later chiffrage call can overwrite the
                                    ' shared field.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates and disabling the piece mark
                                    ' it as placed. The scan keeps running, so a later candidate
                                    ' is judged against this snapped position, and one with the
                                    ' wrong colour can still send the piece back.
                                    triangle24_3.Top = ctrl.Top
                                    triangle24_3.Left = ctrl.Left + 30
                                    triangle24_3.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A colour mismatch on the anchor returns the piece to
                                    ' triangle24_2's position and leaves, so no calculseul form
                                    ' opens and the counter stays unchanged.
                                    triangle24_3.Top = triangle24_2.Top
                                    triangle24_3.Left = triangle24_2.Left

                                    Exit Sub



                                End If
                            End If


                        End If


                    End If



                Next

            Next

        Next

        ' With an anchor on the left, the right side is checked. Exact coordinates are used
        ' instead of the 10-pixel window because triangle24_3 now sits at snapped values.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            ' Unlike the anchor scan, the neighbour scans apply no height limit
                            ' relative to socle1; any disabled piece is considered.
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()


                                ' Example: after a snap to Left 230, a placed piece at Left 260
                                ' with the same Top is the right-hand neighbour.
                                If triangle24_3.Left + 30 = ctrl2.Left And triangle24_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                        chiffrage()
                                        ' chiffreg holds the neighbour's g-side number left by
                                        ' chiffrage. It is kept in chiffre3g for the second
                                        ' calculseul row.
                                        chiffre3g = chiffreg


                                        trd1 = 1
                                    Else

                                        ' The snap already disabled the piece, so it is re-enabled
                                        ' as well as moved back. Otherwise the scans, which only
                                        ' consider disabled controls, would treat it as placed on
                                        ' later drops.
                                        triangle24_3.Top = triangle24_2.Top
                                        triangle24_3.Left = triangle24_2.Left
                                        triangle24_3.Enabled = True
                                        Exit Sub



                                    End If

                                End If


                            End If
                        End If

                    Next
                Next
            Next

        End If
        ' Below check: a placed piece exactly 53 pixels lower at the same Left must have an h
        ' colour of 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"

                                couleur_triangle()

                                ' Example: with triangle24_3 snapped to Top 100, the piece below
                                ' must sit at Top 153 and the same Left.
                                If triangle24_3.Top + 53 = ctrl3.Top And triangle24_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"

                                        chiffrage()
                                        ' The lower neighbour's number goes to chiffre4h and feeds
                                        ' the third calculseul row.
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        triangle24_3.Top = triangle24_2.Top
                                        triangle24_3.Left = triangle24_2.Left
                                        triangle24_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If


                    Next
                Next
            Next
        End If
        ' Overlap check over the odd-numbered names (_1, _3, _5). A disabled piece at exactly the
        ' same Top and Left means the spot is taken, so the piece is freed and sent back. The name
        ' test keeps triangle24_3, which is in this set and disabled after a snap, from matching
        ' itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle24_3.Top = ctrl4.Top And triangle24_3.Left = ctrl4.Left And ctrl4.Name <> "triangle24_3" Then
                                triangle24_3.Enabled = True
                                triangle24_3.Top = triangle24_2.Top
                                triangle24_3.Left = triangle24_2.Left
                                triangle24_3.Enabled = True
                                Exit Sub

                            End If


                        End If
                    End If


                Next
            Next
        Next


        ' A new calculseul form is created and shown for each successful placement. Its first row
        ' always pairs the anchor's chiffre2d with chiffre1g.
        If trg1 = 1 Then

            Dim calcul As New calculseul
            calcul.Show()


            ' operation picks the sign and the operand order. For 1 the order is kept, for 2 and 4
            ' the larger number goes first, and for 3 the order is random. Any other value leaves
            ' the first row's boxes unwritten here.
            If operation = 1 Then

                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' Example: chiffre2d 3 against chiffre1g 6 fails the test, so 6 goes first and the
                ' row reads 6 - 3. On a tie the else branch runs, which shows the same values.
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd is in [0, 1), so Int(2 * Rnd() + 1)
                ' is 1 or 2; for example, Rnd 0.73 gives Int(2.46) = 2, which swaps the order.
                Randomize()
                mul = CInt(Int(2 * Rnd() + 1))
                If mul = 1 Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If


                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, so 2 and 8 show as 8 : 2.
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = ":"


            End If

            ' The second row is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's chiffre3g with chiffre1d using the same per-operation ordering as the
            ' first row.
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
                    ' Each multiplication row draws its own random order, so rows in one form can
                    ' come out in different orders.
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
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
            ' The third row is filled only when the lower neighbour matched, pairing chiffre4h
            ' with chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then

                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then

                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h

                    End If
                    calcul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then

                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b

                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h

                    End If


                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then

                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h

                    End If
                    calcul.signe3.Text = ":"


                End If

            End If

            ' A row with no neighbour shows "/" in its operands and result, and its result box is
            ' disabled so it cannot be filled in.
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
            ' The total box is disabled only when both optional rows are missing. The first row
            ' always exists on this path, so at least one result remains.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False


            End If
            ' When chiffremultiple is 1, each filled row gets its m labels set to nombrechiffre
            ' followed by " x". m1 and m2 are always set here, and the others only for rows that
            ' matched.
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
        ' Second attempt, run only when no anchor was found on the left. The piece is placed just
        ' left of a resting piece, so the roles swap: the anchor's g side must be 2 or 4, and the
        ' snap uses ctrl.Left - 30.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The colour key ends in g this time because the anchor now
                                ' touches triangle24_3 with its other side.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"


                                couleur_triangle()

                                ' Example: an anchor at Left 200 and a drop at Left 165 give 165 -
                                ' 170 = -5, which is inside the window, so the piece snaps to Left
                                ' 170.
                                If triangle24_3.Top - ctrl.Top <= 10 And triangle24_3.Top - ctrl.Top >= -10 And triangle24_3.Left - (ctrl.Left - 30) <= 10 And triangle24_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' The anchor's g number is kept in chiffre2g for the first
                                        ' row of this attempt's form.
                                        chiffre2g = chiffreg
                                        triangle24_3.Top = ctrl.Top
                                        triangle24_3.Left = ctrl.Left - 30
                                        triangle24_3.Enabled = False
                                        ' gauche is set only on this path. This handler does not
                                        ' read it back.
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        ' A colour mismatch sends the piece back and leaves before
                                        ' the third attempt or the counter runs.
                                        triangle24_3.Top = triangle24_2.Top
                                        triangle24_3.Left = triangle24_2.Left

                                        Exit Sub



                                    End If
                                End If


                            End If


                        End If



                    Next

                Next

            Next

            ' On this path the opposite side is the left. A piece exactly 30 to the left at the
            ' same Top must have a d colour of 1 or 4, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()


                                    If triangle24_3.Left - 30 = ctrl2.Left And triangle24_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()
                                            chiffre3d = chiffred


                                            trd2 = 1
                                        Else

                                            ' The piece was disabled by the snap, so it is
                                            ' re-enabled along with the move back.
                                            triangle24_3.Top = triangle24_2.Top
                                            triangle24_3.Left = triangle24_2.Left
                                            triangle24_3.Enabled = True
                                            Exit Sub



                                        End If

                                    End If


                                End If
                            End If

                        Next
                    Next
                Next

            End If
            ' Same below check as in the first attempt, at Top + 53 with an h colour of 3 or 4; it
            ' fills chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"

                                    couleur_triangle()

                                    If triangle24_3.Top + 53 = ctrl3.Top And triangle24_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"

                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle24_3.Top = triangle24_2.Top
                                            triangle24_3.Left = triangle24_2.Left
                                            triangle24_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If


                        Next
                    Next
                Next
            End If
            ' Same overlap rule as after the first attempt. It runs even when trg2 is 0, where the
            ' piece was not snapped and an exact overlap is unlikely.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle24_3.Top = ctrl4.Top And triangle24_3.Left = ctrl4.Left And ctrl4.Name <> "triangle24_3" Then
                                    triangle24_3.Enabled = True
                                    triangle24_3.Top = triangle24_2.Top
                                    triangle24_3.Left = triangle24_2.Left
                                    triangle24_3.Enabled = True
                                    Exit Sub

                                End If


                            End If
                        End If


                    Next
                Next
            Next
            ' Rows for this attempt: chiffre2g with chiffre1d, then chiffre3d with chiffre1g, then
            ' chiffre4h with chiffre1b. The ordering rules per operation match the first attempt's
            ' form.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()


                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Subtraction puts the larger of chiffre2g and chiffre1d first; for example, 4
                    ' and 7 show as 7 - 4.
                    If chiffre2g > chiffre1d Then

                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g

                    End If
                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' The random draw gives 1 or 2 and decides whether chiffre2g or chiffre1d is
                    ' shown first.
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then

                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d

                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g

                    End If


                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then

                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g

                    End If
                    calcul.signe1.Text = ":"

                End If
                ' The second row depends on trd2, the left-hand neighbour found above.
                If trd2 = 1 Then
                    If operation = 1 Then

                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d

                        End If
                        calcul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then

                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g

                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d

                        End If


                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d

                        End If
                        calcul.signe2.Text = ":"


                    End If

                End If
                ' The third row depends on trh2, the lower neighbour found above.
                If trh2 = 1 Then
                    If operation = 1 Then

                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h

                        End If
                        calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then

                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b

                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h

                        End If


                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then

                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h

                        End If
                        calcul.signe3.Text = ":"


                    End If

                End If

                ' Missing rows are shown as "/" and their result boxes disabled, as in the first
                ' attempt.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                ' With neither optional row present, the total is shown as "/" and disabled.
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False


                End If

                ' The multiplier labels follow the same rule: the first row always, and the other
                ' rows only when their flag is 1.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' Third attempt, run only when neither side anchor was found: the piece goes on top of a
        ' resting piece, whose h colour must be 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"


                                couleur_triangle()

                                ' The window is centred 53 pixels above the anchor. Example: an
                                ' anchor at Top 200 and a drop at Top 150 give 150 - 200 + 53 = 3,
                                ' so the piece snaps to Top 147 at the anchor's Left.
                                If triangle24_3.Top - ctrl.Top + 53 <= 10 And triangle24_3.Top - ctrl.Top + 53 >= -10 And triangle24_3.Left - ctrl.Left <= 10 And triangle24_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        ' The anchor's h number is kept in chiffre2h and paired
                                        ' with chiffre1b in the first row.
                                        chiffre2h = chiffreh
                                        triangle24_3.Top = ctrl.Top - 53
                                        triangle24_3.Left = ctrl.Left
                                        triangle24_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        ' A colour mismatch returns the piece to triangle24_2's
                                        ' position and leaves.
                                        triangle24_3.Top = triangle24_2.Top
                                        triangle24_3.Left = triangle24_2.Left

                                        Exit Sub



                                    End If
                                End If


                            End If


                        End If



                    Next

                Next

            Next

            ' Left-neighbour check: a piece exactly 30 to the left at the same Top with a d colour
            ' of 1 or 4 gives chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()


                                    If triangle24_3.Left - 30 = ctrl2.Left And triangle24_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()
                                            chiffre3d = chiffred


                                            trd3 = 1
                                        Else

                                            triangle24_3.Top = triangle24_2.Top
                                            triangle24_3.Left = triangle24_2.Left
                                            triangle24_3.Enabled = True
                                            Exit Sub



                                        End If

                                    End If


                                End If
                            End If

                        Next
                    Next
                Next

            End If
            ' Right-neighbour check at Left + 30 with a g colour of 2 or 4. A match also sets trd3
            ' and keeps the number in chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"

                                    couleur_triangle()

                                    If triangle24_3.Left + 30 = ctrl3.Left And triangle24_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else
                                            triangle24_3.Top = triangle24_2.Top
                                            triangle24_3.Left = triangle24_2.Left
                                            triangle24_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If


                        Next
                    Next
                Next
            End If
            ' Same overlap rule over the odd-numbered names, excluding triangle24_3 itself.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle24_3.Top = ctrl4.Top And triangle24_3.Left = ctrl4.Left And ctrl4.Name <> "triangle24_3" Then
                                    triangle24_3.Enabled = True
                                    triangle24_3.Top = triangle24_2.Top
                                    triangle24_3.Left = triangle24_2.Left
                                    triangle24_3.Enabled = True
                                    Exit Sub

                                End If


                            End If
                        End If


                    Next
                Next
            Next
            ' Rows for this attempt: chiffre2h with chiffre1b, then chiffre3d with chiffre1g when
            ' trd3 is 1, then chiffre4h with chiffre1b when trh3 is 1.
            If trg3 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()


                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Subtraction puts the larger of chiffre2h and chiffre1b first; on a tie the
                    ' else branch shows chiffre1b first.
                    If chiffre2h > chiffre1b Then

                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h

                    End If
                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then

                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b

                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h

                    End If


                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then

                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h

                    End If
                    calcul.signe1.Text = ":"


                End If
                ' The second row is driven by trd3, which either side-neighbour check above can
                ' set.
                If trd3 = 1 Then
                    If operation = 1 Then

                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d

                        End If
                        calcul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then

                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g

                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d

                        End If


                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d

                        End If
                        calcul.signe2.Text = ":"

                    End If

                End If
                ' The third row is driven by trh3, which is cleared at the start of the handler.
                If trh3 = 1 Then

                    If operation = 1 Then

                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h

                        End If
                        calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then

                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b

                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h

                        End If


                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then

                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h

                        End If
                        calcul.signe3.Text = ":"


                    End If

                End If
                ' Missing rows again show "/" with disabled result boxes, and the total is
                ' disabled when both are missing.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False


                End If
                ' Multiplier labels for this attempt, using the trd3 and trh3 flags.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' Every failure leaves through Exit Sub before reaching this point. So any set anchor flag
        ' means the placement passed every check, and the shared counter goes up by one and is
        ' shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
        ' No anchor on any side: the piece returns to triangle24_2's position. This handler only
        ' disables it on a snap, so no re-enable is needed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle24_3.Top = triangle24_2.Top
            triangle24_3.Left = triangle24_2.Left


        End If

    End Sub
End Class
