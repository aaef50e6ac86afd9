' Handles the mouse release of the draggable picture triangle3_2 on Panel1. A button code of 2
' swaps it for triangle3_3. Any other release tests the piece against already placed pieces in
' three anchor positions, tried in turn: 30 pixels right of, 30 pixels left of, or 53 pixels below
' a disabled piece whose name ends in an odd index. Each anchor snaps the piece, then checks two
' more edges at exact offsets. An edge is accepted only when couleur_triangle leaves couleur at
' that edge's value or at 4. A mismatch, or an overlap with a placed even-index piece, sends the
' piece back to triangle3_1's position. Accepted edges feed numbers from chiffrage into a new
' calculseul form, paired with this piece's fixed values 1, 6 and 7 under the shared operation
' mode, and a successful placement bumps compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' At most one anchor flow completes per release: the second runs only when trg1 stayed 0, and
    ''' the third only when trg1 and trg2 both did. So at most one calculseul form opens. Every
    ''' rejection leaves through Exit Sub before the counter update at the end, so only a placement
    ''' whose tested edges all matched is counted.
    ''' </summary>
    Private Sub triangle3_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle3_2.MouseUpEvent

        ' Button code 2 is the right button in the VB6 mouse-button convention this ActiveX event
        ' reports. It hides this piece, shows triangle3_3 above the other controls and leaves
        ' before any placement test, so a right-button release never snaps or counts.
        If e.button = 2 Then

            triangle3_2.Visible = False
            triangle3_3.Visible = True
            triangle3_3.BringToFront()
            Exit Sub

        End If
        ' Only code 1 clears the shared _mouseDown flag. The placement tests below run for every
        ' code other than 2.
        If e.button = 1 Then

            _mouseDown = False

        End If
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers this piece puts on the calculseul form, each set against one number read
        ' from a neighbour. Which one depends on the anchor: for example, the first flow pairs
        ' chiffre1g with the anchor and chiffre1d with the right-hand neighbour.
        chiffre1g = 1
        chiffre1d = 6
        chiffre1h = 7
        ' First anchor search: names triangle1_1 to triangle61_5 with an odd index are looked up
        ' in Panel1.Controls, and a name with no control simply finds nothing. This piece's own
        ' name ends in 2, so it never appears in the odd-index scans.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                ' Each candidate name costs a full pass over Panel1.Controls, so this block walks
                ' the panel 61 x 3 times.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control is treated as a placed piece. The height test allows
                        ' anchoring only while this piece's Top is more than one triangle1_1
                        ' height above socle1's Top. Released lower, no anchor matches and the
                        ' piece is sent back at the end.
                        If ctrl.Enabled = False And triangle3_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the eight letters "triangle", so
                            ' triangle12_3 gives couleur1 = "coul12_3d". couleur1 is set just
                            ' before couleur_triangle is called and couleur is tested right after
                            ' it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            Call couleur_triangle()

                            ' Snap window of plus or minus 10 pixels on both axes, centred 30
                            ' pixels right of the placed piece. Example: placed piece at Left 100,
                            ' Top 200 and a release at Left 135, Top 205 give differences of 5 and
                            ' 5, so the piece snaps to Left 130, Top 200.
                            If triangle3_2.Top - ctrl.Top <= 10 And triangle3_2.Top - ctrl.Top >= -10 And (triangle3_2.Left - (ctrl.Left + 30) <= 10 And triangle3_2.Left - (ctrl.Left + 30) >= -10) Then

                                ' Only couleur 1 or 4 accepts this edge. Any other value rejects
                                ' the release even though the position fitted.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffre is set just before chiffrage is called and chiffred
                                    ' is read right after it, giving the anchor's number for the
                                    ' first form row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    Call chiffrage()

                                    chiffre2d = chiffred

                                    ' Snap exactly onto the anchor spot. The neighbour and overlap
                                    ' checks below compare exact coordinates and depend on this.
                                    triangle3_2.Top = ctrl.Top

                                    triangle3_2.Left = ctrl.Left + 30

                                    ' Disabling marks this piece as placed, the same state the
                                    ' scans use to recognise the other pieces.
                                    triangle3_2.Enabled = False

                                    ' The scan keeps running after a snap, so a later odd-index
                                    ' piece inside the window can still re-snap or reject.
                                    trg1 = 1

                                Else

                                    ' Colour mismatch: return to triangle3_1's position and stop,
                                    ' so no form opens and the counter is not touched.
                                    triangle3_2.Top = triangle3_1.Top
                                    triangle3_2.Left = triangle3_1.Left

                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second edge for the first anchor: a placed odd-index piece exactly 30 pixels to the
        ' right at the same Top, read with the "g" suffix.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                Call couleur_triangle()

                                ' Exact equality is enough because this piece was snapped to whole
                                ' anchor coordinates above.
                                If triangle3_2.Left + 30 = ctrl2.Left And triangle3_2.Top = ctrl2.Top Then

                                    ' Colour 2 or 4 accepts. Anything else sends the piece back,
                                    ' re-enables it and stops before the form and the counter.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        Call chiffrage()

                                        ' Becomes the second-row number, paired with chiffre1d on
                                        ' the form.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        triangle3_2.Top = triangle3_1.Top
                                        triangle3_2.Left = triangle3_1.Left
                                        triangle3_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' Third edge: a placed odd-index piece at the same Left and 53 pixels higher, read with
        ' the "b" suffix and accepted on colour 3 or 4.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                Call couleur_triangle()

                                If triangle3_2.Top - 53 = ctrl3.Top And triangle3_2.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        Call chiffrage()

                                        ' Becomes the third-row number, paired with chiffre1h.
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else

                                        triangle3_2.Top = triangle3_1.Top
                                        triangle3_2.Left = triangle3_1.Left
                                        triangle3_2.Enabled = True

                                        Exit Sub

                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check: a placed even-index piece at exactly this piece's position means the spot
        ' is taken, so the piece is sent back. This piece is now disabled and at its own
        ' coordinates, so the name test stops it matching itself. When no anchor matched, the
        ' comparison uses the release position.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle3_2.Top = ctrl4.Top And triangle3_2.Left = ctrl4.Left And ctrl4.Name <> "triangle3_2" Then

                                triangle3_2.Enabled = True

                                triangle3_2.Top = triangle3_1.Top
                                triangle3_2.Left = triangle3_1.Left
                                triangle3_2.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If
                Next
            Next
        Next

        ' Build the exercise form only for the first anchor. The form is shown first and its
        ' labels are then filled in place.
        If trg1 = 1 Then

            Dim face1g As New calculseul
            face1g.Show()

            ' operation picks the sign: 1 is +, 2 is -, 3 is x and 4 is :. Any other value leaves
            ' the first row's labels as the new form set them.
            If operation = 1 Then

                face1g.chiffre1.Text = chiffre2d
                face1g.chiffre2.Text = chiffre1g
                face1g.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' Subtraction puts the larger value first so the shown difference is not negative.
                ' With chiffre2d 4 and chiffre1g 1 the row reads 4 - 1.
                If chiffre2d > chiffre1g Then

                    face1g.chiffre1.Text = chiffre2d
                    face1g.chiffre2.Text = chiffre1g

                Else

                    face1g.chiffre1.Text = chiffre1g
                    face1g.chiffre2.Text = chiffre2d

                End If

                face1g.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer. Rnd returns from 0 up to but not
                ' including 1, so Int(2 * Rnd() + 1) is 1 or 2: Rnd 0.3 gives 1.6, so 1 puts the
                ' neighbour's number first; Rnd 0.7 gives 2.4, so 2 puts this piece's number
                ' first.
                Randomize()

                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then

                    face1g.chiffre1.Text = chiffre2d
                    face1g.chiffre2.Text = chiffre1g

                Else

                    face1g.chiffre1.Text = chiffre1g
                    face1g.chiffre2.Text = chiffre2d

                End If

                face1g.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then

                    face1g.chiffre1.Text = chiffre2d
                    face1g.chiffre2.Text = chiffre1g

                Else

                    face1g.chiffre1.Text = chiffre1g
                    face1g.chiffre2.Text = chiffre2d

                End If

                face1g.signe1.Text = ":"

            End If
            ' Second row only when the right-hand neighbour matched: chiffre3g against chiffre1d,
            ' ordered by the same rules per operation.
            If trd1 = 1 Then

                If operation = 1 Then

                    face1g.chiffre3.Text = chiffre3g
                    face1g.chiffre4.Text = chiffre1d
                    face1g.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        face1g.chiffre3.Text = chiffre3g
                        face1g.chiffre4.Text = chiffre1d

                    Else

                        face1g.chiffre3.Text = chiffre1d
                        face1g.chiffre4.Text = chiffre3g

                    End If

                    face1g.signe2.Text = "-"

                ElseIf operation = 3 Then

                    ' Same 1-or-2 coin flip as the first row, drawn separately, so rows can come
                    ' out in different orders.
                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        face1g.chiffre3.Text = chiffre3g
                        face1g.chiffre4.Text = chiffre1d

                    Else

                        face1g.chiffre3.Text = chiffre1d
                        face1g.chiffre4.Text = chiffre3g

                    End If

                    face1g.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        face1g.chiffre3.Text = chiffre3g
                        face1g.chiffre4.Text = chiffre1d

                    Else

                        face1g.chiffre3.Text = chiffre1d
                        face1g.chiffre4.Text = chiffre3g

                    End If

                    face1g.signe2.Text = ":"
                End If
            End If
            ' Third row only when the upper neighbour matched: chiffre4b against chiffre1h.
            If trh1 = 1 Then

                If operation = 1 Then

                    face1g.chiffre5.Text = chiffre4b
                    face1g.chiffre6.Text = chiffre1h
                    face1g.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then

                        face1g.chiffre5.Text = chiffre4b
                        face1g.chiffre6.Text = chiffre1h

                    Else

                        face1g.chiffre5.Text = chiffre1h
                        face1g.chiffre6.Text = chiffre4b

                    End If

                    face1g.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        face1g.chiffre5.Text = chiffre4b
                        face1g.chiffre6.Text = chiffre1h

                    Else

                        face1g.chiffre5.Text = chiffre1h
                        face1g.chiffre6.Text = chiffre4b

                    End If

                    face1g.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then

                        face1g.chiffre5.Text = chiffre4b
                        face1g.chiffre6.Text = chiffre1h

                    Else

                        face1g.chiffre5.Text = chiffre1h
                        face1g.chiffre6.Text = chiffre4b

                    End If

                    face1g.signe3.Text = ":"

                End If
            End If

            ' A row with no matched neighbour shows "/" in both number labels and in its answer
            ' box, and that box is disabled.
            If trd1 = 0 Then

                face1g.chiffre3.Text = "/"
                face1g.chiffre4.Text = "/"
                face1g.resultat2.Text = "/"
                face1g.resultat2.Enabled = False

            End If

            If trh1 = 0 Then

                face1g.chiffre5.Text = "/"
                face1g.chiffre6.Text = "/"
                face1g.resultat3.Text = "/"
                face1g.resultat3.Enabled = False

            End If

            ' With only the anchor row filled, the total box is also marked "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then

                face1g.total.Text = "/"
                face1g.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each filled row gets multiplier labels built from
            ' nombrechiffre, so 3 gives "3 x". The m labels of rows marked "/" are left unchanged.
            If chiffremultiple = 1 Then

                face1g.m1.Text = nombrechiffre & " x"
                face1g.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    face1g.m3.Text = nombrechiffre & " x"
                    face1g.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then

                    face1g.m5.Text = nombrechiffre & " x"
                    face1g.m6.Text = nombrechiffre & " x"

                End If
            End If
        End If
        ' Second anchor flow, reached only when no first anchor matched: this piece is tested 30
        ' pixels left of a placed odd-index piece, read with the "g" suffix and accepted on colour
        ' 2 or 4.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle3_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                Call couleur_triangle()

                                ' Same plus or minus 10 window, now centred 30 pixels left of the
                                ' placed piece. Example: placed at Left 100, released at Left 65
                                ' gives 65 - 70 = -5, inside the window, so the piece snaps to
                                ' Left 70.
                                If triangle3_2.Top - ctrl.Top <= 10 And triangle3_2.Top - ctrl.Top >= -10 And triangle3_2.Left - (ctrl.Left - 30) <= 10 And triangle3_2.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        Call chiffrage()

                                        chiffre2g = chiffreg
                                        triangle3_2.Top = ctrl.Top

                                        triangle3_2.Left = ctrl.Left - 30

                                        triangle3_2.Enabled = False

                                        ' gauche is set only by this anchor and is not read
                                        ' anywhere in this method.
                                        trg2 = 1

                                        gauche = 1

                                    Else

                                        triangle3_2.Top = triangle3_1.Top
                                        triangle3_2.Left = triangle3_1.Left

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Neighbour exactly 30 pixels to the left at the same Top, read with "d" and accepted
            ' on colour 1 or 4. Its number becomes chiffre3d for the second row.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    If triangle3_2.Left - 30 = ctrl2.Left And triangle3_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            triangle3_2.Top = triangle3_1.Top
                                            triangle3_2.Left = triangle3_1.Left
                                            triangle3_2.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Neighbour at the same Left and 53 pixels higher, under the same rule as in the first
            ' flow. Its number goes to chiffre4b.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    Call couleur_triangle()

                                    If triangle3_2.Top - 53 = ctrl3.Top And triangle3_2.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                            Call chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else

                                            triangle3_2.Top = triangle3_1.Top
                                            triangle3_2.Left = triangle3_1.Left
                                            triangle3_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Same overlap check as the first flow, run on the coordinates left by this flow.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle3_2.Top = ctrl4.Top And triangle3_2.Left = ctrl4.Left And ctrl4.Name <> "triangle3_2" Then

                                    triangle3_2.Enabled = True

                                    triangle3_2.Top = triangle3_1.Top
                                    triangle3_2.Left = triangle3_1.Left
                                    triangle3_2.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If
                    Next
                Next
            Next

            ' Form for the second anchor: chiffre2g pairs with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4b with chiffre1h. Ordering per operation follows the first
            ' form.
            If trg2 = 1 Then

                Dim face1d As New calculseul
                face1d.Show()

                If operation = 1 Then

                    face1d.chiffre1.Text = chiffre2g
                    face1d.chiffre2.Text = chiffre1d
                    face1d.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then

                        face1d.chiffre1.Text = chiffre2g
                        face1d.chiffre2.Text = chiffre1d

                    Else

                        face1d.chiffre1.Text = chiffre1d
                        face1d.chiffre2.Text = chiffre2g

                    End If

                    face1d.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    ' Same 1-or-2 coin flip deciding which number leads in a product row.
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        face1d.chiffre1.Text = chiffre2g
                        face1d.chiffre2.Text = chiffre1d

                    Else

                        face1d.chiffre1.Text = chiffre1d
                        face1d.chiffre2.Text = chiffre2g

                    End If

                    face1d.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        face1d.chiffre1.Text = chiffre2g
                        face1d.chiffre2.Text = chiffre1d

                    Else

                        face1d.chiffre1.Text = chiffre1d
                        face1d.chiffre2.Text = chiffre2g

                    End If

                    face1d.signe1.Text = ":"

                End If
                ' Second row only when the left-hand neighbour matched.
                If trd2 = 1 Then

                    If operation = 1 Then

                        face1d.chiffre3.Text = chiffre3d
                        face1d.chiffre4.Text = chiffre1g
                        face1d.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            face1d.chiffre3.Text = chiffre3d
                            face1d.chiffre4.Text = chiffre1g

                        Else

                            face1d.chiffre3.Text = chiffre1g
                            face1d.chiffre4.Text = chiffre3d

                        End If

                        face1d.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            face1d.chiffre3.Text = chiffre3d
                            face1d.chiffre4.Text = chiffre1g

                        Else

                            face1d.chiffre3.Text = chiffre1g
                            face1d.chiffre4.Text = chiffre3d

                        End If

                        face1d.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            face1d.chiffre3.Text = chiffre3d
                            face1d.chiffre4.Text = chiffre1g

                        Else

                            face1d.chiffre3.Text = chiffre1g
                            face1d.chiffre4.Text = chiffre3d

                        End If

                        face1d.signe2.Text = ":"

                    End If
                End If
                ' Third row only when the upper neighbour matched.
                If trh2 = 1 Then

                    If operation = 1 Then

                        face1d.chiffre5.Text = chiffre4b
                        face1d.chiffre6.Text = chiffre1h
                        face1d.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then

                            face1d.chiffre5.Text = chiffre4b
                            face1d.chiffre6.Text = chiffre1h

                        Else

                            face1d.chiffre5.Text = chiffre1h
                            face1d.chiffre6.Text = chiffre4b

                        End If

                        face1d.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            face1d.chiffre5.Text = chiffre4b
                            face1d.chiffre6.Text = chiffre1h

                        Else

                            face1d.chiffre5.Text = chiffre1h
                            face1d.chiffre6.Text = chiffre4b

                        End If

                        face1d.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then

                            face1d.chiffre5.Text = chiffre4b
                            face1d.chiffre6.Text = chiffre1h

                        Else

                            face1d.chiffre5.Text = chiffre1h
                            face1d.chiffre6.Text = chiffre4b

                        End If

                        face1d.signe3.Text = ":"

                    End If
                End If

                ' Unmatched rows and, when both extra edges failed, the total get "/" and are
                ' disabled, exactly as in the first form.
                If trd2 = 0 Then

                    face1d.chiffre3.Text = "/"
                    face1d.chiffre4.Text = "/"
                    face1d.resultat2.Text = "/"
                    face1d.resultat2.Enabled = False

                End If

                If trh2 = 0 Then

                    face1d.chiffre5.Text = "/"
                    face1d.chiffre6.Text = "/"
                    face1d.resultat3.Text = "/"
                    face1d.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then

                    face1d.total.Text = "/"
                    face1d.total.Enabled = False

                End If

                ' Multiplier labels follow the same rule as the first form, keyed on this flow's
                ' trd2/trh2 flags.
                If chiffremultiple = 1 Then

                    face1d.m1.Text = nombrechiffre & " x"
                    face1d.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        face1d.m3.Text = nombrechiffre & " x"
                        face1d.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then

                        face1d.m5.Text = nombrechiffre & " x"
                        face1d.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If

        ' Third anchor flow, reached only when neither side anchor matched: this piece is tested
        ' 53 pixels below a placed odd-index piece at the same Left, read with "b" and accepted on
        ' colour 3 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle3_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                Call couleur_triangle()

                                ' Example: a placed piece at Top 200 and a release at Top 250 give
                                ' 250 - 200 - 53 = -3, inside plus or minus 10, so the piece snaps
                                ' to Top 253. Left must also be within 10 of the placed piece's
                                ' Left.
                                If triangle3_2.Top - ctrl.Top - 53 <= 10 And triangle3_2.Top - ctrl.Top - 53 >= -10 And (triangle3_2.Left - ctrl.Left <= 10 And triangle3_2.Left - ctrl.Left >= -10) Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                        Call chiffrage()

                                        chiffre2b = chiffreb

                                        ' Snap 53 pixels below the anchor, the same vertical
                                        ' offset the other flows use for their upper neighbour.
                                        triangle3_2.Top = ctrl.Top + 53

                                        triangle3_2.Left = ctrl.Left

                                        triangle3_2.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle3_2.Top = triangle3_1.Top
                                        triangle3_2.Left = triangle3_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Neighbour exactly 30 pixels to the left at the same Top, read with "d" and accepted
            ' on colour 1 or 4. Its number becomes chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    If triangle3_2.Left - 30 = ctrl2.Left And triangle3_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            triangle3_2.Top = triangle3_1.Top
                                            triangle3_2.Left = triangle3_1.Left
                                            triangle3_2.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Neighbour exactly 30 pixels to the right at the same Top, read with "g" and accepted
            ' on colour 2 or 4. Its number becomes chiffre4g.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    Call couleur_triangle()

                                    If triangle3_2.Left + 30 = ctrl3.Left And triangle3_2.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            Call chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else

                                            triangle3_2.Top = triangle3_1.Top
                                            triangle3_2.Left = triangle3_1.Left
                                            triangle3_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Same overlap check against placed even-index pieces, now at the below-anchor
            ' position.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle3_2.Top = ctrl4.Top And triangle3_2.Left = ctrl4.Left And ctrl4.Name <> "triangle3_2" Then

                                    triangle3_2.Enabled = True

                                    triangle3_2.Top = triangle3_1.Top
                                    triangle3_2.Left = triangle3_1.Left
                                    triangle3_2.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If
                    Next
                Next
            Next

            ' Form for the third anchor: chiffre2b pairs with chiffre1h, chiffre3d with chiffre1g,
            ' and chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim face1b As New calculseul
                face1b.Show()

                If operation = 1 Then

                    face1b.chiffre1.Text = chiffre2b
                    face1b.chiffre2.Text = chiffre1h
                    face1b.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then

                        face1b.chiffre1.Text = chiffre2b
                        face1b.chiffre2.Text = chiffre1h

                    Else

                        face1b.chiffre1.Text = chiffre1h
                        face1b.chiffre2.Text = chiffre2b

                    End If

                    face1b.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        face1b.chiffre1.Text = chiffre2b
                        face1b.chiffre2.Text = chiffre1h

                    Else

                        face1b.chiffre1.Text = chiffre1h
                        face1b.chiffre2.Text = chiffre2b

                    End If

                    face1b.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then

                        face1b.chiffre1.Text = chiffre2b
                        face1b.chiffre2.Text = chiffre1h

                    Else

                        face1b.chiffre1.Text = chiffre1h
                        face1b.chiffre2.Text = chiffre2b

                    End If

                    face1b.signe1.Text = ":"

                End If
                ' Second row only when the left-hand neighbour matched.
                If trd3 = 1 Then

                    If operation = 1 Then

                        face1b.chiffre3.Text = chiffre3d
                        face1b.chiffre4.Text = chiffre1g
                        face1b.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            face1b.chiffre3.Text = chiffre3d
                            face1b.chiffre4.Text = chiffre1g

                        Else

                            face1b.chiffre3.Text = chiffre1g
                            face1b.chiffre4.Text = chiffre3d

                        End If

                        face1b.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            face1b.chiffre3.Text = chiffre3d
                            face1b.chiffre4.Text = chiffre1g

                        Else

                            face1b.chiffre3.Text = chiffre1g
                            face1b.chiffre4.Text = chiffre3d

                        End If

                        face1b.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            face1b.chiffre3.Text = chiffre3d
                            face1b.chiffre4.Text = chiffre1g

                        Else

                            face1b.chiffre3.Text = chiffre1g
                            face1b.chiffre4.Text = chiffre3d

                        End If

                        face1b.signe2.Text = ":"

                    End If
                End If
                ' Third row only when the right-hand neighbour matched, using chiffre4g against
                ' chiffre1d.
                If trh3 = 1 Then

                    If operation = 1 Then

                        face1b.chiffre5.Text = chiffre4g
                        face1b.chiffre6.Text = chiffre1d
                        face1b.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then

                            face1b.chiffre5.Text = chiffre4g
                            face1b.chiffre6.Text = chiffre1d

                        Else

                            face1b.chiffre5.Text = chiffre1d
                            face1b.chiffre6.Text = chiffre4g

                        End If

                        face1b.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            face1b.chiffre5.Text = chiffre4g
                            face1b.chiffre6.Text = chiffre1d

                        Else

                            face1b.chiffre5.Text = chiffre1d
                            face1b.chiffre6.Text = chiffre4g

                        End If

                        face1b.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then

                            face1b.chiffre5.Text = chiffre4g
                            face1b.chiffre6.Text = chiffre1d

                        Else

                            face1b.chiffre5.Text = chiffre1d
                            face1b.chiffre6.Text = chiffre4g

                        End If

                        face1b.signe3.Text = ":"

                    End If
                End If

                ' Unmatched rows and, when both extra edges failed, the total are marked "/" and
                ' disabled as in the other forms.
                If trd3 = 0 Then

                    face1b.chiffre3.Text = "/"
                    face1b.chiffre4.Text = "/"
                    face1b.resultat2.Text = "/"
                    face1b.resultat2.Enabled = False

                End If

                If trh3 = 0 Then

                    face1b.chiffre5.Text = "/"
                    face1b.chiffre6.Text = "/"
                    face1b.resultat3.Text = "/"
                    face1b.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then

                    face1b.total.Text = "/"
                    face1b.total.Enabled = False

                End If

                ' Multiplier labels follow the same rule, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then

                    face1b.m1.Text = nombrechiffre & " x"
                    face1b.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        face1b.m3.Text = nombrechiffre & " x"
                        face1b.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then

                        face1b.m5.Text = nombrechiffre & " x"
                        face1b.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If

        ' No anchor in any flow: return the piece to triangle3_1's position. No snap happened in
        ' this call, so nothing here disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle3_2.Top = triangle3_1.Top
            triangle3_2.Left = triangle3_1.Left

        End If

        ' Count each accepted placement once and show the running total in compteur. Rejected
        ' releases left earlier through Exit Sub and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle += 1

            compteur.Text = compteurtriangle

        End If
    End Sub 'triangle3_2_MouseUpEvent
End Class 'jeua2
