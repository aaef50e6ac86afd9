' Handles the mouse release on the draggable picture triangle20_2 by trying to snap it next to an
' already placed piece, checking the colour code of each edge it touches, and on success opening a
' calculseul form with one arithmetic row per matching edge. Three placements are tried in turn:
' 30 pixels right of an anchor, 30 pixels left of one, or 53 pixels below one. Each placement runs
' only while the earlier anchor flags are still 0. Each placement scans Panel1 for disabled
' controls named triangle<n>_<k>, sets couleur1 before calling couleur_triangle() and reading
' couleur, and sets chiffre before calling chiffrage() and reading chiffred, chiffreg or chiffreb.
' Any wrong code or overlap puts the piece back on triangle20_1's position and leaves the handler,
' while a full match adds one to compteurtriangle.
Imports Module1
Imports Module2
Imports System.IO.Directory
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Because the later placements test the earlier trg flags, one release opens at most one
    ''' calculseul form and raises the counter by at most one.
    ''' </summary>
    Private Sub triangle20_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle20_2.MouseUpEvent
        ' The right button swaps in triangle20_3 and brings it in front, and the left button ends
        ' the drag. The placement checks below do not run after a right release.
        If e.button = 2 Then


            triangle20_2.Visible = False

            triangle20_3.Visible = True
            triangle20_3.BringToFront()
            Exit Sub


        End If

        ' Only button 1 clears _mouseDown, but any button other than 2 still falls through to the
        ' placement checks below.
        If e.button = 1 Then

            _mouseDown = False
        End If

        ' The flags are reset on every release: trg1/trd1/trh1 belong to the right-hand placement,
        ' trg2/trd2/trh2 to the left-hand one and trg3/trd3/trh3 to the one below. In each group
        ' the first flag marks the anchor, the second the side neighbour and the third the extra
        ' neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own edge numbers. chiffre1g always meets a neighbour's "d" number,
        ' chiffre1d a "g" number and chiffre1h a "b" number, whichever placement succeeds.
        chiffre1g = 7
        chiffre1d = 7
        chiffre1h = 1


        'détermine en quelle position est lâchée la figure
        For a = 1 To 61 Step 1
            ' Only odd second indices (1, 3, 5) are scanned as anchors; triangle20_2 has an even
            ' index, so it can never be its own anchor.
            For b = 1 To 5 Step 2
                ' The loops try 61 × 3 = 183 names such as "triangle12_3", and each name is found
                ' by walking every control in Panel1.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A control is an anchor only when it is disabled, which is the mark this
                        ' handler sets on a snapped piece. The drop must also be at least one
                        ' piece height above the base: with socle1.Top at 500 and triangle1_1 53
                        ' high, Top must be under 447.
                        If ctrl.Enabled = False And triangle20_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid(triangle, 9, 12) skips the 8-character "triangle" prefix, so
                            ' triangle12_3 gives "coul12_3d". couleur_triangle() is called after
                            ' couleur1 is set, and couleur is read after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The snap window is ±10 pixels around the spot 30 pixels right of the
                            ' anchor. With the anchor at Top 100, Left 200, a drop at Top 106,
                            ' Left 224 gives differences of 6 and -6 and snaps to Top 100, Left
                            ' 230.
                            If triangle20_2.Top - ctrl.Top <= 10 And triangle20_2.Top - ctrl.Top >= -10 And triangle20_2.Left - (ctrl.Left + 30) <= 10 And triangle20_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 1 and 4 are accepted on this edge. A touching anchor
                                ' with any other code rejects the drop at once instead of trying
                                ' the other placements.
                                If couleur = 1 Or couleur = 4 Then
                                    ' The same key is handed to chiffrage(), and the number it
                                    ' yields is kept in chiffre2d for the first exercise row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Moving to the exact spot matters because the neighbour and
                                    ' overlap scans below compare positions with strict equality,
                                    ' not the ±10 window.
                                    triangle20_2.Top = ctrl.Top
                                    triangle20_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same state the
                                    ' anchor and neighbour tests look for.
                                    triangle20_2.Enabled = False

                                    trg1 = 1
                                Else
                                    ' On a wrong colour the piece returns to triangle20_1's
                                    ' position. Exiting here skips the counter and the calculation
                                    ' form.
                                    triangle20_2.Top = triangle20_1.Top
                                    triangle20_2.Left = triangle20_1.Left

                                    Exit Sub
                                End If
                            End If


                        End If
                    End If


                Next
            Next
        Next

        ' This looks for a second neighbour: a placed piece exactly 30 pixels right of the snapped
        ' piece on the same row, whose "g" code must be 3 or 4.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Strict equality works here only because the piece was just
                                ' snapped to an exact offset from its anchor.
                                If triangle20_2.Left + 30 = ctrl2.Left And triangle20_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A touching neighbour with the wrong code undoes the
                                        ' snap, and re-enabling lets the piece be dragged again.
                                        ' trg1 stays 1, but the early exit keeps it from being
                                        ' counted.
                                        triangle20_2.Top = triangle20_1.Top
                                        triangle20_2.Left = triangle20_1.Left
                                        triangle20_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' This looks for the upper neighbour: a placed piece exactly 53 pixels higher at the same
        ' Left, whose "b" code must be 2 or 4 and is paired with chiffre1h.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' The 53-pixel offset matches the one the third placement uses
                                ' when it snaps a piece below its anchor.
                                If triangle20_2.Top - 53 = ctrl3.Top And triangle20_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else

                                        triangle20_2.Top = triangle20_1.Top
                                        triangle20_2.Left = triangle20_1.Left
                                        triangle20_2.Enabled = True

                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next
                Next
            Next
        End If


        ' The overlap scan covers even indices 2, 4 and 6, and it runs even when no anchor was
        ' found. A disabled piece at exactly the same Top and Left sends this one back.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            ' The name test stops triangle20_2, which may now be disabled at its
                            ' own spot, from counting as an overlap with itself.
                            If triangle20_2.Top = ctrl4.Top And triangle20_2.Left = ctrl4.Left And ctrl4.Name <> "triangle20_2" Then

                                triangle20_2.Enabled = True


                                triangle20_2.Top = triangle20_1.Top
                                triangle20_2.Left = triangle20_1.Left
                                triangle20_2.Enabled = True

                                Exit Sub
                            End If

                        End If
                    End If

                Next
            Next
        Next

        ' Each successful placement builds one exercise form. Rows 2 and 3 are filled only for
        ' neighbours that matched.
        If trg1 = 1 Then
            Dim calcul As New calculseul()

            ' Show is non-modal, so the handler carries on and fills the fields while the form is
            ' already on screen.
            calcul.Show()

            ' operation picks the sign for every row: 1 addition, 2 subtraction, 3 multiplication,
            ' 4 division. Any other value leaves the row's numbers and sign unset.
            If operation = 1 Then

                ' Addition keeps the anchor's number first with no reordering.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then


                ' Subtraction puts the larger number first, so chiffre2d 3 and chiffre1g 7 are
                ' shown as 7 - 3.
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer. Rnd() is in [0, 1), so Int(2 * Rnd() +
                ' 1) is 1 or 2; for example, Rnd 0.73 gives Int(2.46) = 2, which shows the piece's
                ' own number first.
                Randomize()
                'nombre aléatoire entre 1 et 2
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

                ' Division also puts the larger number first, so 3 and 7 become 7 : 3.
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"
            End If


            ' Row 2 pairs the right-hand neighbour's "g" number, chiffre3g, with chiffre1d, using
            ' the same sign and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then

                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then


                    ' This is the larger-first rule for subtraction, applied to chiffre3g and
                    ' chiffre1d.
                    If chiffre3g > chiffre1d Then

                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = "-"

                ElseIf operation = 3 Then

                    ' This is an independent coin toss, so row 2's factor order need not match row
                    ' 1's.
                    Randomize()
                    'nombre aléatoire entre 1 et 2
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


            ' Row 3 pairs the upper neighbour's "b" number, chiffre4b, with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then

                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"

                ElseIf operation = 2 Then


                    ' If chiffre4b equals chiffre1h, the else branch runs, which gives the same
                    ' display either way.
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
                    'nombre aléatoire entre 1 et 2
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


            ' A row with no matching neighbour shows "/" in its operands and result, and its
            ' answer box is disabled, so only matched edges ask for an answer.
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

            ' With neither extra row, the total box is also disabled, leaving one exercise on the
            ' form.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row's two operand labels get nombrechiffre
            ' followed by " x". The labels for rows 2 and 3 are set only when their neighbour
            ' matched.
            If chiffremultiple = 1 Then

                calcul.m1.Text = nombrechiffre & " " & "x"

                calcul.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " " & "x"

                    calcul.m4.Text = nombrechiffre & " " & "x"

                End If

                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " " & "x"
                    calcul.m6.Text = nombrechiffre & " " & "x"
                End If
            End If

        End If

        'à gauche
        If trg1 = 0 Then
            ' The second placement runs only when no right-hand anchor was found. Here the piece
            ' snaps 30 pixels left of an anchor whose "g" code must be 3 or 4.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            ' This uses the same base guard as the first placement; the neighbour
                            ' scans below do not repeat it.
                            If ctrl.Enabled = False And triangle20_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The window is ±10 around the spot 30 pixels left of the anchor.
                                ' An anchor at Left 200 accepts drops from Left 160 to 180 and
                                ' snaps the piece to Left 170.
                                If triangle20_2.Top - ctrl.Top <= 10 And triangle20_2.Top - ctrl.Top >= -10 And triangle20_2.Left - (ctrl.Left - 30) <= 10 And triangle20_2.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's "g" number goes to chiffre2g and is later
                                        ' paired with chiffre1d in row 1.
                                        chiffre2g = chiffreg

                                        triangle20_2.Top = ctrl.Top
                                        triangle20_2.Left = ctrl.Left - 30
                                        triangle20_2.Enabled = False

                                        trg2 = 1
                                        gauche = 1

                                    Else

                                        triangle20_2.Top = triangle20_1.Top
                                        triangle20_2.Left = triangle20_1.Left

                                        ' A wrong anchor code ends the handler before the third
                                        ' placement is tried.
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' This looks for a side neighbour exactly 30 pixels further left on the same row. Its
            ' "d" code must be 1 or 4, and its number lands in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle20_2.Left - 30 = ctrl2.Left And triangle20_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle20_2.Top = triangle20_1.Top
                                            triangle20_2.Left = triangle20_1.Left
                                            ' The piece was disabled by the snap just above, so it
                                            ' is re-enabled along with the return to
                                            ' triangle20_1's position.
                                            triangle20_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' This looks for the upper neighbour 53 pixels higher, with the same colour and number
            ' rules as in the first placement, writing chiffre4b.
            If trg2 = 1 Then


                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle20_2.Top - 53 = ctrl3.Top And triangle20_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle20_2.Top = triangle20_1.Top
                                            triangle20_2.Left = triangle20_1.Left
                                            triangle20_2.Enabled = True

                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next
                    Next
                Next
            End If


            ' The overlap scan is repeated against the left-hand snap position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle20_2.Top = ctrl4.Top And triangle20_2.Left = ctrl4.Left And ctrl4.Name <> "triangle20_2" Then

                                    triangle20_2.Enabled = True


                                    triangle20_2.Top = triangle20_1.Top
                                    triangle20_2.Left = triangle20_1.Left
                                    triangle20_2.Enabled = True


                                    Exit Sub
                                End If

                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' In the left-hand form, row 1 is chiffre2g against chiffre1d, row 2 is chiffre3d against
        ' chiffre1g, and row 3 is chiffre4b against chiffre1h.
        If trg2 = 1 Then
            Dim calcul As New calculseul()

            calcul.Show()

            If operation = 1 Then

                calcul.chiffre1.Text = chiffre2g
                calcul.chiffre2.Text = chiffre1d
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then


                ' Larger first: chiffre2g 9 and chiffre1d 7 show as 9 - 7, while 5 and 7 show as 7
                ' - 5.
                If chiffre2g > chiffre1d Then

                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                Else
                    calcul.chiffre1.Text = chiffre1d
                    calcul.chiffre2.Text = chiffre2g
                End If

                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' The random order is drawn as in the first form, giving 1 or 2.
                Randomize()
                'nombre aléatoire entre 1 et 2
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then

                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d

                Else
                    calcul.chiffre1.Text = chiffre1d
                    calcul.chiffre2.Text = chiffre2g

                End If

                calcul.signe1.Text = "x"


            ElseIf operation = 4 Then

                ' Division puts the larger number first, as in subtraction.
                If chiffre2g > chiffre1d Then

                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                Else
                    calcul.chiffre1.Text = chiffre1d
                    calcul.chiffre2.Text = chiffre2g
                End If

                calcul.signe1.Text = ":"
            End If


            ' Row 2 reuses chiffre3d from the left-hand neighbour against this piece's chiffre1g.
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

                    ' Each row draws its own factor order.
                    Randomize()
                    'nombre aléatoire entre 1 et 2
                    mul = Int((2 * Rnd()) + 1)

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


            ' Row 3 is the upper neighbour's chiffre4b against chiffre1h.
            If trh2 = 1 Then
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
                    'nombre aléatoire entre 1 et 2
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


            ' Unmatched rows are blanked with "/" and locked, the same rule as in the right-hand
            ' form.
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

            ' The total is only left open when at least one extra row exists.
            If trd2 = 0 And trh2 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' The nombrechiffre prefixes follow the same per-row rule as in the first form.
            If chiffremultiple = 1 Then

                calcul.m1.Text = nombrechiffre & " " & "x"

                calcul.m2.Text = nombrechiffre & " " & "x"
                If trd2 = 1 Then
                    calcul.m3.Text = nombrechiffre & " " & "x"

                    calcul.m4.Text = nombrechiffre & " " & "x"

                End If

                If trh2 = 1 Then

                    calcul.m5.Text = nombrechiffre & " " & "x"
                    calcul.m6.Text = nombrechiffre & " " & "x"
                End If
            End If
        End If

        'en haut
        If trg1 = 0 And trg2 = 0 Then
            ' The third placement runs only when neither side placement found an anchor. The piece
            ' lands 53 pixels below an anchor whose "b" code must be 2 or 4.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            ' Without this guard a drop just above the base could hang a piece
                            ' below an anchor inside the base area.
                            If ctrl.Enabled = False And triangle20_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The window is Top − anchor Top − 53 within ±10, with Left within
                                ' ±10. An anchor at Top 100 and a drop at Top 160 give 7, so the
                                ' piece snaps to Top 153 at the anchor's Left.
                                If triangle20_2.Top - ctrl.Top - 53 <= 10 And triangle20_2.Top - ctrl.Top - 53 >= -10 And triangle20_2.Left - ctrl.Left <= 10 And triangle20_2.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        ' Snapping 53 pixels lower uses the same offset the first
                                        ' two placements test, with Top - 53, for upper
                                        ' neighbours.
                                        triangle20_2.Top = ctrl.Top + 53
                                        triangle20_2.Left = ctrl.Left
                                        triangle20_2.Enabled = False

                                        trg3 = 1

                                    Else

                                        triangle20_2.Top = triangle20_1.Top
                                        triangle20_2.Left = triangle20_1.Left

                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' The left-hand neighbour sits 30 pixels to the left on the snapped row. Its "d" code
            ' must be 1 or 4, and its number is stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle20_2.Left - 30 = ctrl2.Left And triangle20_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle20_2.Top = triangle20_1.Top
                                            triangle20_2.Left = triangle20_1.Left
                                            triangle20_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next
                Next
            End If


            ' The right-hand neighbour sits 30 pixels to the right. Its "g" code must be 3 or 4,
            ' and its number is stored in chiffre4g, with the match flagged in trh3 even though
            ' the neighbour is beside the piece.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle20_2.Left + 30 = ctrl3.Left And triangle20_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle20_2.Top = triangle20_1.Top
                                            triangle20_2.Left = triangle20_1.Left
                                            triangle20_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next
                Next
            End If


            ' This is the final overlap scan for the position below the anchor.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle20_2.Top = ctrl4.Top And triangle20_2.Left = ctrl4.Left And ctrl4.Name <> "triangle20_2" Then

                                    triangle20_2.Enabled = True


                                    triangle20_2.Top = triangle20_1.Top
                                    triangle20_2.Left = triangle20_1.Left
                                    triangle20_2.Enabled = True


                                    Exit Sub
                                End If

                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' In this form, row 1 is chiffre2b against chiffre1h, row 2 is chiffre3d against
        ' chiffre1g, and row 3 is chiffre4g against chiffre1d.
        If trg3 = 1 Then
            Dim calcul As New calculseul()

            calcul.Show()

            If operation = 1 Then

                calcul.chiffre1.Text = chiffre2b
                calcul.chiffre2.Text = chiffre1h
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then


                ' Larger first, as in the other forms; chiffre1h is 1 at this point, so any larger
                ' anchor number leads.
                If chiffre2b > chiffre1h Then

                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                Else
                    calcul.chiffre1.Text = chiffre1h
                    calcul.chiffre2.Text = chiffre2b
                End If

                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' The factor order is a 1-or-2 draw, the same as in the other forms.
                Randomize()
                'nombre aléatoire entre 1 et 2
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then

                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h

                Else
                    calcul.chiffre1.Text = chiffre1h
                    calcul.chiffre2.Text = chiffre2b

                End If

                calcul.signe1.Text = "x"


            ElseIf operation = 4 Then

                ' In division, ties keep chiffre1h first.
                If chiffre2b > chiffre1h Then

                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                Else
                    calcul.chiffre1.Text = chiffre1h
                    calcul.chiffre2.Text = chiffre2b
                End If

                calcul.signe1.Text = ":"
            End If


            ' Row 2 uses the left-hand neighbour's chiffre3d against chiffre1g.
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
                    'nombre aléatoire entre 1 et 2
                    mul = Int((2 * Rnd()) + 1)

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


            ' Row 3 uses the right-hand neighbour's chiffre4g against chiffre1d.
            If trh3 = 1 Then
                If operation = 1 Then

                    calcul.chiffre5.Text = chiffre4g
                    calcul.chiffre6.Text = chiffre1d
                    calcul.signe3.Text = "+"

                ElseIf operation = 2 Then


                    ' Larger first on chiffre4g and chiffre1d; if they are equal, chiffre1d is
                    ' shown first.
                    If chiffre4g > chiffre1d Then

                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                    Else
                        calcul.chiffre5.Text = chiffre1d
                        calcul.chiffre6.Text = chiffre4g
                    End If

                    calcul.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    'nombre aléatoire entre 1 et 2
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d

                    Else
                        calcul.chiffre5.Text = chiffre1d
                        calcul.chiffre6.Text = chiffre4g

                    End If

                    calcul.signe3.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre4g > chiffre1d Then

                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                    Else
                        calcul.chiffre5.Text = chiffre1d
                        calcul.chiffre6.Text = chiffre4g
                    End If

                    calcul.signe3.Text = ":"
                End If

            End If


            ' Missing neighbours blank their rows exactly as in the other two forms.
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

            ' The operand prefixes are applied per active row.
            If chiffremultiple = 1 Then

                calcul.m1.Text = nombrechiffre & " " & "x"

                calcul.m2.Text = nombrechiffre & " " & "x"
                If trd3 = 1 Then
                    calcul.m3.Text = nombrechiffre & " " & "x"

                    calcul.m4.Text = nombrechiffre & " " & "x"

                End If

                If trh3 = 1 Then

                    calcul.m5.Text = nombrechiffre & " " & "x"
                    calcul.m6.Text = nombrechiffre & " " & "x"
                End If
            End If
        End If

        ' When no placement found an anchor, the piece returns to triangle20_1's position still
        ' enabled, and nothing is counted.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle20_2.Top = triangle20_1.Top
            triangle20_2.Left = triangle20_1.Left

        Else
            ' This is reached only after every check passed, since each rejection exits early.
            ' compteurtriangle rises by one and is shown in compteur.
            If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
                compteurtriangle = compteurtriangle + 1
                compteur.Text = compteurtriangle
            End If
        End If


    End Sub


End Class
