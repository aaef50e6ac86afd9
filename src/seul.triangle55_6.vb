' Handles the mouse-up of one draggable triangle piece on the form and decides whether the drop
' locks it next to pieces already fixed in Panel1. Three placement modes are tried in a fixed
' order: to the right of a locked piece, to its left, then below it. Each mode is tried only if
' the earlier ones matched nothing. After a first contact snaps the piece, its other two sides are
' checked for exact neighbours. Colour checks go through the shared couleur1/couleur fields and
' couleur_triangle, and edge numbers through chiffre, chiffrage and the chiffreg/chiffred/chiffreb
' fields, so each key must be set before its call. On success a calculseul window is filled with
' up to three operand pairs, and the placement counter is raised.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Private Sub triangle55_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle55_6.MouseUpEvent
        ' The right button swaps visibility to triangle55_1 and leaves the handler. None of the
        ' snapping below runs for triangle55_6.
        If e.button = 2 Then
            triangle55_6.Visible = False
            triangle55_1.Visible = True
            ' BringToFront moves triangle55_1 to the top of the z-order, so no overlapping control
            ' in its container hides it.
            triangle55_1.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown. Any button other than 1 or 2 skips this step but
        ' still runs all the snapping below.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' Each drop starts with every flag at 0. trg1..trg3 record which first-contact mode
        ' succeeded, and trd/trh record the second and third contacts of that mode. The form
        ' filling, the fallback reset and the counter at the end read only these flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed numbers on this piece's three edges. Each one is paired with a
        ' neighbour's edge number in a calculseul row: 1 with a left neighbour, 5 with a right
        ' neighbour, 8 with a piece above or below.
        chiffre1g = 1
        chiffre1d = 5
        chiffre1h = 8
        ' Mode 1 looks for a drop just to the right of a locked piece. It builds the names
        ' triangle1_1 to triangle61_5 with odd suffixes only (183 names) and compares each against
        ' every control in Panel1, so the cost grows with the control count. A control counts as a
        ' locked piece only while it is disabled.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The height guard admits only drops whose Top is above socle1.Top minus
                        ' one piece height. For example, with socle1.Top 500 and a height of 53,
                        ' Top must be below 447. Lower drops find no first contact and end at the
                        ' reset near the bottom.
                        If ctrl.Enabled = False And triangle55_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle" and
                            ' returns the rest, because the length of 12 just runs past the end.
                            ' For "triangle12_3" this gives "coul12_3d". The call runs for every
                            ' locked odd piece before the distance test, and the test below reads
                            ' couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is ±10 px on both axes around the slot at (ctrl.Top,
                            ' ctrl.Left + 30). With ctrl at Top 100, Left 200, the slot Left is
                            ' 230. A drop at (108, 221) passes with differences 8 and -9, while a
                            ' drop at Left 241 fails with a difference of 11.
                            If triangle55_6.Top - ctrl.Top <= 10 And triangle55_6.Top - ctrl.Top >= -10 And triangle55_6.Left - (ctrl.Left + 30) <= 10 And triangle55_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' Colours 1 to 4 are accepted on a "d" edge. Any other value sends
                                ' the piece back to triangle55_1's spot and leaves the handler, so
                                ' nothing is counted.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffre must hold the key before chiffrage is called. For a
                                    ' "d" key the result is read from chiffred and kept in
                                    ' chiffre2d for row 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle55_6.Top = ctrl.Top
                                    triangle55_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as locked for the scans that
                                    ' follow. Its even suffix keeps it out of the odd-name scans,
                                    ' and the overlap scan excludes it by name.
                                    triangle55_6.Enabled = False
                                    ' The loop does not stop at the first match. A later locked
                                    ' piece inside the window can still re-snap the piece or
                                    ' reject it.
                                    trg1 = 1
                                Else
                                    triangle55_6.Top = triangle55_1.Top
                                    triangle55_6.Left = triangle55_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The second contact of mode 1 is the right side. Because the piece now sits on snapped
        ' coordinates, equality is exact here. A rejection returns the piece and re-enables it so
        ' it can be dragged again.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, with the piece snapped at Left 230, Top 100, only a
                                ' locked piece at Left 260, Top 100 qualifies. Its "g" edge must
                                ' have colour 2 or 4.
                                If triangle55_6.Left + 30 = ctrl2.Left And triangle55_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' A "g" key is read back through chiffreg. Its number is
                                        ' later paired with this piece's 5.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle55_6.Top = triangle55_1.Top
                                        triangle55_6.Left = triangle55_1.Left
                                        triangle55_6.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The third contact is a locked piece exactly 53 px above at the same Left, so Top 153
        ' looks for Top 100. That piece's "b" edge must have colour 3 or 4, and its number pairs
        ' with 8.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle55_6.Top - 53 = ctrl3.Top And triangle55_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle55_6.Top = triangle55_1.Top
                                        triangle55_6.Left = triangle55_1.Left
                                        triangle55_6.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' The overlap scan covers the even-suffixed names (suffixes 2, 4 and 6). If any locked one
        ' other than this piece sits at exactly the same position, the placement is undone. The
        ' scan runs even when trg1 is 0, so an unsnapped drop lying exactly on such a piece is
        ' also sent back.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle55_6.Top = ctrl4.Top And triangle55_6.Left = ctrl4.Left And ctrl4.Name <> "triangle55_6" Then
                                triangle55_6.Enabled = True
                                triangle55_6.Top = triangle55_1.Top
                                triangle55_6.Left = triangle55_1.Left
                                triangle55_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The form opens only when mode 1 snapped and none of the later checks exited. The fields
        ' are set on the live instance after Show, so they still appear in the open window. Timer2
        ' and valide are set on every successful placement.
        If trg1 = 1 Then
            Dim va As New calculseul
            va.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            ' Any other value leaves the row's texts unset. Row 1 pairs the left neighbour's "d"
            ' number with this piece's 1.
            If operation = 1 Then
                va.chiffre1.Text = chiffre2d
                va.chiffre2.Text = chiffre1g
                va.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first. chiffre2d = 4 shows "4 - 1". chiffre2d
                ' = 1 is not greater, so the Else branch puts chiffre1g first, giving "1 - 1".
                If chiffre2d > chiffre1g Then
                    va.chiffre1.Text = chiffre2d
                    va.chiffre2.Text = chiffre1g
                Else
                    va.chiffre1.Text = chiffre1g
                    va.chiffre2.Text = chiffre2d
                End If
                va.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd lies in [0,1), so 2*Rnd()+1 lies in [1,3) and Int yields 1 or 2. A result of
                ' 1 keeps the neighbour's number first, and 2 swaps the pair. Randomize reseeds
                ' from the system timer on each call.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    va.chiffre1.Text = chiffre2d
                    va.chiffre2.Text = chiffre1g
                Else
                    va.chiffre1.Text = chiffre1g
                    va.chiffre2.Text = chiffre2d
                End If
                va.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' The ":" row orders its operands exactly as the "-" row does, larger first.
                If chiffre2d > chiffre1g Then
                    va.chiffre1.Text = chiffre2d
                    va.chiffre2.Text = chiffre1g
                Else
                    va.chiffre1.Text = chiffre1g
                    va.chiffre2.Text = chiffre2d
                End If
                va.signe1.Text = ":"
            End If

            ' Row 2 exists only with a right neighbour and pairs chiffre3g with 5. In the "-" and
            ' ":" rows, chiffre3g = 7 gives "7 - 5", while chiffre3g = 2 gives "5 - 2".
            If trd1 = 1 Then
                If operation = 1 Then
                    va.chiffre3.Text = chiffre3g
                    va.chiffre4.Text = chiffre1d
                    va.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        va.chiffre3.Text = chiffre3g
                        va.chiffre4.Text = chiffre1d
                    Else
                        va.chiffre3.Text = chiffre1d
                        va.chiffre4.Text = chiffre3g
                    End If
                    va.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        va.chiffre3.Text = chiffre3g
                        va.chiffre4.Text = chiffre1d
                    Else
                        va.chiffre3.Text = chiffre1d
                        va.chiffre4.Text = chiffre3g
                    End If
                    va.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        va.chiffre3.Text = chiffre3g
                        va.chiffre4.Text = chiffre1d
                    Else
                        va.chiffre3.Text = chiffre1d
                        va.chiffre4.Text = chiffre3g
                    End If
                    va.signe2.Text = ":"
                End If

            End If


            ' Row 3 exists only with a piece above and pairs chiffre4b with 8, ordered by the same
            ' rules as rows 1 and 2.
            If trh1 = 1 Then

                If operation = 1 Then
                    va.chiffre5.Text = chiffre4b
                    va.chiffre6.Text = chiffre1h
                    va.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        va.chiffre5.Text = chiffre4b
                        va.chiffre6.Text = chiffre1h
                    Else
                        va.chiffre5.Text = chiffre1h
                        va.chiffre6.Text = chiffre4b
                    End If
                    va.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        va.chiffre5.Text = chiffre4b
                        va.chiffre6.Text = chiffre1h
                    Else
                        va.chiffre5.Text = chiffre1h
                        va.chiffre6.Text = chiffre4b
                    End If
                    va.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        va.chiffre5.Text = chiffre4b
                        va.chiffre6.Text = chiffre1h
                    Else
                        va.chiffre5.Text = chiffre1h
                        va.chiffre6.Text = chiffre4b
                    End If
                    va.signe3.Text = ":"
                End If

            End If
            ' A row without a contact shows "/" in both operands and its result box, and the box
            ' is disabled so it takes no input.
            If trd1 = 0 Then
                va.chiffre3.Text = "/"
                va.chiffre4.Text = "/"
                va.resultat2.Text = "/"
                va.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                va.chiffre5.Text = "/"
                va.chiffre6.Text = "/"
                va.resultat3.Text = "/"
                va.resultat3.Enabled = False
            End If

            ' The total is disabled only when both extra rows are absent, which leaves a
            ' single-pair exercise.
            If trd1 = 0 And trh1 = 0 Then
                va.total.Text = "/"
                va.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of every row in use gets nombrechiffre
            ' followed by " x". Row 1's labels are always set, and rows 2 and 3 only when their
            ' contact exists.
            If chiffremultiple = 1 Then

                va.m1.Text = nombrechiffre & " x"
                va.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    va.m3.Text = nombrechiffre & " x"
                    va.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    va.m5.Text = nombrechiffre & " x"
                    va.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        ' Mode 2 runs only if mode 1 found no locked piece inside its window. It targets the slot
        ' left of a locked piece, at (ctrl.Top, ctrl.Left - 30). The locked piece's "g" edge must
        ' have colour 2 or 4, and its number pairs with this piece's 5. gauche is set only on this
        ' path.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle55_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, with ctrl at Left 200 the slot is Left 170. A drop
                                ' at Left 162 passes with a difference of -8, and one at 181 fails
                                ' with 11.
                                If triangle55_6.Top - ctrl.Top <= 10 And triangle55_6.Top - ctrl.Top >= -10 And triangle55_6.Left - (ctrl.Left - 30) <= 10 And triangle55_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle55_6.Top = ctrl.Top
                                        triangle55_6.Left = ctrl.Left - 30
                                        triangle55_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle55_6.Top = triangle55_1.Top
                                        triangle55_6.Left = triangle55_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Mode 2 mirrors mode 1. The second contact is now on the left, exactly 30 px away,
            ' and its "d" edge accepts colours 1 to 4. Its number pairs with this piece's 1.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle55_6.Left - 30 = ctrl2.Left And triangle55_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle55_6.Top = triangle55_1.Top
                                            triangle55_6.Left = triangle55_1.Left
                                            triangle55_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The check above is identical to mode 1's, with a "b" edge of colour 3 or 4 exactly
            ' 53 px up, but it records into trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle55_6.Top - 53 = ctrl3.Top And triangle55_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle55_6.Top = triangle55_1.Top
                                            triangle55_6.Left = triangle55_1.Left
                                            triangle55_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This repeats the exact-overlap scan of mode 1 for mode 2's snapped position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_6.Top = ctrl4.Top And triangle55_6.Left = ctrl4.Left And ctrl4.Name <> "triangle55_6" Then
                                    triangle55_6.Enabled = True
                                    triangle55_6.Top = triangle55_1.Top
                                    triangle55_6.Left = triangle55_1.Left
                                    triangle55_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Mode 2 rows pair chiffre2g with 5, chiffre3d with 1 and chiffre4b with 8. Operand
            ' order follows the same sign rules as mode 1.
            If trg2 = 1 Then
                Dim vb As New calculseul
                vb.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    vb.chiffre1.Text = chiffre2g
                    vb.chiffre2.Text = chiffre1d
                    vb.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2g = 9 with operation 2 shows "9 - 5", while chiffre2g =
                    ' 3 shows "5 - 3".
                    If chiffre2g > chiffre1d Then
                        vb.chiffre1.Text = chiffre2g
                        vb.chiffre2.Text = chiffre1d
                    Else
                        vb.chiffre1.Text = chiffre1d
                        vb.chiffre2.Text = chiffre2g
                    End If
                    vb.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        vb.chiffre1.Text = chiffre2g
                        vb.chiffre2.Text = chiffre1d
                    Else
                        vb.chiffre1.Text = chiffre1d
                        vb.chiffre2.Text = chiffre2g
                    End If
                    vb.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        vb.chiffre1.Text = chiffre2g
                        vb.chiffre2.Text = chiffre1d
                    Else
                        vb.chiffre1.Text = chiffre1d
                        vb.chiffre2.Text = chiffre2g
                    End If
                    vb.signe1.Text = ":"
                End If

                ' Row 2 of mode 2 comes from the left neighbour found by the exact check.
                If trd2 = 1 Then
                    If operation = 1 Then
                        vb.chiffre3.Text = chiffre3d
                        vb.chiffre4.Text = chiffre1g
                        vb.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            vb.chiffre3.Text = chiffre3d
                            vb.chiffre4.Text = chiffre1g
                        Else
                            vb.chiffre3.Text = chiffre1g
                            vb.chiffre4.Text = chiffre3d
                        End If
                        vb.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            vb.chiffre3.Text = chiffre3d
                            vb.chiffre4.Text = chiffre1g
                        Else
                            vb.chiffre3.Text = chiffre1g
                            vb.chiffre4.Text = chiffre3d
                        End If
                        vb.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            vb.chiffre3.Text = chiffre3d
                            vb.chiffre4.Text = chiffre1g
                        Else
                            vb.chiffre3.Text = chiffre1g
                            vb.chiffre4.Text = chiffre3d
                        End If
                        vb.signe2.Text = ":"
                    End If
                End If
                ' Row 3 of mode 2 comes from the piece found exactly 53 px above.
                If trh2 = 1 Then
                    If operation = 1 Then
                        vb.chiffre5.Text = chiffre4b
                        vb.chiffre6.Text = chiffre1h
                        vb.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            vb.chiffre5.Text = chiffre4b
                            vb.chiffre6.Text = chiffre1h
                        Else
                            vb.chiffre5.Text = chiffre1h
                            vb.chiffre6.Text = chiffre4b
                        End If
                        vb.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            vb.chiffre5.Text = chiffre4b
                            vb.chiffre6.Text = chiffre1h
                        Else
                            vb.chiffre5.Text = chiffre1h
                            vb.chiffre6.Text = chiffre4b
                        End If
                        vb.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            vb.chiffre5.Text = chiffre4b
                            vb.chiffre6.Text = chiffre1h
                        Else
                            vb.chiffre5.Text = chiffre1h
                            vb.chiffre6.Text = chiffre4b
                        End If
                        vb.signe3.Text = ":"
                    End If
                End If

                ' As in mode 1, missing contacts turn their row into "/" with a disabled result
                ' box, and with no extra rows the total is disabled.
                If trd2 = 0 Then
                    vb.chiffre3.Text = "/"
                    vb.chiffre4.Text = "/"
                    vb.resultat2.Text = "/"
                    vb.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    vb.chiffre5.Text = "/"
                    vb.chiffre6.Text = "/"
                    vb.resultat3.Text = "/"
                    vb.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    vb.total.Text = "/"
                    vb.total.Enabled = False
                End If

                ' This sets the same label prefixes as in mode 1, for mode 2's rows.
                If chiffremultiple = 1 Then

                    vb.m1.Text = nombrechiffre & " x"
                    vb.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        vb.m3.Text = nombrechiffre & " x"
                        vb.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        vb.m5.Text = nombrechiffre & " x"
                        vb.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Mode 3 runs only when both earlier modes found nothing in range. It targets the slot
        ' directly below a locked piece, at Top + 53 and the same Left. With ctrl at Top 100 the
        ' slot is 153, so a drop at 160 passes (7) and one at 165 fails (12).
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle55_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle55_6.Top - ctrl.Top - 53 <= 10 And triangle55_6.Top - ctrl.Top - 53 >= -10 And triangle55_6.Left - ctrl.Left <= 10 And triangle55_6.Left - ctrl.Left >= -10 Then
                                    ' Here the locked piece's "b" edge must have colour 3 or 4,
                                    ' and its number pairs with this piece's 8.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle55_6.Top = ctrl.Top + 53
                                        triangle55_6.Left = ctrl.Left
                                        triangle55_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle55_6.Top = triangle55_1.Top
                                        triangle55_6.Left = triangle55_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The side contacts of mode 3 use exact offsets. The left neighbour's "d" edge accepts
            ' colours 1 to 4 and pairs with 1.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle55_6.Left - 30 = ctrl2.Left And triangle55_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle55_6.Top = triangle55_1.Top
                                            triangle55_6.Left = triangle55_1.Left
                                            triangle55_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right neighbour at Left + 30 needs a "g" edge of colour 2 or 4 and pairs with 5.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle55_6.Left + 30 = ctrl3.Left And triangle55_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle55_6.Top = triangle55_1.Top
                                            triangle55_6.Left = triangle55_1.Left
                                            triangle55_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This is the exact-overlap scan again, for mode 3's snapped position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_6.Top = ctrl4.Top And triangle55_6.Left = ctrl4.Left And ctrl4.Name <> "triangle55_6" Then
                                    triangle55_6.Enabled = True
                                    triangle55_6.Top = triangle55_1.Top
                                    triangle55_6.Left = triangle55_1.Left
                                    triangle55_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Mode 3 rows pair chiffre2b with 8, chiffre3d with 1 and chiffre4g with 5.
            If trg3 = 1 Then
                Dim vc As New calculseul
                vc.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    vc.chiffre1.Text = chiffre2b
                    vc.chiffre2.Text = chiffre1h
                    vc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2b = 3 with operation 2 is not greater than 8, so the
                    ' row reads "8 - 3".
                    If chiffre2b > chiffre1h Then
                        vc.chiffre1.Text = chiffre2b
                        vc.chiffre2.Text = chiffre1h
                    Else
                        vc.chiffre1.Text = chiffre1h
                        vc.chiffre2.Text = chiffre2b
                    End If
                    vc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        vc.chiffre1.Text = chiffre2b
                        vc.chiffre2.Text = chiffre1h
                    Else
                        vc.chiffre1.Text = chiffre1h
                        vc.chiffre2.Text = chiffre2b
                    End If
                    vc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        vc.chiffre1.Text = chiffre2b
                        vc.chiffre2.Text = chiffre1h
                    Else
                        vc.chiffre1.Text = chiffre1h
                        vc.chiffre2.Text = chiffre2b
                    End If
                    vc.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        vc.chiffre3.Text = chiffre3d
                        vc.chiffre4.Text = chiffre1g
                        vc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            vc.chiffre3.Text = chiffre3d
                            vc.chiffre4.Text = chiffre1g
                        Else
                            vc.chiffre3.Text = chiffre1g
                            vc.chiffre4.Text = chiffre3d
                        End If
                        vc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            vc.chiffre3.Text = chiffre3d
                            vc.chiffre4.Text = chiffre1g
                        Else
                            vc.chiffre3.Text = chiffre1g
                            vc.chiffre4.Text = chiffre3d
                        End If
                        vc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            vc.chiffre3.Text = chiffre3d
                            vc.chiffre4.Text = chiffre1g
                        Else
                            vc.chiffre3.Text = chiffre1g
                            vc.chiffre4.Text = chiffre3d
                        End If
                        vc.signe2.Text = ":"
                    End If
                End If

                ' Row 3 of mode 3 comes from the right neighbour rather than from a piece above.
                If trh3 = 1 Then

                    If operation = 1 Then
                        vc.chiffre5.Text = chiffre4g
                        vc.chiffre6.Text = chiffre1d
                        vc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            vc.chiffre5.Text = chiffre4g
                            vc.chiffre6.Text = chiffre1d
                        Else
                            vc.chiffre5.Text = chiffre1d
                            vc.chiffre6.Text = chiffre4g
                        End If
                        vc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            vc.chiffre5.Text = chiffre4g
                            vc.chiffre6.Text = chiffre1d
                        Else
                            vc.chiffre5.Text = chiffre1d
                            vc.chiffre6.Text = chiffre4g
                        End If
                        vc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            vc.chiffre5.Text = chiffre4g
                            vc.chiffre6.Text = chiffre1d
                        Else
                            vc.chiffre5.Text = chiffre1d
                            vc.chiffre6.Text = chiffre4g
                        End If
                        vc.signe3.Text = ":"
                    End If

                End If

                ' As in the other modes, rows without contacts show "/" and are disabled, and so
                ' is the total when neither extra row exists.
                If trd3 = 0 Then
                    vc.chiffre3.Text = "/"
                    vc.chiffre4.Text = "/"
                    vc.resultat2.Text = "/"
                    vc.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    vc.chiffre5.Text = "/"
                    vc.chiffre6.Text = "/"
                    vc.resultat3.Text = "/"
                    vc.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    vc.total.Text = "/"
                    vc.total.Enabled = False
                End If

                ' This sets the same operand-label prefixes as in the other modes, for mode 3's
                ' rows.
                If chiffremultiple = 1 Then

                    vc.m1.Text = nombrechiffre & " x"
                    vc.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        vc.m3.Text = nombrechiffre & " x"
                        vc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        vc.m5.Text = nombrechiffre & " x"
                        vc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' If no mode snapped, the piece returns to triangle55_1's position. Its Enabled state is
        ' left alone, because only a snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle55_6.Top = triangle55_1.Top
            triangle55_6.Left = triangle55_1.Left
        End If

        ' The counter rises once per successful placement. Every rejection above leaves the
        ' handler earlier, so a rejected drop is never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
