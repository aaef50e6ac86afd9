' Handles the release of triangle24_4 on Panel1. A right click swaps it for triangle24_5, and any
' other button tries to snap it against a triangle already fixed on the panel, then checks its two
' remaining edges. Three placements are tried in order: to the right of a neighbour, to its left,
' then below it, and each runs only when the ones before it snapped nothing. Every edge is judged
' through shared fields: couleur1 or chiffre is filled with a side key before couleur_triangle or
' chiffrage is called, and couleur, chiffred, chiffreg or chiffreb is read back. A successful snap
' opens a calculseul form with one arithmetic row per matching pair of edges and raises the piece
' counter, while a colour clash or an overlap sends the piece back to triangle24_1's position.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle24_4. Button 2 returns right after the swap, and
    ''' every other button goes through the whole placement logic.
    ''' </summary>
    Private Sub triangle24_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle24_4.MouseUpEvent



        'Rotation du triangle avec clic droite
        If e.button = 2 Then
            ' Rotation hides this control and brings triangle24_5 forward in its place. The
            ' placement scan below does not run for triangle24_4.
            triangle24_4.Visible = False
            triangle24_5.Visible = True
            triangle24_5.BringToFront()
            Exit Sub
        End If


        ' Only button 1 clears _mouseDown, so a release with any other non-right button still
        ' snaps the piece but leaves the drag flag as it was.
        If e.button = 1 Then _mouseDown = False

        ' Nine shared flags, one set per placement (suffix 1, 2, 3): trg records that the
        ' anchoring edge snapped, and trd and trh record that a second and a third neighbour
        ' matched. They are cleared on every release so that an earlier drop cannot leak into this
        ' one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed digits of this piece's sides g, d and h. Each is the second operand of a form row.
        ' For example, the left placement pairs chiffre1d with the neighbour's g digit.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1h = 6

        ' First placement: the piece goes on the right of a fixed neighbour. Only names with
        ' suffix 1, 3 or 5 are built, for indices 1 to 61, and a name with no control is simply
        ' never matched below.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                ' The panel's whole control collection is walked once for each generated name (61
                ' × 3 walks), and the name test picks the control that carries it.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only disabled controls count as fixed pieces that can anchor. A drop is
                        ' considered only while the piece sits higher than socle1's top minus one
                        ' triangle height, so a lower drop snaps nowhere and is sent back at the
                        ' end of the handler.
                        If ctrl.Enabled = False And (triangle24_4.Top < (socle1.Top - triangle1_1.Height)) Then
                            ' Mid from character 9 removes the 8-letter prefix, so triangle12_3
                            ' gives the key coul12_3d for that neighbour's d side. The colour is
                            ' looked up for every fixed candidate, before the distance test, and
                            ' the test reads couleur right after the call.
                            couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Snap window of ±10 px around the spot 30 px right of the neighbour.
                            ' Example: for a neighbour at Left 200, Top 100, a drop at Left 236,
                            ' Top 95 gives offsets 6 and -5, so the piece snaps to Left 230, Top
                            ' 100.
                            If (triangle24_4.Top - ctrl.Top <= 10 And triangle24_4.Top - ctrl.Top >= -10 And triangle24_4.Left - (ctrl.Left + 30) <= 10 And triangle24_4.Left - (ctrl.Left + 30) >= -10) Then

                                ' The neighbour's d side must carry colour 3 or 4. Colour 4 passes
                                ' every side test in this handler (b needs 1, g needs 2, d needs
                                ' 3).
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffrage gets the same key as the colour lookup and its
                                    ' result is read from chiffred. That digit becomes the first
                                    ' operand of the form's first row.
                                    chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Position is set exactly rather than left inside the window,
                                    ' because the later neighbour and overlap checks compare
                                    ' coordinates with strict equality.
                                    triangle24_4.Top = ctrl.Top
                                    triangle24_4.Left = ctrl.Left + 30

                                    ' Every scan in this handler treats a disabled control as a
                                    ' fixed piece, so disabling here fixes this piece in place.
                                    triangle24_4.Enabled = False
                                    trg1 = 1

                               Else

                                    ' Colour clash: the piece goes to triangle24_1's position and
                                    ' the handler ends, so no form opens and the counter stays
                                    ' unchanged.
                                    triangle24_4.Top = triangle24_1.Top
                                    triangle24_4.Left = triangle24_1.Left

                                    Exit Sub


                               End If
                            End If

                        End If

                    End If

                Next

            Next
        Next


        ' Second edge of the right placement: a fixed piece with suffix 1, 3 or 5 whose Left is
        ' exactly 30 px further right on the same Top. Its g side meets this piece's d digit,
        ' chiffre1d.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                ' Exact equality holds only because the snap above placed the
                                ' piece precisely. A piece that is off by even one pixel is not a
                                ' neighbour and leaves trd1 at 0.
                                If (triangle24_4.Left + 30) = ctrl2.Left And triangle24_4.Top = ctrl2.Top Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                               Else

                                        ' A g side that is neither 2 nor 4 undoes the snap.
                                        ' Position returns to triangle24_1 and Enabled goes back
                                        ' to True, so the piece no longer counts as fixed.
                                        triangle24_4.Top = triangle24_1.Top
                                        triangle24_4.Left = triangle24_1.Left
                                        triangle24_4.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next
                Next
            Next

        End If


        ' Third edge: a fixed piece exactly 53 px higher at the same Left. Its b side must carry
        ' colour 1 or 4, and its digit, kept in chiffre4b, meets this piece's chiffre1h.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If (triangle24_4.Top - 53) = ctrl3.Top And triangle24_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                              Else

                                        triangle24_4.Top = triangle24_1.Top
                                        triangle24_4.Left = triangle24_1.Left
                                        triangle24_4.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next
                Next
            Next

        End If

        ' Overlap rejection over suffixes 2, 4 and 6. A fixed piece of that group sitting on
        ' exactly the same Top and Left sends this one home. The piece's own name is excluded
        ' because it belongs to the group and may now be disabled. This check runs before the form
        ' opens, so a rejected drop shows nothing and does not count.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle24_4.Top = ctrl4.Top And triangle24_4.Left = ctrl4.Left And ctrl4.Name <> "triangle24_4" Then

                                triangle24_4.Enabled = True

                                triangle24_4.Top = triangle24_1.Top
                                triangle24_4.Left = triangle24_1.Left
                                triangle24_4.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If

                Next
            Next
        Next

        ' Form for the right placement. Row 1 is chiffre2d against chiffre1g, row 2 is chiffre3g
        ' against chiffre1d, and row 3 is chiffre4b against chiffre1h. operation chooses the sign
        ' of all rows alike.
        If trg1 = 1 Then

            ' A new calculseul form is created for each successful drop. Show returns at once, so
            ' the texts below are filled in while the form is already visible.
            Dim Frm As New calculseul

            Frm.Show()

            ' Addition keeps the fixed order: the neighbour's digit first, then this piece's
            ' digit.
            If operation = 1 Then
                Frm.chiffre1.Text = chiffre2d
                Frm.chiffre2.Text = chiffre1g
                Frm.signe1.Text = "+"

          ElseIf operation = 2 Then

                ' Subtraction puts the operand that compares greater first. On a tie the Else
                ' branch puts chiffre1g first. Example: chiffre2d 3 against chiffre1g 9 shows 9 -
                ' 3.
                If chiffre2d > chiffre1g Then
                    Frm.chiffre1.Text = chiffre2d
                    Frm.chiffre2.Text = chiffre1g
              Else
                    Frm.chiffre1.Text = chiffre1g
                    Frm.chiffre2.Text = chiffre2d
                End If

                Frm.signe1.Text = "-"

          ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Because Rnd is in [0, 1), Int(2 * Rnd() + 1)
                ' is 1 or 2. For example, Rnd 0.7 gives Int(2.4) = 2, which swaps the operands, so
                ' the factor order of a product is random.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    Frm.chiffre1.Text = chiffre2d
                    Frm.chiffre2.Text = chiffre1g
              Else
                    Frm.chiffre1.Text = chiffre1g
                    Frm.chiffre2.Text = chiffre2d
                End If

                Frm.signe1.Text = "x"

          ElseIf operation = 4 Then

                ' Division, shown as ":", uses the same greater-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    Frm.chiffre1.Text = chiffre2d
                    Frm.chiffre2.Text = chiffre1g
              Else
                    Frm.chiffre1.Text = chiffre1g
                    Frm.chiffre2.Text = chiffre2d
                End If
                Frm.signe1.Text = ":"

            End If

            ' Row 2 is filled only when the right-hand neighbour matched, using the same four sign
            ' rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    Frm.chiffre3.Text = chiffre3g
                    Frm.chiffre4.Text = chiffre1d
                    Frm.signe2.Text = "+"

            ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        Frm.chiffre3.Text = chiffre3g
                        Frm.chiffre4.Text = chiffre1d
                Else
                        Frm.chiffre3.Text = chiffre1d
                        Frm.chiffre4.Text = chiffre3g
                    End If
                    Frm.signe2.Text = "-"

            ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Frm.chiffre3.Text = chiffre3g
                        Frm.chiffre4.Text = chiffre1d
                Else
                        Frm.chiffre3.Text = chiffre1d
                        Frm.chiffre4.Text = chiffre3g
                    End If

                    Frm.signe2.Text = "x"

            ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        Frm.chiffre3.Text = chiffre3g
                        Frm.chiffre4.Text = chiffre1d
                Else
                        Frm.chiffre3.Text = chiffre1d
                        Frm.chiffre4.Text = chiffre3g
                    End If
                    Frm.signe2.Text = ":"


                End If
            End If

            ' Row 3 is filled only when the upper neighbour matched. chiffre4b is written by this
            ' drop only when trh1 is 1, so a value left from an earlier drop is never shown.
            If trh1 = 1 Then
                If operation = 1 Then
                    Frm.chiffre5.Text = chiffre4b
                    Frm.chiffre6.Text = chiffre1h
                    Frm.signe3.Text = "+"

            ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        Frm.chiffre5.Text = chiffre4b
                        Frm.chiffre6.Text = chiffre1h
                Else
                        Frm.chiffre5.Text = chiffre1h
                        Frm.chiffre6.Text = chiffre4b
                    End If
                    Frm.signe3.Text = "-"

            ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Frm.chiffre5.Text = chiffre4b
                        Frm.chiffre6.Text = chiffre1h
                Else
                        Frm.chiffre5.Text = chiffre1h
                        Frm.chiffre6.Text = chiffre4b
                    End If

                    Frm.signe3.Text = "x"

            ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        Frm.chiffre5.Text = chiffre4b
                        Frm.chiffre6.Text = chiffre1h
                Else
                        Frm.chiffre5.Text = chiffre1h
                        Frm.chiffre6.Text = chiffre4b
                    End If
                    Frm.signe3.Text = ":"


                End If

            End If

            ' A row without a matching neighbour is blanked with "/" and its result box is
            ' disabled, so only real pairs can be answered.
            If trd1 = 0 Then
                Frm.chiffre3.Text = "/"
                Frm.chiffre4.Text = "/"
                Frm.resultat2.Text = "/"
                Frm.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                Frm.chiffre5.Text = "/"
                Frm.chiffre6.Text = "/"
                Frm.resultat3.Text = "/"
                Frm.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra rows are missing. Either one of them
            ' keeps it active.
            If trd1 = 0 And trh1 = 0 Then
                Frm.total.Text = "/"
                Frm.total.Enabled = False
            End If

            ' When chiffremultiple is 1, both operand labels of each shown row get nombrechiffre
            ' followed by " x". m1 and m2 are always set, and m3 to m6 only for rows that matched.
            If chiffremultiple = 1 Then
                Frm.m1.Text = nombrechiffre & " x"
                Frm.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    Frm.m3.Text = nombrechiffre & " x"
                    Frm.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    Frm.m5.Text = nombrechiffre & " x"
                    Frm.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If


        ' Second placement, tried only when the first snapped nothing: the piece goes 30 px left
        ' of a fixed neighbour, with the same height guard and ±10 px window. The neighbour's g
        ' side must carry colour 2 or 4, and its digit meets this piece's chiffre1d.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And (triangle24_4.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: for a neighbour at Left 200, the target Left is 170, so
                                ' drops from Left 160 to 180 snap if their Top is within 10 px of
                                ' the neighbour's.
                                If (triangle24_4.Top - ctrl.Top <= 10 And triangle24_4.Top - ctrl.Top >= -10 And triangle24_4.Left - (ctrl.Left - 30) <= 10 And triangle24_4.Left - (ctrl.Left - 30) >= -10) Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle24_4.Top = ctrl.Top
                                        triangle24_4.Left = ctrl.Left - 30

                                        triangle24_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this placement and is not among
                                        ' the flags cleared at the start, so it stays 1 over later
                                        ' releases.
                                        gauche = 1

                                    Else

                                        triangle24_4.Top = triangle24_1.Top
                                        triangle24_4.Left = triangle24_1.Left

                                        Exit Sub


                                    End If
                                End If

                            End If

                        End If

                    Next

                Next
            Next

            ' Remaining edges of the left placement. A fixed piece 30 px further left must show
            ' colour 3 or 4 on its d side (chiffre3d, meets chiffre1g). A piece 53 px higher must
            ' show 1 or 4 on its b side (chiffre4b, meets chiffre1h).
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    ' Strict equality again relies on the exact snap done just
                                    ' above.
                                    If (triangle24_4.Left - 30) = ctrl2.Left And triangle24_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                   Else

                                            triangle24_4.Top = triangle24_1.Top
                                            triangle24_4.Left = triangle24_1.Left
                                            triangle24_4.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next
                Next

            End If

            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    ' chiffre4b and chiffre3d are shared with other placements.
                                    ' Only one placement runs per release, and each row is shown
                                    ' only under its own flag, so the form always gets this drop's
                                    ' digits.
                                    If (triangle24_4.Top - 53) = ctrl3.Top And triangle24_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                  Else

                                            triangle24_4.Top = triangle24_1.Top
                                            triangle24_4.Left = triangle24_1.Left
                                            triangle24_4.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next
                Next

            End If

            ' Same overlap rejection as in the first placement, applied at the new position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle24_4.Top = ctrl4.Top And triangle24_4.Left = ctrl4.Left And ctrl4.Name <> "triangle24_4" Then

                                    triangle24_4.Enabled = True

                                    triangle24_4.Top = triangle24_1.Top
                                    triangle24_4.Left = triangle24_1.Left
                                    triangle24_4.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next
            Next

            ' Form for the left placement. Row 1 is chiffre2g against chiffre1d, row 2 is
            ' chiffre3d against chiffre1g, and row 3 is chiffre4b against chiffre1h.
            If trg2 = 1 Then

                Dim Frm As New calculseul

                Frm.Show()

                If operation = 1 Then
                    Frm.chiffre1.Text = chiffre2g
                    Frm.chiffre2.Text = chiffre1d
                    Frm.signe1.Text = "+"

              ElseIf operation = 2 Then

                    ' Greater-first order. For example, chiffre2g 7 against chiffre1d 4 shows 7 -
                    ' 4.
                    If chiffre2g > chiffre1d Then
                        Frm.chiffre1.Text = chiffre2g
                        Frm.chiffre2.Text = chiffre1d
                  Else
                        Frm.chiffre1.Text = chiffre1d
                        Frm.chiffre2.Text = chiffre2g
                    End If

                    Frm.signe1.Text = "-"

              ElseIf operation = 3 Then
                    ' A random swap of factor order, as in the first placement.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Frm.chiffre1.Text = chiffre2g
                        Frm.chiffre2.Text = chiffre1d
                  Else
                        Frm.chiffre1.Text = chiffre1d
                        Frm.chiffre2.Text = chiffre2g
                    End If

                    Frm.signe1.Text = "x"

              ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        Frm.chiffre1.Text = chiffre2g
                        Frm.chiffre2.Text = chiffre1d
                  Else
                        Frm.chiffre1.Text = chiffre1d
                        Frm.chiffre2.Text = chiffre2g
                    End If
                    Frm.signe1.Text = ":"

                End If

                ' Row 2 exists only when the far-left neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        Frm.chiffre3.Text = chiffre3d
                        Frm.chiffre4.Text = chiffre1g
                        Frm.signe2.Text = "+"

                ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            Frm.chiffre3.Text = chiffre3d
                            Frm.chiffre4.Text = chiffre1g
                    Else
                            Frm.chiffre3.Text = chiffre1g
                            Frm.chiffre4.Text = chiffre3d
                        End If
                        Frm.signe2.Text = "-"

                ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Frm.chiffre3.Text = chiffre3d
                            Frm.chiffre4.Text = chiffre1g

                    Else
                            Frm.chiffre3.Text = chiffre1g
                            Frm.chiffre4.Text = chiffre3d

                        End If

                        Frm.signe2.Text = "x"

                ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            Frm.chiffre3.Text = chiffre3d
                            Frm.chiffre4.Text = chiffre1g

                    Else
                            Frm.chiffre3.Text = chiffre1g
                            Frm.chiffre4.Text = chiffre3d

                        End If
                        Frm.signe2.Text = ":"

                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        Frm.chiffre5.Text = chiffre4b
                        Frm.chiffre6.Text = chiffre1h
                        Frm.signe3.Text = "+"

                ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            Frm.chiffre5.Text = chiffre4b
                            Frm.chiffre6.Text = chiffre1h
                    Else
                            Frm.chiffre5.Text = chiffre1h
                            Frm.chiffre6.Text = chiffre4b
                        End If
                        Frm.signe3.Text = "-"

                ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Frm.chiffre5.Text = chiffre4b
                            Frm.chiffre6.Text = chiffre1h
                    Else
                            Frm.chiffre5.Text = chiffre1h
                            Frm.chiffre6.Text = chiffre4b
                        End If

                        Frm.signe3.Text = "x"

                ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            Frm.chiffre5.Text = chiffre4b
                            Frm.chiffre6.Text = chiffre1h
                    Else
                            Frm.chiffre5.Text = chiffre1h
                            Frm.chiffre6.Text = chiffre4b
                        End If
                        Frm.signe3.Text = ":"

                    End If

                End If

                ' Missing rows are blanked and locked, as for the right placement.
                If trd2 = 0 Then
                    Frm.chiffre3.Text = "/"
                    Frm.chiffre4.Text = "/"
                    Frm.resultat2.Text = "/"
                    Frm.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    Frm.chiffre5.Text = "/"
                    Frm.chiffre6.Text = "/"
                    Frm.resultat3.Text = "/"
                    Frm.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    Frm.total.Text = "/"
                    Frm.total.Enabled = False
                End If

                ' Multiplier prefixes for the shown rows only.
                If chiffremultiple = 1 Then
                    Frm.m1.Text = nombrechiffre & " x"
                    Frm.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        Frm.m3.Text = nombrechiffre & " x"
                        Frm.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        Frm.m5.Text = nombrechiffre & " x"
                        Frm.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If

        End If

        ' Third placement, only when neither side placement snapped: the piece goes 53 px below a
        ' fixed neighbour at the same Left. That neighbour's b side must carry colour 1 or 4, and
        ' its digit goes to chiffre2b to meet this piece's chiffre1h.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And (triangle24_4.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The window is centred on the neighbour's Top + 53. A neighbour
                                ' at Top 100, Left 200 catches drops with Top 143 to 163 and Left
                                ' 190 to 210, and snaps them to Top 153, Left 200.
                                If (triangle24_4.Top - ctrl.Top - 53 <= 10 And triangle24_4.Top - ctrl.Top - 53 >= -10 And triangle24_4.Left - ctrl.Left <= 10 And triangle24_4.Left - ctrl.Left >= -10) Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle24_4.Top = ctrl.Top + 53
                                        triangle24_4.Left = ctrl.Left
                                        triangle24_4.Enabled = False
                                        trg3 = 1

                               Else

                                        triangle24_4.Top = triangle24_1.Top
                                        triangle24_4.Left = triangle24_1.Left

                                        Exit Sub


                               End If
                                End If

                            End If

                        End If

                    Next

                Next
            Next



            ' Side neighbours for the lower placement. One 30 px left must show colour 3 or 4 on
            ' its d side (chiffre3d, meets chiffre1g). A clash on either side undoes the snap and
            ' re-enables the piece.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If (triangle24_4.Left - 30) = ctrl2.Left And triangle24_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                 Else
                                            triangle24_4.Top = triangle24_1.Top
                                            triangle24_4.Left = triangle24_1.Left
                                            triangle24_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next
                Next

            End If

            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' Here trh3 records the right-hand neighbour, 30 px right on
                                    ' the same Top, whose g side must be 2 or 4. Its digit goes to
                                    ' chiffre4g, which is not an upper neighbour as in the other
                                    ' placements.
                                    If (triangle24_4.Left + 30) = ctrl3.Left And triangle24_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                              Else
                                            triangle24_4.Top = triangle24_1.Top
                                            triangle24_4.Left = triangle24_1.Left
                                            triangle24_4.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next
                Next

            End If

            ' The overlap rejection is applied once more, after both side checks.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle24_4.Top = ctrl4.Top And triangle24_4.Left = ctrl4.Left And ctrl4.Name <> "triangle24_4" Then

                                    triangle24_4.Enabled = True

                                    triangle24_4.Top = triangle24_1.Top
                                    triangle24_4.Left = triangle24_1.Left
                                    triangle24_4.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next
            Next

            ' Form for the lower placement. Row 1 is chiffre2b against chiffre1h, row 2 is
            ' chiffre3d against chiffre1g, and row 3 is chiffre4g against chiffre1d.
            If trg3 = 1 Then

                Dim Frm As New calculseul

                Frm.Show()

                If operation = 1 Then
                    Frm.chiffre1.Text = chiffre2b
                    Frm.chiffre2.Text = chiffre1h
                    Frm.signe1.Text = "+"

              ElseIf operation = 2 Then

                    ' Greater-first order. For example, chiffre2b 2 against chiffre1h 6 shows 6 -
                    ' 2.
                    If chiffre2b > chiffre1h Then
                        Frm.chiffre1.Text = chiffre2b
                        Frm.chiffre2.Text = chiffre1h
                  Else
                        Frm.chiffre1.Text = chiffre1h
                        Frm.chiffre2.Text = chiffre2b
                    End If

                    Frm.signe1.Text = "-"

              ElseIf operation = 3 Then
                    ' Factor order is random here too.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Frm.chiffre1.Text = chiffre2b
                        Frm.chiffre2.Text = chiffre1h
                  Else
                        Frm.chiffre1.Text = chiffre1h
                        Frm.chiffre2.Text = chiffre2b
                    End If

                    Frm.signe1.Text = "x"

              ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        Frm.chiffre1.Text = chiffre2b
                        Frm.chiffre2.Text = chiffre1h
                  Else
                        Frm.chiffre1.Text = chiffre1h
                        Frm.chiffre2.Text = chiffre2b
                    End If
                    Frm.signe1.Text = ":"

                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        Frm.chiffre3.Text = chiffre3d
                        Frm.chiffre4.Text = chiffre1g
                        Frm.signe2.Text = "+"

                ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            Frm.chiffre3.Text = chiffre3d
                            Frm.chiffre4.Text = chiffre1g
                    Else
                            Frm.chiffre3.Text = chiffre1g
                            Frm.chiffre4.Text = chiffre3d
                        End If
                        Frm.signe2.Text = "-"

                ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Frm.chiffre3.Text = chiffre3d
                            Frm.chiffre4.Text = chiffre1g

                    Else
                            Frm.chiffre3.Text = chiffre1g
                            Frm.chiffre4.Text = chiffre3d

                        End If

                        Frm.signe2.Text = "x"

                ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            Frm.chiffre3.Text = chiffre3d
                            Frm.chiffre4.Text = chiffre1g

                    Else
                            Frm.chiffre3.Text = chiffre1g
                            Frm.chiffre4.Text = chiffre3d

                        End If
                        Frm.signe2.Text = ":"

                    End If
                End If

                ' Row 3 in this placement comes from the right-hand neighbour's g digit.
                If trh3 = 1 Then
                    If operation = 1 Then
                        Frm.chiffre5.Text = chiffre4g
                        Frm.chiffre6.Text = chiffre1d
                        Frm.signe3.Text = "+"

                ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            Frm.chiffre5.Text = chiffre4g
                            Frm.chiffre6.Text = chiffre1d
                    Else
                            Frm.chiffre5.Text = chiffre1d
                            Frm.chiffre6.Text = chiffre4g
                        End If
                        Frm.signe3.Text = "-"

                ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Frm.chiffre5.Text = chiffre4g
                            Frm.chiffre6.Text = chiffre1d

                    Else
                            Frm.chiffre5.Text = chiffre1d
                            Frm.chiffre6.Text = chiffre4g

                        End If

                        Frm.signe3.Text = "x"

                ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            Frm.chiffre5.Text = chiffre4g
                            Frm.chiffre6.Text = chiffre1d

                    Else
                            Frm.chiffre5.Text = chiffre1d
                            Frm.chiffre6.Text = chiffre4g

                        End If
                        Frm.signe3.Text = ":"

                    End If
                End If

                ' Blank and lock the rows whose neighbour did not match.
                If trd3 = 0 Then
                    Frm.chiffre3.Text = "/"
                    Frm.chiffre4.Text = "/"
                    Frm.resultat2.Text = "/"
                    Frm.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    Frm.chiffre5.Text = "/"
                    Frm.chiffre6.Text = "/"
                    Frm.resultat3.Text = "/"
                    Frm.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    Frm.total.Text = "/"
                    Frm.total.Enabled = False
                End If

                ' Multiplier prefixes follow trd3 and trh3, the flags of this placement.
                If chiffremultiple = 1 Then
                    Frm.m1.Text = nombrechiffre & " x"
                    Frm.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        Frm.m3.Text = nombrechiffre & " x"
                        Frm.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        Frm.m5.Text = nombrechiffre & " x"
                        Frm.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' Nothing snapped, either because the drop was too low or no fixed piece was within reach.
        ' The piece returns to triangle24_1's position, and Enabled needs no reset because no
        ' placement disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle24_4.Top = triangle24_1.Top
            triangle24_4.Left = triangle24_1.Left

        End If

        ' Only a release that snapped and passed the overlap check reaches this point with a flag
        ' set. Every rejection above returns early, so compteurtriangle grows by exactly one per
        ' accepted drop and its value is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
