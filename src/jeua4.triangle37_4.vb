' Handles the mouse release on the triangle37_4 puzzle piece: a right click swaps it for
' triangle37_5, and any other release tries to snap it against a triangle already placed in
' Panel1. Three anchor positions are tried in turn: to the right of a placed triangle, to its
' left, then below it. Each succeeds only when the touching sides pass the couleur test run
' through couleur_triangle. Once the piece is anchored, its other two sides look for exact
' neighbours, their numbers are fetched through chiffrage, and a new calculseul form gets one
' arithmetic row per touching side. A rejected side or an overlap sends the piece back to
' triangle37_1's position, and each accepted drop adds one to the counter shown in compteur.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' All matching goes by control names and pixel positions. Placed triangles are found by
    ''' rebuilding names of the form triangleN_M and comparing them with each control's Name, and
    ''' two sides touch at fixed offsets of 30 px sideways or 53 px vertically.
    ''' </summary>
    Private Sub triangle37_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle37_4.MouseUpEvent
        ' After the swap to triangle37_5, the rest of this method does not run with triangle37_4's
        ' position.
        If e.button = 2 Then
            triangle37_4.Visible = False
            triangle37_5.Visible = True
            triangle37_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears the drag flag _mouseDown. Any button other than 2 still goes
        ' on to the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags record, for attempts 1 to 3, whether the anchor (trg), the second side
        ' (trd) and the third side (trh) were matched. They must start at zero because the later
        ' If blocks use them to pick the attempt and to fill or blank the form rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers printed on this piece's own sides: g is 4, d is 7 and h is 1. The
        ' g side faces a triangle 30 px to the left, d faces one 30 px to the right, and h faces
        ' one 53 px above. In the calculseul form, each number is paired with the number on the
        ' neighbour side that touches it.
        chiffre1g = 4
        chiffre1d = 7
        chiffre1h = 1

        ' First attempt: anchor the piece to the right of a placed triangle. Every odd-suffix name
        ' from triangle1_1 to triangle61_5 is built and looked up by scanning all Panel1 controls,
        ' so the work is 183 names times the number of controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The height test lets the
                        ' piece anchor only when its top is more than one triangle height above
                        ' socle1's top. A piece released lower than that finds no anchor here.
                        If ctrl.Enabled = False And triangle37_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest, so triangle12_3 gives coul12_3d, the name of that
                            ' triangle's d side. couleur_triangle receives the name through the
                            ' shared couleur1, and the test below reads couleur.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()

                            ' This is a snap window of ±10 px, bounds included, around the spot 30
                            ' px right of the placed triangle. Example: a triangle at Left 200,
                            ' Top 100 and the piece released at Left 236, Top 95 give 236 - 230 =
                            ' 6 and 95 - 100 = -5. Both are in range, so the piece snaps to Left
                            ' 230, Top 100.
                            If (triangle37_4.Top - ctrl.Top <= 10 And triangle37_4.Top - ctrl.Top >= -10) And (triangle37_4.Left - (ctrl.Left + 30) <= 10 And triangle37_4.Left - (ctrl.Left + 30) >= -10) Then
                                ' A d side with couleur 3 or 4 accepts this piece's g side. Any
                                ' other value rejects the drop and returns the piece to
                                ' triangle37_1's position before the counter is reached.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffrage reads the side name from the shared chiffre, and
                                    ' the number for a d side comes back in chiffred. It is kept
                                    ' as chiffre2d for the first row of the form.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to the exact offsets matters because the neighbour
                                    ' searches below compare positions with = and would miss a
                                    ' piece left a few pixels off.
                                    triangle37_4.Top = ctrl.Top
                                    triangle37_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the same mark
                                    ' the scans use to find placed triangles. The scan keeps going
                                    ' after a match, so a later triangle in range is tested
                                    ' against the snapped position.
                                    triangle37_4.Enabled = False

                                    ' trg1 = 1 selects the first attempt; the second and third
                                    ' attempts run only while it is still 0.
                                    trg1 = 1
                                Else
                                    triangle37_4.Top = triangle37_1.Top
                                    triangle37_4.Left = triangle37_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next

            Next


        Next

        ' With the anchor set, a placed odd-suffix triangle exactly 30 px to the right at the same
        ' Top is the neighbour on this piece's d side, and its g side is tested.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    'coul23_4g
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' coul…g names that neighbour's g side, the side facing this
                                ' piece's d side.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' This uses exact equality, not a window, so only a neighbour that
                                ' sits exactly on the grid is found.
                                If triangle37_4.Left + 30 = ctrl2.Left And triangle37_4.Top = ctrl2.Top Then

                                    ' A g side with couleur 1 or 4 accepts. Otherwise the already
                                    ' snapped piece goes home and is re-enabled, since a disabled
                                    ' control gets no mouse input. The method then ends without
                                    ' opening a form or raising the counter.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' Paired in the form's second row with chiffre1d, the 7 on
                                        ' this piece's d side.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle37_4.Top = triangle37_1.Top
                                        triangle37_4.Left = triangle37_1.Left
                                        triangle37_4.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next

                Next
            Next

        End If

        ' Neighbour on the h side: a placed odd-suffix triangle whose Top is exactly 53 px smaller
        ' at the same Left. Its b side must have couleur 2 or 4.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    'coul23_4b
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle37_4.Top - 53 = ctrl3.Top And triangle37_4.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' Paired with chiffre1h, the 1 on this piece's h side, in
                                        ' the third form row.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle37_4.Top = triangle37_1.Top
                                        triangle37_4.Left = triangle37_1.Left
                                        triangle37_4.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next

                Next
            Next

        End If


        ' Overlap check against even-suffix triangles (_2, _4, _6). If a placed one sits at
        ' exactly the same Left and Top, the piece would cover it, so the piece is returned home,
        ' enabled again, and the method ends before any form or counter update. The name test
        ' stops the piece, which is disabled once snapped, from matching itself. This check runs
        ' whether or not the first attempt anchored.
        For h = 1 To 61

            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle37_4.Top = ctrl4.Top And triangle37_4.Left = ctrl4.Left And ctrl4.Name <> "triangle37_4" Then
                                triangle37_4.Enabled = True
                                triangle37_4.Top = triangle37_1.Top
                                triangle37_4.Left = triangle37_1.Left
                                triangle37_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Only an anchored first attempt opens a form here. A new calculseul instance is created
        ' and shown, then its labels are filled.
        If trg1 = 1 Then
            Dim triangles0 As New calculseul
            triangles0.Show()

            ' operation picks the exercise: 1 is +, 2 is -, 3 is x and 4 is :. In this block the
            ' first row pairs the anchor's d number with this piece's 4.
            If operation = 1 Then
                triangles0.chiffre1.Text = chiffre2d
                triangles0.chiffre2.Text = chiffre1g
                triangles0.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For - and : the larger number goes first. Example: chiffre2d = 3 gives 4 - 3,
                ' not 3 - 4. Equal numbers take the Else order, which shows the same values.
                If chiffre2d > chiffre1g Then
                    triangles0.chiffre1.Text = chiffre2d
                    triangles0.chiffre2.Text = chiffre1g
                Else
                    triangles0.chiffre1.Text = chiffre1g
                    triangles0.chiffre2.Text = chiffre2d
                End If

                triangles0.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer. Rnd lies in [0, 1), so 2 * Rnd() +
                ' 1 lies in [1, 3) and Int gives 1 or 2 with equal chance. The order of the two
                ' factors therefore varies from drop to drop.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    triangles0.chiffre1.Text = chiffre2d
                    triangles0.chiffre2.Text = chiffre1g
                Else
                    triangles0.chiffre1.Text = chiffre1g
                    triangles0.chiffre2.Text = chiffre2d
                End If
                triangles0.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    triangles0.chiffre1.Text = chiffre2d
                    triangles0.chiffre2.Text = chiffre1g
                Else
                    triangles0.chiffre1.Text = chiffre1g
                    triangles0.chiffre2.Text = chiffre2d
                End If
                triangles0.signe1.Text = ":"

            End If

            ' Second row: the right neighbour's g number against this piece's 7, written into
            ' chiffre3 and chiffre4 with signe2.
            If trd1 = 1 Then
                If operation = 1 Then
                    triangles0.chiffre3.Text = chiffre3g
                    triangles0.chiffre4.Text = chiffre1d
                    triangles0.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        triangles0.chiffre3.Text = chiffre3g
                        triangles0.chiffre4.Text = chiffre1d
                    Else
                        triangles0.chiffre3.Text = chiffre1d
                        triangles0.chiffre4.Text = chiffre3g
                    End If

                    triangles0.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        triangles0.chiffre3.Text = chiffre3g
                        triangles0.chiffre4.Text = chiffre1d
                    Else
                        triangles0.chiffre3.Text = chiffre1d
                        triangles0.chiffre4.Text = chiffre3g
                    End If
                    triangles0.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        triangles0.chiffre3.Text = chiffre3g
                        triangles0.chiffre4.Text = chiffre1d
                    Else
                        triangles0.chiffre3.Text = chiffre1d
                        triangles0.chiffre4.Text = chiffre3g
                    End If
                    triangles0.signe2.Text = ":"

                End If
            End If

            ' Third row: the upper neighbour's b number against this piece's 1, in chiffre5 and
            ' chiffre6 with signe3.
            If trh1 = 1 Then

                If operation = 1 Then
                    triangles0.chiffre5.Text = chiffre4b
                    triangles0.chiffre6.Text = chiffre1h
                    triangles0.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        triangles0.chiffre5.Text = chiffre4b
                        triangles0.chiffre6.Text = chiffre1h
                    Else
                        triangles0.chiffre5.Text = chiffre1h
                        triangles0.chiffre6.Text = chiffre4b
                    End If
                    triangles0.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        triangles0.chiffre5.Text = chiffre4b
                        triangles0.chiffre6.Text = chiffre1h
                    Else
                        triangles0.chiffre5.Text = chiffre1h
                        triangles0.chiffre6.Text = chiffre4b
                    End If
                    triangles0.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        triangles0.chiffre5.Text = chiffre4b
                        triangles0.chiffre6.Text = chiffre1h
                    Else
                        triangles0.chiffre5.Text = chiffre1h
                        triangles0.chiffre6.Text = chiffre4b
                    End If
                    triangles0.signe3.Text = ":"
                End If
            End If

            ' A side with no neighbour has its row filled with "/" and its result box disabled, so
            ' nothing can be entered there.
            If trd1 = 0 Then
                triangles0.chiffre3.Text = "/"
                triangles0.chiffre4.Text = "/"
                triangles0.resultat2.Text = "/"
                triangles0.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                triangles0.chiffre5.Text = "/"
                triangles0.chiffre6.Text = "/"
                triangles0.resultat3.Text = "/"
                triangles0.resultat3.Enabled = False
            End If
            ' When only the first row is used, the total box is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                triangles0.total.Text = "/"
                triangles0.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used operand gets a label built from nombrechiffre
            ' followed by " x". The m labels of blanked rows are left as they are.
            If chiffremultiple = 1 Then
                triangles0.m1.Text = nombrechiffre & " x"
                triangles0.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    triangles0.m3.Text = nombrechiffre & " x"
                    triangles0.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    triangles0.m5.Text = nombrechiffre & " x"
                    triangles0.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If


        ' Second attempt, reached only when no triangle accepted the piece on its right. Now the
        ' piece is anchored 30 px left of a placed triangle, so that triangle's g side meets this
        ' piece's d side.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle37_4.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the anchor's g side is named, as in coul12_3g.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()

                                ' The same ±10 px window, centred 30 px left of the placed
                                ' triangle. For example, a triangle at Left 200 accepts a piece
                                ' released anywhere from Left 160 to 180 at a matching Top.
                                If (triangle37_4.Top - ctrl.Top <= 10 And triangle37_4.Top - ctrl.Top >= -10) And (triangle37_4.Left - (ctrl.Left - 30) <= 10 And triangle37_4.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' Kept as chiffre2g and paired with this piece's 7 in the
                                        ' first row.
                                        chiffre2g = chiffreg

                                        triangle37_4.Top = ctrl.Top
                                        triangle37_4.Left = ctrl.Left - 30
                                        triangle37_4.Enabled = False

                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle37_4.Top = triangle37_1.Top
                                        triangle37_4.Left = triangle37_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next


            Next

            ' Neighbour on this piece's g side: a placed triangle exactly 30 px to the left whose
            ' d side has couleur 3 or 4. Its number becomes chiffre3d for the second row.
            If trg2 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle37_4.Left - 30 = ctrl2.Left And triangle37_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle37_4.Top = triangle37_1.Top
                                            triangle37_4.Left = triangle37_1.Left
                                            triangle37_4.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If


            ' The h-side test is the same as in the first attempt (53 px above, b side of couleur
            ' 2 or 4), but it sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        'coul23_4b
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle37_4.Top - 53 = ctrl3.Top And triangle37_4.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle37_4.Top = triangle37_1.Top
                                            triangle37_4.Left = triangle37_1.Left
                                            triangle37_4.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If

            ' The overlap check repeats because the piece may have been snapped to a new spot in
            ' this attempt.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_4.Top = ctrl4.Top And triangle37_4.Left = ctrl4.Left And ctrl4.Name <> "triangle37_4" Then
                                    triangle37_4.Enabled = True
                                    triangle37_4.Top = triangle37_1.Top
                                    triangle37_4.Left = triangle37_1.Left
                                    triangle37_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows for the second attempt: the anchor's g number with 7, the left neighbour's d
            ' number with 4, and the upper neighbour's b number with 1, ordered and signed as in
            ' the first attempt.
            If trg2 = 1 Then
                Dim triangles0 As New calculseul
                triangles0.Show()

                If operation = 1 Then
                    triangles0.chiffre1.Text = chiffre2g
                    triangles0.chiffre2.Text = chiffre1d
                    triangles0.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' For operation 2 with chiffre2g = 9 the row reads 9 - 7; with chiffre2g = 5
                    ' it reads 7 - 5.
                    If chiffre2g > chiffre1d Then
                        triangles0.chiffre1.Text = chiffre2g
                        triangles0.chiffre2.Text = chiffre1d
                    Else
                        triangles0.chiffre1.Text = chiffre1d
                        triangles0.chiffre2.Text = chiffre2g
                    End If

                    triangles0.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        triangles0.chiffre1.Text = chiffre2g
                        triangles0.chiffre2.Text = chiffre1d
                    Else
                        triangles0.chiffre1.Text = chiffre1d
                        triangles0.chiffre2.Text = chiffre2g
                    End If
                    triangles0.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        triangles0.chiffre1.Text = chiffre2g
                        triangles0.chiffre2.Text = chiffre1d
                    Else
                        triangles0.chiffre1.Text = chiffre1d
                        triangles0.chiffre2.Text = chiffre2g

                    End If
                    triangles0.signe1.Text = ":"

                End If
                ' The second row pairs the left neighbour's d number with this piece's 4.
                If trd2 = 1 Then

                    If operation = 1 Then
                        triangles0.chiffre3.Text = chiffre3d
                        triangles0.chiffre4.Text = chiffre1g
                        triangles0.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            triangles0.chiffre3.Text = chiffre3d
                            triangles0.chiffre4.Text = chiffre1g
                        Else
                            triangles0.chiffre3.Text = chiffre1g
                            triangles0.chiffre4.Text = chiffre3d
                        End If
                        triangles0.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            triangles0.chiffre3.Text = chiffre3d
                            triangles0.chiffre4.Text = chiffre1g
                        Else
                            triangles0.chiffre3.Text = chiffre1g
                            triangles0.chiffre4.Text = chiffre3d
                        End If
                        triangles0.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            triangles0.chiffre3.Text = chiffre3d
                            triangles0.chiffre4.Text = chiffre1g
                        Else
                            triangles0.chiffre3.Text = chiffre1g
                            triangles0.chiffre4.Text = chiffre3d
                        End If
                        triangles0.signe2.Text = ":"

                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        triangles0.chiffre5.Text = chiffre4b
                        triangles0.chiffre6.Text = chiffre1h
                        triangles0.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            triangles0.chiffre5.Text = chiffre4b
                            triangles0.chiffre6.Text = chiffre1h
                        Else
                            triangles0.chiffre5.Text = chiffre1h
                            triangles0.chiffre6.Text = chiffre4b
                        End If
                        triangles0.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            triangles0.chiffre5.Text = chiffre4b
                            triangles0.chiffre6.Text = chiffre1h
                        Else
                            triangles0.chiffre5.Text = chiffre1h
                            triangles0.chiffre6.Text = chiffre4b
                        End If
                        triangles0.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            triangles0.chiffre5.Text = chiffre4b
                            triangles0.chiffre6.Text = chiffre1h
                        Else
                            triangles0.chiffre5.Text = chiffre1h
                            triangles0.chiffre6.Text = chiffre4b
                        End If
                        triangles0.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour are blanked and their result boxes disabled, as in the
                ' first attempt.
                If trd2 = 0 Then
                    triangles0.chiffre3.Text = "/"
                    triangles0.chiffre4.Text = "/"
                    triangles0.resultat2.Text = "/"
                    triangles0.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    triangles0.chiffre5.Text = "/"
                    triangles0.chiffre6.Text = "/"
                    triangles0.resultat3.Text = "/"
                    triangles0.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    triangles0.total.Text = "/"
                    triangles0.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    triangles0.m1.Text = nombrechiffre & " x"
                    triangles0.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        triangles0.m3.Text = nombrechiffre & " x"
                        triangles0.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        triangles0.m5.Text = nombrechiffre & " x"
                        triangles0.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, only if neither side anchor worked. The piece is placed 53 px below a
        ' placed triangle, so its h side meets that triangle's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle37_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()

                                ' The window centres on the spot 53 px below the placed triangle.
                                ' Example: a triangle at Top 100, Left 200 and the piece released
                                ' at Top 160, Left 195 give 160 - 100 - 53 = 7 and 195 - 200 = -5,
                                ' so the piece snaps to Top 153, Left 200.
                                If (triangle37_4.Top - ctrl.Top - 53 <= 10 And triangle37_4.Top - ctrl.Top - 53 >= -10) And (triangle37_4.Left - ctrl.Left <= 10 And triangle37_4.Left - ctrl.Left >= -10) Then
                                    ' couleur 2 or 4 on the b side accepts; any other value sends
                                    ' the piece home and ends the method.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        triangle37_4.Top = ctrl.Top + 53
                                        triangle37_4.Left = ctrl.Left
                                        triangle37_4.Enabled = False

                                        trg3 = 1
                                    Else
                                        triangle37_4.Top = triangle37_1.Top
                                        triangle37_4.Left = triangle37_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next


            Next

            ' The d-side neighbour 30 px to the left feeds the second row through chiffre3d and
            ' trd3.
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle37_4.Left - 30 = ctrl2.Left And triangle37_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle37_4.Top = triangle37_1.Top
                                            triangle37_4.Left = triangle37_1.Left
                                            triangle37_4.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If

            ' In this attempt the third row comes from the right neighbour's g side, not from a
            ' triangle above, because the h side is already taken by the anchor.
            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle37_4.Left + 30 = ctrl3.Left And triangle37_4.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            ' Kept as chiffre4g and paired with this piece's 7 in
                                            ' the third row.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle37_4.Top = triangle37_1.Top
                                            triangle37_4.Left = triangle37_1.Left
                                            triangle37_4.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If

            ' The overlap check is repeated for the position set by the third attempt.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_4.Top = ctrl4.Top And triangle37_4.Left = ctrl4.Left And ctrl4.Name <> "triangle37_4" Then
                                    triangle37_4.Enabled = True
                                    triangle37_4.Top = triangle37_1.Top
                                    triangle37_4.Left = triangle37_1.Left
                                    triangle37_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows for the third attempt: the anchor's b number with 1, the left neighbour's d
            ' number with 4, and the right neighbour's g number with 7.
            If trg3 = 1 Then
                Dim triangles0 As New calculseul
                triangles0.Show()

                If operation = 1 Then
                    triangles0.chiffre1.Text = chiffre2b
                    triangles0.chiffre2.Text = chiffre1h
                    triangles0.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        triangles0.chiffre1.Text = chiffre2b
                        triangles0.chiffre2.Text = chiffre1h
                    Else
                        triangles0.chiffre1.Text = chiffre1h
                        triangles0.chiffre2.Text = chiffre2b
                    End If

                    triangles0.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        triangles0.chiffre1.Text = chiffre2b
                        triangles0.chiffre2.Text = chiffre1h
                    Else
                        triangles0.chiffre1.Text = chiffre1h
                        triangles0.chiffre2.Text = chiffre2b
                    End If
                    triangles0.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        triangles0.chiffre1.Text = chiffre2b
                        triangles0.chiffre2.Text = chiffre1h
                    Else
                        triangles0.chiffre1.Text = chiffre1h
                        triangles0.chiffre2.Text = chiffre2b
                    End If
                    triangles0.signe1.Text = ":"

                End If
                If trd3 = 1 Then

                    If operation = 1 Then
                        triangles0.chiffre3.Text = chiffre3d
                        triangles0.chiffre4.Text = chiffre1g
                        triangles0.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            triangles0.chiffre3.Text = chiffre3d
                            triangles0.chiffre4.Text = chiffre1g
                        Else
                            triangles0.chiffre3.Text = chiffre1g
                            triangles0.chiffre4.Text = chiffre3d
                        End If
                        triangles0.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            triangles0.chiffre3.Text = chiffre3d
                            triangles0.chiffre4.Text = chiffre1g
                        Else
                            triangles0.chiffre3.Text = chiffre1g
                            triangles0.chiffre4.Text = chiffre3d
                        End If
                        triangles0.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            triangles0.chiffre3.Text = chiffre3d
                            triangles0.chiffre4.Text = chiffre1g
                        Else
                            triangles0.chiffre3.Text = chiffre1g
                            triangles0.chiffre4.Text = chiffre3d
                        End If
                        triangles0.signe2.Text = ":"

                    End If
                End If

                ' trh3 here means the right neighbour was found, so chiffre5 and chiffre6 carry a
                ' g number and this piece's d number.
                If trh3 = 1 Then
                    If operation = 1 Then
                        triangles0.chiffre5.Text = chiffre4g
                        triangles0.chiffre6.Text = chiffre1d
                        triangles0.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            triangles0.chiffre5.Text = chiffre4g
                            triangles0.chiffre6.Text = chiffre1d
                        Else
                            triangles0.chiffre5.Text = chiffre1d
                            triangles0.chiffre6.Text = chiffre4g
                        End If
                        triangles0.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            triangles0.chiffre5.Text = chiffre4g
                            triangles0.chiffre6.Text = chiffre1d
                        Else
                            triangles0.chiffre5.Text = chiffre1d
                            triangles0.chiffre6.Text = chiffre4g
                        End If
                        triangles0.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            triangles0.chiffre5.Text = chiffre4g
                            triangles0.chiffre6.Text = chiffre1d
                        Else
                            triangles0.chiffre5.Text = chiffre1d
                            triangles0.chiffre6.Text = chiffre4g
                        End If
                        triangles0.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows are blanked and disabled, and the total as well when both are
                ' missing.
                If trd3 = 0 Then
                    triangles0.chiffre3.Text = "/"
                    triangles0.chiffre4.Text = "/"
                    triangles0.resultat2.Text = "/"
                    triangles0.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    triangles0.chiffre5.Text = "/"
                    triangles0.chiffre6.Text = "/"
                    triangles0.resultat3.Text = "/"
                    triangles0.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    triangles0.total.Text = "/"
                    triangles0.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    triangles0.m1.Text = nombrechiffre & " x"
                    triangles0.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        triangles0.m3.Text = nombrechiffre & " x"
                        triangles0.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        triangles0.m5.Text = nombrechiffre & " x"
                        triangles0.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No attempt anchored, for example because the piece was still low near socle1 or no
        ' placed triangle was in range. The piece returns to triangle37_1's spot and keeps its
        ' Enabled state.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle37_4.Top = triangle37_1.Top
            triangle37_4.Left = triangle37_1.Left
        End If
        ' At most one anchor flag can be set, since each later attempt runs only when the earlier
        ' ones failed. Each accepted drop therefore adds exactly one to compteurtriangle, which is
        ' shown in compteur. Drops rejected by a neighbour or an overlap end earlier and never
        ' reach this count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
