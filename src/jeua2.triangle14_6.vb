' Handles the release of the triangle14_6 piece on Panel1. A right-button release swaps it for
' triangle14_1, and any other release tries to snap it next to a piece that is already placed. A
' placed piece is an odd-indexed triangle control whose Enabled is False. For each candidate the
' handler builds a "coul…" name, calls couleur_triangle to fill couleur and, when the colour is
' accepted, calls chiffrage and keeps chiffred, chiffreg or chiffreb. Three placements are tried
' in order: an anchor 30 px to the left, then 30 px to the right, then 53 px above, each followed
' by checks on the other neighbours and an overlap test. A success opens a calculseul window and
' raises compteurtriangle; a refused colour or an overlap sends the piece back to triangle14_1's
' position.
Imports System.Media
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports System.Drawing.Drawing2D
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The three placement blocks share the module-level variables triangle, ctrl, couleur,
    ''' couleur1, chiffre and the chiffreN results. Each block writes them in a fixed order: a name,
    ''' then couleur_triangle or chiffrage, then a read of the result. Moving one of these steps
    ''' changes which piece's value ends up in the calculation window.
    ''' </summary>
    Private Sub triangle14_6_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle14_6.MouseUpEvent

        ' Button value 2 hides this face and brings triangle14_1 to the front in its place. The
        ' handler leaves here, so the placement passes below do not run for this drop.
        If (e.button = 2) Then
            triangle14_6.Visible = False
            triangle14_1.Visible = True
            triangle14_1.BringToFront()
            Exit Sub

        End If


        ' Button value 1 only clears _mouseDown; the code below handles placement for any button but
        ' the right one.
        If (e.button = 1) Then
            _mouseDown = False
        End If


        ' The flags are reset on every release because they are shared state. trgN records that
        ' block N found an anchor, and trdN and trhN record its two extra neighbours. If stale
        ' values stayed, an earlier drop could open a window or raise the counter for this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        '=================SUR LE 1ER TOUR=================
        chiffre1g = 6
        chiffre1d = 9
        chiffre1h = 6

        ' The loops build 61 × 3 names with b = 1, 3, 5 and scan Panel1.Controls for each one,
        ' which is 183 full scans per pass. Names with no control are skipped. Because 6 is even,
        ' triangle14_6 can never be its own anchor here.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls


                    If ctrl.Name = triangle Then

                        ' Enabled = False is the marker for a placed piece. The height test allows
                        ' snapping only when the piece's top is more than one triangle1_1 height
                        ' above socle1's top. A drop lower than that matches nothing and falls
                        ' through to the reset near the end.
                        If ctrl.Enabled = False And triangle14_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8-letter "triangle" prefix. For
                            ' example, "triangle14_3" gives "14_3", so couleur1 becomes
                            ' "coul14_3d", which names the anchor's "d" side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call, and couleur is read right
                            ' after it. The same order (name, call, read) is repeated in every
                            ' pass below.
                            couleur_triangle()
                            ' The drop is tolerated within ±10 on each axis around the spot 30 to
                            ' the right of the anchor. For example, an anchor at Left 100, Top 200
                            ' and a drop at Left 135, Top 195 give differences of 5 and −5. The
                            ' drop is accepted and snaps to Left 130, Top 200.
                            If triangle14_6.Top - ctrl.Top <= 10 And triangle14_6.Top - ctrl.Top >= -10 And triangle14_6.Left - (ctrl.Left + 30) <= 10 And triangle14_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side colour code 1 or 4 is accepted, so 4 acts as a
                                ' match for every side in the checks below.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is fed the same "coul…d" name, and its result is
                                    ' taken from chiffred at once. It is kept in chiffre2d for the
                                    ' first window row.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    triangle14_6.Top = ctrl.Top
                                    triangle14_6.Left = ctrl.Left + 30


                                    ' Disabling the piece marks it as placed. The overlap test
                                    ' further down relies on this, which is why it must skip
                                    ' triangle14_6 by name. The loop keeps scanning after a snap,
                                    ' so a later nearby piece is compared against the snapped
                                    ' position.
                                    triangle14_6.Enabled = False
                                    trg1 = 1

                                Else
                                    ' The first nearby anchor with a refused colour ends the whole
                                    ' handler. The left, right and vertical blocks are not tried,
                                    ' and neither the window nor the counter is touched.
                                    triangle14_6.Top = triangle14_1.Top
                                    triangle14_6.Left = triangle14_1.Left
                                    Exit Sub

                                End If
                            End If

                        End If
                    End If
                Next


            Next
        Next
        '=============================OPERATION SUR LE TOUR DE LIGNE================================================


        If trg1 = 1 Then


            ' This pass runs only after a snap. The piece now sits exactly on the grid, so the
            ' neighbour test can use exact equality instead of the ±10 tolerance.
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls


                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The neighbour sits exactly 30 to the right on the same Top, and
                                ' its "g" side is the one checked.
                                If triangle14_6.Left + 30 = ctrl2.Left And triangle14_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg is copied into chiffre3g for the second window
                                        ' row before any later chiffrage call runs.
                                        chiffre3g = chiffreg


                                        trd1 = 1
                                    Else
                                        ' This rejection comes after the piece was snapped and
                                        ' disabled. Enabled is therefore restored so the piece can
                                        ' be dragged again. trg1 is already 1, but Exit Sub skips
                                        ' both the window and the counter.
                                        triangle14_6.Top = triangle14_1.Top
                                        triangle14_6.Left = triangle14_1.Left
                                        triangle14_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next


                Next
            Next
        End If


        '=============================OPERATION SUR LE TOUR DE LIGNE================================================


        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls


                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The upper neighbour sits exactly 53 above at the same Left, and
                                ' its "b" side is the one checked. Colour 3 or 4 is accepted.
                                If triangle14_6.Top - 53 = ctrl3.Top And triangle14_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds the third window row in this block and
                                        ' also in block 2, which writes the same variable.
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        triangle14_6.Top = triangle14_1.Top
                                        triangle14_6.Left = triangle14_1.Left
                                        triangle14_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next


                Next
            Next
        End If

        '================fenetre calcul sur l'operation de la 1ere ligne=====================================================
        For h = 1 To 61
            ' The overlap test looks at even-indexed pieces (2, 4, 6). triangle14_6 is in that set
            ' and is disabled after a snap, which is why it is excluded by name.
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls


                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' Any other placed even-indexed piece at exactly the same Top and Left
                            ' means two pieces would share one spot. The placement is then undone
                            ' even though every colour matched, and the handler exits before the
                            ' window opens.
                            If triangle14_6.Top = ctrl4.Top And triangle14_6.Left = ctrl4.Left And ctrl4.Name <> "triangle14_6" Then
                                triangle14_6.Enabled = True
                                triangle14_6.Top = triangle14_1.Top
                                triangle14_6.Left = triangle14_1.Left
                                triangle14_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The window opens only when the left anchor was found. Each row of calculseul pairs one
        ' neighbour value with one of this piece's own values and shows the sign of the current
        ' operation.
        If trg1 = 1 Then
            'affichage calcul
            Dim calcul3 As New calculseul
            calcul3.Show()
            ' The operation codes are 1 for +, 2 for −, 3 for x and 4 for :. Any other value
            ' leaves the first row's operands and sign unset.
            If operation = 1 Then
                calcul3.chiffre1.Text = chiffre2d
                calcul3.chiffre2.Text = chiffre1g
                calcul3.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value is placed first. For example, chiffre2d = 4 and
                ' chiffre1g = 6 give "6 - 4". A tie shows chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul3.chiffre1.Text = chiffre2d
                    calcul3.chiffre2.Text = chiffre1g
                Else
                    calcul3.chiffre1.Text = chiffre1g
                    calcul3.chiffre2.Text = chiffre2d
                End If

                calcul3.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(Rnd() * 2 + 1) yields 1 or 2, since Rnd is in [0, 1). The two multiplication
                ' operands are therefore shown in a random order. Randomize reseeds the generator
                ' before each draw.
                Randomize()
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    calcul3.chiffre1.Text = chiffre2d
                    calcul3.chiffre2.Text = chiffre1g
                Else
                    calcul3.chiffre1.Text = chiffre1g
                    calcul3.chiffre2.Text = chiffre2d
                End If

                calcul3.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' Division also puts the larger value first, so the larger value is always shown
                ' as the dividend.
                If chiffre2d > chiffre1g Then
                    calcul3.chiffre1.Text = chiffre2d
                    calcul3.chiffre2.Text = chiffre1g
                Else
                    calcul3.chiffre1.Text = chiffre1g
                    calcul3.chiffre2.Text = chiffre2d
                End If

                calcul3.signe1.Text = ":"
            End If


            'End fenetre calcul
            If trd1 = 1 Then
                ' The second row is filled only when the right-hand neighbour matched. It pairs
                ' chiffre3g with this piece's chiffre1d and follows the same ordering rules as the
                ' first row.
                If operation = 1 Then
                    calcul3.chiffre3.Text = chiffre3g
                    calcul3.chiffre4.Text = chiffre1d
                    calcul3.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul3.chiffre3.Text = chiffre3g
                        calcul3.chiffre4.Text = chiffre1d
                    Else
                        calcul3.chiffre3.Text = chiffre1d
                        calcul3.chiffre4.Text = chiffre3g
                    End If

                    calcul3.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul3.chiffre3.Text = chiffre3g
                        calcul3.chiffre4.Text = chiffre1d
                    Else
                        calcul3.chiffre3.Text = chiffre1d
                        calcul3.chiffre4.Text = chiffre3g
                    End If

                    calcul3.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calcul3.chiffre3.Text = chiffre3g
                        calcul3.chiffre4.Text = chiffre1d
                    Else
                        calcul3.chiffre3.Text = chiffre1d
                        calcul3.chiffre4.Text = chiffre3g
                    End If
                    calcul3.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the upper neighbour's chiffre4b with chiffre1h, using the same
            ' per-operation ordering.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul3.chiffre5.Text = chiffre4b
                    calcul3.chiffre6.Text = chiffre1h
                    calcul3.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul3.chiffre5.Text = chiffre4b
                        calcul3.chiffre6.Text = chiffre1h
                    Else
                        calcul3.chiffre5.Text = chiffre1h
                        calcul3.chiffre6.Text = chiffre4b
                    End If

                    calcul3.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul3.chiffre5.Text = chiffre4b
                        calcul3.chiffre6.Text = chiffre1h
                    Else
                        calcul3.chiffre5.Text = chiffre1h
                        calcul3.chiffre6.Text = chiffre4b
                    End If

                    calcul3.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul3.chiffre5.Text = chiffre4b
                        calcul3.chiffre6.Text = chiffre1h
                    Else
                        calcul3.chiffre5.Text = chiffre1h
                        calcul3.chiffre6.Text = chiffre4b
                    End If
                    calcul3.signe3.Text = ":"
                End If
            End If
            ' When a row has no neighbour, its operands and result show "/". The result box is
            ' disabled so it cannot be filled in.
            If trd1 = 0 Then
                calcul3.chiffre3.Text = "/"
                calcul3.chiffre4.Text = "/"
                calcul3.resultat2.Text = "/"
                calcul3.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul3.chiffre5.Text = "/"
                calcul3.chiffre6.Text = "/"
                calcul3.resultat3.Text = "/"
                calcul3.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing. In that case the
            ' first row is the only calculation.
            If trd1 = 0 And trh1 = 0 Then
                calcul3.total.Text = "/"
                calcul3.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the labels of each shown operand are prefixed with
            ' nombrechiffre and " x". m1 and m2 are always set, and the others only for rows that
            ' exist.
            If chiffremultiple = 1 Then
                calcul3.m1.Text = nombrechiffre & " x"
                calcul3.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul3.m3.Text = nombrechiffre & " x"
                    calcul3.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul3.m5.Text = nombrechiffre & " x"
                    calcul3.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ' Block 2 runs only when no left anchor was found. It tries an anchor 30 to the right,
        ' whose "g" side must carry colour 2 or 4.
        If trg1 = 0 Then





            'fenetre calcul===================================================
            For a = 1 To 61
                For b = 1 To 5 Step 2


                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls


                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle14_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The ±10 window is centred on the spot 30 to the left of the
                                ' anchor. For example, an anchor at Left 200 accepts drops from
                                ' Left 160 to 180 before snapping to 170.
                                If triangle14_6.Top - ctrl.Top <= 10 And triangle14_6.Top - ctrl.Top >= -10 And triangle14_6.Left - (ctrl.Left - 30) <= 10 And triangle14_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle14_6.Top = ctrl.Top
                                        triangle14_6.Left = ctrl.Left - 30


                                        triangle14_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path, which records that the
                                        ' piece was placed to the left of its anchor.
                                        gauche = 1
                                    Else
                                        triangle14_6.Top = triangle14_1.Top
                                        triangle14_6.Left = triangle14_1.Left
                                        ' A refused colour here ends the handler, as in block 1,
                                        ' so the vertical block is not tried.
                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If
                    Next


                Next
            Next


            ' After snapping left of the anchor, this pass looks exactly 30 further left for a
            ' piece whose "d" side shows colour 1 or 4.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2


                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls


                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle14_6.Left - 30 = ctrl2.Left And triangle14_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is shared with block 3, which writes the
                                            ' same variable for its left neighbour.
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle14_6.Top = triangle14_1.Top
                                            triangle14_6.Left = triangle14_1.Left
                                            triangle14_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next


                    Next
                Next
            End If


            '==================triangle du haut =================================
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls


                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' The upper neighbour is checked the same way as in block 1:
                                    ' exactly 53 above, "b" side, colour 3 or 4.
                                    If triangle14_6.Top - 53 = ctrl3.Top And triangle14_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle14_6.Top = triangle14_1.Top
                                            triangle14_6.Left = triangle14_1.Left
                                            triangle14_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next


                    Next
                Next
            End If

            '================fenetre calcul sur l'operation de la 1ere ligne=====================================================
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls


                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                ' This is the same overlap test as in block 1. A second placed
                                ' piece on the snapped spot undoes the placement and exits.
                                If triangle14_6.Top = ctrl4.Top And triangle14_6.Left = ctrl4.Left And ctrl4.Name <> "triangle14_6" Then
                                    triangle14_6.Enabled = True
                                    triangle14_6.Top = triangle14_1.Top
                                    triangle14_6.Left = triangle14_1.Left
                                    triangle14_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The rows pair chiffre2g with chiffre1d, then chiffre3d with chiffre1g, then
            ' chiffre4b with chiffre1h. Each row follows the same operation rules as in block 1.
            If trg2 = 1 Then
                'affichage calcul
                Dim calcul5 As New calculseul
                calcul5.Show()
                If operation = 1 Then
                    calcul5.chiffre1.Text = chiffre2g
                    calcul5.chiffre2.Text = chiffre1d
                    calcul5.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction again puts the larger value first. For example, chiffre2g = 3
                    ' and chiffre1d = 9 give "9 - 3".
                    If chiffre2g > chiffre1d Then
                        calcul5.chiffre1.Text = chiffre2g
                        calcul5.chiffre2.Text = chiffre1d
                    Else
                        calcul5.chiffre1.Text = chiffre1d
                        calcul5.chiffre2.Text = chiffre2g
                    End If

                    calcul5.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul5.chiffre1.Text = chiffre2g
                        calcul5.chiffre2.Text = chiffre1d
                    Else
                        calcul5.chiffre1.Text = chiffre1d
                        calcul5.chiffre2.Text = chiffre2g
                    End If

                    calcul5.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calcul5.chiffre1.Text = chiffre2g
                        calcul5.chiffre2.Text = chiffre1d
                    Else
                        calcul5.chiffre1.Text = chiffre1d
                        calcul5.chiffre2.Text = chiffre2g
                    End If

                    calcul5.signe1.Text = ":"
                End If

                'End fenetre calcul
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul5.chiffre3.Text = chiffre3d
                        calcul5.chiffre4.Text = chiffre1g
                        calcul5.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul5.chiffre3.Text = chiffre3d
                            calcul5.chiffre4.Text = chiffre1g
                        Else
                            calcul5.chiffre3.Text = chiffre1g
                            calcul5.chiffre4.Text = chiffre3d
                        End If

                        calcul5.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul5.chiffre3.Text = chiffre3d
                            calcul5.chiffre4.Text = chiffre1g
                        Else
                            calcul5.chiffre3.Text = chiffre1g
                            calcul5.chiffre4.Text = chiffre3d
                        End If

                        calcul5.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul5.chiffre3.Text = chiffre3d
                            calcul5.chiffre4.Text = chiffre1g
                        Else
                            calcul5.chiffre3.Text = chiffre1g
                            calcul5.chiffre4.Text = chiffre3d
                        End If
                        calcul5.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul5.chiffre5.Text = chiffre4b
                        calcul5.chiffre6.Text = chiffre1h
                        calcul5.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul5.chiffre5.Text = chiffre4b
                            calcul5.chiffre6.Text = chiffre1h
                        Else
                            calcul5.chiffre5.Text = chiffre1h
                            calcul5.chiffre6.Text = chiffre4b
                        End If

                        calcul5.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul5.chiffre5.Text = chiffre4b
                            calcul5.chiffre6.Text = chiffre1h
                        Else
                            calcul5.chiffre5.Text = chiffre1h
                            calcul5.chiffre6.Text = chiffre4b
                        End If

                        calcul5.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul5.chiffre5.Text = chiffre4b
                            calcul5.chiffre6.Text = chiffre1h
                        Else
                            calcul5.chiffre5.Text = chiffre1h
                            calcul5.chiffre6.Text = chiffre4b
                        End If
                        calcul5.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked with "/" and their results disabled, using trd2 and
                ' trh2 instead of the block 1 flags.
                If trd2 = 0 Then
                    calcul5.chiffre3.Text = "/"
                    calcul5.chiffre4.Text = "/"
                    calcul5.resultat2.Text = "/"
                    calcul5.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul5.chiffre5.Text = "/"
                    calcul5.chiffre6.Text = "/"
                    calcul5.resultat3.Text = "/"
                    calcul5.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul5.total.Text = "/"
                    calcul5.total.Enabled = False
                End If
                ' The multiplier prefix follows the same rule as in block 1, restricted to the
                ' rows found in this block.
                If chiffremultiple = 1 Then
                    calcul5.m1.Text = nombrechiffre & " x"
                    calcul5.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul5.m3.Text = nombrechiffre & " x"
                        calcul5.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul5.m5.Text = nombrechiffre & " x"
                        calcul5.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If


        End If


        ' Block 3 runs only when neither horizontal anchor was found. It tries to hang the piece
        ' below a placed piece whose "b" side shows colour 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            'fenetre calcul===================================================
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls


                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle14_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The piece is tolerated within ±10 of the spot 53 below the
                                ' anchor at the same Left. For example, an anchor at Top 100
                                ' accepts Tops from 143 to 163 and snaps to 153.
                                If triangle14_6.Top - ctrl.Top - 53 <= 10 And triangle14_6.Top - ctrl.Top - 53 >= -10 And triangle14_6.Left - ctrl.Left <= 10 And triangle14_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' chiffre2b is kept for the first row before the piece is
                                        ' moved exactly 53 below the anchor and disabled as
                                        ' placed.
                                        triangle14_6.Top = ctrl.Top + 53
                                        triangle14_6.Left = ctrl.Left

                                        triangle14_6.Enabled = False
                                        trg3 = 1

                                    Else

                                        ' A refused colour on the nearest upper anchor sends the
                                        ' piece home and ends the handler without a window.
                                        triangle14_6.Top = triangle14_1.Top
                                        triangle14_6.Left = triangle14_1.Left
                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If
                    Next


                Next
            Next

            '=============================OPERATION SUR LE TOUR DE LIGNE================================================


            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls


                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The left neighbour sits exactly 30 to the left, and its "d"
                                    ' side must show colour 1 or 4.
                                    If triangle14_6.Left - 30 = ctrl2.Left And triangle14_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle14_6.Top = triangle14_1.Top
                                            triangle14_6.Left = triangle14_1.Left
                                            ' Because the piece was already disabled when it
                                            ' snapped below its anchor, Enabled is restored before
                                            ' returning it.
                                            triangle14_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next


                    Next
                Next
            End If


            '=============================OPERATION SUR LE TOUR DE LIGNE================================================

            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls


                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The right neighbour sits exactly 30 to the right, and its
                                    ' "g" side must show colour 2 or 4. Its value goes to
                                    ' chiffre4g.
                                    If triangle14_6.Left + 30 = ctrl3.Left And triangle14_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            triangle14_6.Top = triangle14_1.Top
                                            triangle14_6.Left = triangle14_1.Left
                                            triangle14_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next


                    Next
                Next
            End If

            '================fenetre calcul sur l'operation de la 1ere ligne=====================================================
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls


                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                ' This overlap test mirrors the two above and must stay after all
                                ' neighbour passes. Otherwise a piece could be placed onto an
                                ' occupied spot.
                                If triangle14_6.Top = ctrl4.Top And triangle14_6.Left = ctrl4.Left And ctrl4.Name <> "triangle14_6" Then
                                    triangle14_6.Enabled = True
                                    triangle14_6.Top = triangle14_1.Top
                                    triangle14_6.Left = triangle14_1.Left
                                    triangle14_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The rows pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g with
            ' chiffre1d. The third row here comes from the right neighbour rather than from the
            ' upper one.
            If trg3 = 1 Then
                'affichage calcul
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2b
                    calcul2.chiffre2.Text = chiffre1h
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul2.chiffre1.Text = chiffre2b
                        calcul2.chiffre2.Text = chiffre1h
                    Else
                        calcul2.chiffre1.Text = chiffre1h
                        calcul2.chiffre2.Text = chiffre2b
                    End If

                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2b
                        calcul2.chiffre2.Text = chiffre1h
                    Else
                        calcul2.chiffre1.Text = chiffre1h
                        calcul2.chiffre2.Text = chiffre2b
                    End If

                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        calcul2.chiffre1.Text = chiffre2b
                        calcul2.chiffre2.Text = chiffre1h
                    Else
                        calcul2.chiffre1.Text = chiffre1h
                        calcul2.chiffre2.Text = chiffre2b
                    End If

                    calcul2.signe1.Text = ":"
                End If


                'End fenetre calcul
                If trd3 = 1 Then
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
                        mul = Int(Rnd() * 2 + 1)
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

                ' The third row uses the "g" value of the right-hand neighbour, so it is compared
                ' with chiffre1d instead of chiffre1h.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4g
                        calcul2.chiffre6.Text = chiffre1d
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul2.chiffre5.Text = chiffre4g
                            calcul2.chiffre6.Text = chiffre1d
                        Else
                            calcul2.chiffre5.Text = chiffre1d
                            calcul2.chiffre6.Text = chiffre4g
                        End If

                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4g
                            calcul2.chiffre6.Text = chiffre1d
                        Else
                            calcul2.chiffre5.Text = chiffre1d
                            calcul2.chiffre6.Text = chiffre4g
                        End If

                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul2.chiffre5.Text = chiffre4g
                            calcul2.chiffre6.Text = chiffre1d
                        Else
                            calcul2.chiffre5.Text = chiffre1d
                            calcul2.chiffre6.Text = chiffre4g
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are blanked and their result boxes disabled, as in the
                ' other blocks.
                If trd3 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' The multiplier labels are set for this block's rows under the same
                ' chiffremultiple rule.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' No anchor was found in any block, either because the drop was too low or because nothing
        ' was within ±10. The piece goes back to triangle14_1's position and stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle14_6.Top = triangle14_1.Top
            triangle14_6.Left = triangle14_1.Left
        End If
        ' Only successful placements reach this point. Every rejection exits earlier, so
        ' compteurtriangle counts placed pieces and the compteur label shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
