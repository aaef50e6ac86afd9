' Handles the release of the draggable piece triangle40_2 on Panel1, either swapping it for
' triangle40_3 on a right click or trying to lock it beside a piece that is already placed
' (disabled). Three placement modes run in turn: right of a placed piece, left of one, then below
' one. Each later mode runs only when the earlier ones found no anchor. After a snap, the code
' checks the other sides for exactly aligned neighbours, requiring the code that couleur_triangle
' leaves in couleur to match, and reading edge values through chiffrage. A mismatch or an occupied
' slot sends the piece back to triangle40_1's position and ends the handler; otherwise a
' calculseul form opens with one exercise row per touching edge, and compteurtriangle goes up.
Imports System.Math
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The piece's Top and Left at the moment of release are the drop position that every test
    ''' below works from.
    ''' </summary>
    Private Sub triangle40_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle40_2.MouseUpEvent
        ' A right click swaps in triangle40_3 in the same place. The drop checks below do not run
        ' after a right release.
        If e.button = 2 Then
            triangle40_2.Visible = False
            triangle40_3.Visible = True
            ' BringToFront puts triangle40_3 above any overlapping controls of Panel1 in z-order.
            triangle40_3.BringToFront()
            Exit Sub

        End If
        ' Only a left release clears _mouseDown; a middle or other button release skips this but
        ' still runs the drop checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Each placement mode has three flags. trg is set when the anchor matched, and trd and trh
        ' are set when a second or third neighbour matched. They are cleared on every release
        ' because the blocks below decide what to run, and what the form shows, from them alone.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' Fixed values for this piece, each paired in a calculseul row with a value read from a
        ' touching piece. chiffre1g meets a piece on its left, chiffre1d meets one on its right,
        ' and chiffre1h meets one above or below, in all three modes.
        chiffre1g = 8
        chiffre1d = 7
        chiffre1h = 8

        ' Mode 1 looks for a placed piece that triangle40_2 was dropped just to the right of. Only
        ' the names triangleN_1, _3 and _5 for N from 1 to 61 are tried. Each name is matched by
        ' walking all of Panel1.Controls, so a name with no control is simply skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A disabled control counts as placed. The height test only accepts drops
                        ' whose Top is above socle1.Top minus one piece height; for example, with
                        ' socle1.Top 500 and triangle1_1.Height 50, Top must be under 450.
                        If ctrl.Enabled = False And triangle40_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives "coul12_3d". couleur_triangle is then called, and
                            ' its result is read from couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            couleur_triangle()

                            ' This is the snap window: both offsets from the spot 30 px right of
                            ' the anchor must lie within ±10 px. For example, an anchor at Left
                            ' 100, Top 200 with a drop at Left 137, Top 195 gives offsets of 7 and
                            ' -5, so the piece snaps to Left 130, Top 200.
                            If triangle40_2.Top - ctrl.Top <= 10 And triangle40_2.Top - ctrl.Top >= -10 And triangle40_2.Left - (ctrl.Left + 30) <= 10 And triangle40_2.Left - (ctrl.Left + 30) >= -10 Then


                                ' Only codes 2 and 4 accept a neighbour on this side. Any other
                                ' code rejects the drop at once, without scanning the remaining
                                ' names.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage is fed the same key through chiffre; the value for
                                    ' a d key is then read from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' Snapping to the exact offset is what lets the neighbour
                                    ' scans below compare coordinates with plain equality instead
                                    ' of a tolerance.
                                    triangle40_2.Top = ctrl.Top
                                    triangle40_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same test applied
                                    ' to every other piece. Because of this, the occupied-slot
                                    ' scan must exclude triangle40_2 by name.
                                    triangle40_2.Enabled = False
                                    trg1 = 1

                                Else
                                    triangle40_2.Top = triangle40_1.Top
                                    triangle40_2.Left = triangle40_1.Left
                                    ' Leaving here keeps all flags at zero, so no form opens and
                                    ' the counter does not change.
                                    Exit Sub
                                End If

                            End If

                        End If

                    End If

                Next 'ctrl in pic

            Next b

        Next a

        ' This is the neighbour to the right: an exactly aligned placed piece 30 px to the right
        ' must show code 3 or 4 under its g key. Its value goes to chiffre3g and sets trd1.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()


                                ' Only exact equality counts, so a piece that is one pixel off is
                                ' ignored rather than rejected.
                                If triangle40_2.Left + 30 = ctrl2.Left And triangle40_2.Top = ctrl2.Top Then


                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        ' The snap above already disabled the piece, so a
                                        ' rejection here must re-enable it. Otherwise the piece
                                        ' would still pass the placed test when back at
                                        ' triangle40_1's spot.
                                        triangle40_2.Top = triangle40_1.Top
                                        triangle40_2.Left = triangle40_1.Left
                                        triangle40_2.Enabled = True
                                        Exit Sub


                                    End If


                                End If

                            End If

                        End If
                    Next 'ctrl2 in pic
                Next d

            Next c

        End If

        ' This is the neighbour above: a placed piece at the same Left whose Top is 53 less must
        ' show code 1 or 4 under its b key. For example, a piece at Top 200 matches one at Top
        ' 147.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()


                                If triangle40_2.Top - 53 = ctrl3.Top And triangle40_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else

                                        ' This rejection also re-enables the piece, as with the
                                        ' right-hand neighbour, because it was disabled by the
                                        ' snap.
                                        triangle40_2.Top = triangle40_1.Top
                                        triangle40_2.Left = triangle40_1.Left
                                        triangle40_2.Enabled = True
                                        Exit Sub

                                    End If


                                End If

                            End If

                        End If
                    Next 'ctrl3 in pic

                Next g


            Next f

        End If     'If trg1 = 1 Then


        '--------------------------------------------------box triangle4
        For h = 1 To 61
            ' This is the occupied-slot check. A placed even-numbered piece (_2, _4, _6) at
            ' exactly the piece's position means the slot is taken. triangle40_2 is itself
            ' even-numbered and, after a snap, disabled, so without the name test it would always
            ' reject itself.
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle40_2.Top = ctrl4.Top And triangle40_2.Left = ctrl4.Left And ctrl4.Name <> "triangle40_2" Then
                                ' Besides moving the piece back, this re-enables it and exits
                                ' before any form or counter update, so a blocked drop leaves no
                                ' trace.
                                triangle40_2.Enabled = True
                                triangle40_2.Top = triangle40_1.Top
                                triangle40_2.Left = triangle40_1.Left
                                triangle40_2.Enabled = True
                                Exit Sub


                            End If
                        End If

                    End If
                Next ' ctrl4 in pic

            Next i
        Next h

        ' This builds the exercise form for mode 1. Row 1 pairs the anchor value chiffre2d with
        ' chiffre1g, row 2 pairs the right neighbour's chiffre3g with chiffre1d, and row 3 pairs
        ' the upper neighbour's chiffre4b with chiffre1h.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation picks the sign of every row: 1 for "+", 2 for "-", 3 for "x" and 4 for
            ' ":". Any other value sets neither the operands nor the sign of the row.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"


            ElseIf operation = 2 Then


                ' For subtraction, whichever value compares greater goes first; for example, 3 and
                ' 8 are shown as 8 - 3.
                If chiffre2d > chiffre1g Then


                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0,1), so Int(2 * Rnd() + 1) is 1 or 2. For example, a
                ' Rnd of 0.7 gives Int(2.4) = 2, which puts chiffre1g first, so the order of the
                ' factors is random.
                Randomize()

                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division uses the same greater-first ordering as subtraction.
                If chiffre2d > chiffre1g Then


                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"

            End If

            ' Row 2 is filled only when the right-hand neighbour matched. The same four-way choice
            ' on operation is applied to chiffre3g and chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    ' For example, chiffre3g 2 against chiffre1d 7 is shown as 7 - 2.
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

                    mul = Int(2 * Rnd() + 1)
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


            ' Row 3 is filled only when the piece above matched, pairing chiffre4b with chiffre1h.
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

                    mul = Int(2 * Rnd() + 1)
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

            ' A row without a neighbour shows "/" in all its boxes, and its answer box is
            ' disabled.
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



            ' total is disabled only when row 1 is the sole real row.
            If trd1 = 0 And trh1 = 0 Then


                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If


            ' When chiffremultiple is 1, each filled row's operands get the prefix nombrechiffre &
            ' " x"; for example, with nombrechiffre 3 each reads "3 x" before the number. Rows 2
            ' and 3 get the prefix only if they were matched.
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

        ' Mode 2 is tried only when mode 1 found no anchor. The drop is compared with the spot 30
        ' px left of a placed piece, whose g key must show code 3 or 4.
        If trg1 = 0 Then
            ''------------------------------------------pour triangle3 vide
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle40_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' For example, an anchor at Left 100 gives a target Left of 70,
                                ' and a drop at Left 78 is 8 away, so it snaps to 70.
                                If triangle40_2.Top - ctrl.Top <= 10 And triangle40_2.Top - ctrl.Top >= -10 And triangle40_2.Left - (ctrl.Left - 30) <= 10 And triangle40_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle40_2.Top = ctrl.Top
                                        triangle40_2.Left = ctrl.Left - 30
                                        triangle40_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this mode and is never cleared in
                                        ' this handler.
                                        gauche = 1

                                    Else
                                        triangle40_2.Top = triangle40_1.Top
                                        triangle40_2.Left = triangle40_1.Left
                                        ' As in mode 1, this rejection exits with every flag at
                                        ' zero.
                                        Exit Sub
                                    End If


                                End If

                            End If

                        End If

                    Next 'ctrl in pic

                Next b

            Next a


            ' This is the neighbour to the left: an exactly aligned placed piece 30 px to the left
            ' must show code 2 or 4 under its d key. Its value goes to chiffre3d and sets trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle40_2.Left - 30 = ctrl2.Left And triangle40_2.Top = ctrl2.Top Then


                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            ' The piece was disabled by the snap, so the rejection
                                            ' re-enables it while sending it back.
                                            triangle40_2.Top = triangle40_1.Top
                                            triangle40_2.Left = triangle40_1.Left
                                            triangle40_2.Enabled = True
                                            Exit Sub


                                        End If


                                    End If

                                End If

                            End If
                        Next 'ctrl2 in pic
                    Next d

                Next c

            End If

            ' The upper neighbour is checked as in mode 1 and reuses chiffre4b; per release, only
            ' one mode's block reaches a form.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()

                                    If triangle40_2.Top - 53 = ctrl3.Top And triangle40_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else

                                            triangle40_2.Top = triangle40_1.Top
                                            triangle40_2.Left = triangle40_1.Left
                                            triangle40_2.Enabled = True
                                            Exit Sub

                                        End If


                                    End If

                                End If

                            End If
                        Next 'ctrl3 in pic

                    Next g


                Next f

            End If

            '--------------------------------------------------box triangle4
            For h = 1 To 61
                ' The occupied-slot scan is repeated for a mode 2 snap, again excluding
                ' triangle40_2 itself.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle40_2.Top = ctrl4.Top And triangle40_2.Left = ctrl4.Left And ctrl4.Name <> "triangle40_2" Then
                                    triangle40_2.Enabled = True
                                    triangle40_2.Top = triangle40_1.Top
                                    triangle40_2.Left = triangle40_1.Left
                                    triangle40_2.Enabled = True
                                    Exit Sub


                                End If
                            End If

                        End If
                    Next ' ctrl4 in pic

                Next i
            Next h

            ''-----------------------------------calculseul


            If trg2 = 1 Then
                ' Rows for mode 2: chiffre2g is paired with chiffre1d, chiffre3d with chiffre1g,
                ' and chiffre4b with chiffre1h.
                Dim calcul1 As New calculseul
                calcul1.Show()
                If operation = 1 Then
                    calcul1.chiffre1.Text = chiffre2g
                    calcul1.chiffre2.Text = chiffre1d
                    calcul1.signe1.Text = "+"


                ElseIf operation = 2 Then


                    ' For example, with chiffre2g 9 and chiffre1d 7, row 1 reads 9 - 7.
                    If chiffre2g > chiffre1d Then


                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g

                    End If

                    calcul1.signe1.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()

                    ' Int(2 * Rnd() + 1) is 1 or 2, so the order of the factors is random.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d

                    Else

                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If

                    calcul1.signe1.Text = "x"

                ElseIf operation = 4 Then


                    If chiffre2g > chiffre1d Then


                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g

                    End If


                    calcul1.signe1.Text = ":"

                End If

                ' Row 2 appears only if the left-hand neighbour matched.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calcul1.chiffre3.Text = chiffre3d
                        calcul1.chiffre4.Text = chiffre1g
                        calcul1.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g

                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If

                        calcul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()


                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else

                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g

                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = ":"
                    End If
                End If

                ' Row 3 appears only if the piece above matched.
                If trh2 = 1 Then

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
                        Randomize()

                        mul = Int(2 * Rnd() + 1)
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



                ' Unmatched rows are blanked with "/" and their answer boxes are disabled.
                If trd2 = 0 Then
                    calcul1.chiffre3.Text = "/"
                    calcul1.chiffre4.Text = "/"
                    calcul1.resultat2.Text = "/"

                    calcul1.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    calcul1.chiffre5.Text = "/"
                    calcul1.chiffre6.Text = "/"
                    calcul1.resultat3.Text = "/"
                    calcul1.resultat3.Enabled = False
                End If

                ' With neither neighbour matched, the total box is also blanked and disabled.
                If trd2 = 0 And trh2 = 0 Then


                    calcul1.total.Text = "/"
                    calcul1.total.Enabled = False

                End If

                ' The "x" prefixes follow the same rule as in mode 1.
                If chiffremultiple = 1 Then
                    calcul1.m1.Text = nombrechiffre & " x"
                    calcul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul1.m3.Text = nombrechiffre & " x"
                        calcul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul1.m5.Text = nombrechiffre & " x"
                        calcul1.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If 'fin gauche

        End If
        '-----------------------------------5+5
        If trg1 = 0 And trg2 = 0 Then

            ' Mode 3 runs only when modes 1 and 2 both failed. The drop is compared with the spot
            ' 53 px below a placed piece, whose b key must show code 1 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle40_2.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()

                                ' For example, an anchor at Top 100, Left 40 with a drop at Top
                                ' 158, Left 45 gives offsets of 158 - 100 - 53 = 5 and 5, so the
                                ' piece snaps to Top 153, Left 40.
                                If triangle40_2.Top - ctrl.Top - 53 <= 10 And triangle40_2.Top - ctrl.Top - 53 >= -10 And triangle40_2.Left - ctrl.Left <= 10 And triangle40_2.Left - ctrl.Left >= -10 Then


                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()

                                        chiffre2b = chiffreb
                                        triangle40_2.Top = ctrl.Top + 53
                                        triangle40_2.Left = ctrl.Left
                                        triangle40_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle40_2.Top = triangle40_1.Top
                                        triangle40_2.Left = triangle40_1.Left
                                        ' A bad colour code ends the handler with every flag at
                                        ' zero.
                                        Exit Sub
                                    End If


                                End If

                            End If

                        End If

                    Next 'ctrl in pic

                Next b

            Next a


            ' This is the left-hand neighbour in mode 3: code 2 or 4 under its d key, with the
            ' value going to chiffre3d and setting trd3.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"


                                    couleur_triangle()

                                    If triangle40_2.Left - 30 = ctrl2.Left And triangle40_2.Top = ctrl2.Top Then


                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            ' The piece was disabled by the snap, so it is
                                            ' re-enabled on the way back.
                                            triangle40_2.Top = triangle40_1.Top
                                            triangle40_2.Left = triangle40_1.Left
                                            triangle40_2.Enabled = True

                                            Exit Sub


                                        End If


                                    End If

                                End If

                            End If
                        Next 'ctrl2 in pic
                    Next d

                Next c

            End If
            ' This is the right-hand neighbour in mode 3. Unlike in modes 1 and 2, the third flag
            ' trh3 here records a piece 30 px to the right (code 3 or 4 under its g key, value in
            ' chiffre4g), not a piece above.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle40_2.Left + 30 = ctrl3.Left And triangle40_2.Top = ctrl3.Top Then


                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else
                                            triangle40_2.Top = triangle40_1.Top
                                            triangle40_2.Left = triangle40_1.Left
                                            triangle40_2.Enabled = True

                                            Exit Sub


                                        End If


                                    End If


                                End If

                            End If
                        Next 'ctrl3 in pic

                    Next g


                Next f

            End If

            '--------------------------------------------------box triangle4
            For h = 1 To 61
                ' The occupied-slot scan is repeated for a mode 3 snap.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle40_2.Top = ctrl4.Top And triangle40_2.Left = ctrl4.Left And ctrl4.Name <> "triangle40_2" Then
                                    triangle40_2.Enabled = True
                                    triangle40_2.Top = triangle40_1.Top
                                    triangle40_2.Left = triangle40_1.Left
                                    triangle40_2.Enabled = True
                                    Exit Sub


                                End If
                            End If

                        End If
                    Next ' ctrl4 in pic

                Next i
            Next h


            ''-----------------------------------calculseul


            If trg3 = 1 Then

                ' Rows for mode 3: chiffre2b is paired with chiffre1h, chiffre3d with chiffre1g,
                ' and chiffre4g with chiffre1d.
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

                    ' The same 1-or-2 draw decides which factor comes first.
                    mul = Int(2 * Rnd() + 1)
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



                ' Row 2 appears only if the left-hand neighbour matched.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Row 3 uses chiffre4g from the right-hand neighbour and chiffre1d.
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

                        mul = Int(2 * Rnd() + 1)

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

                ' Unmatched rows are blanked with "/" and their answer boxes are disabled.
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

                ' With only the anchor row real, the total box is disabled.
                If trd3 = 0 And trh3 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False

                End If

                ' The "x" prefixes follow the same rule as in the other modes.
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

            End If 'fin du 5+5

        End If
        '-----------------------------------pour triangle vide au centre
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No mode found an anchor, so the piece returns to triangle40_1's position. No form
            ' opens and the counter is unchanged.
            triangle40_2.Top = triangle40_1.Top
            triangle40_2.Left = triangle40_1.Left

        End If

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Every rejection path exits earlier, so reaching this point with a flag set means a
            ' completed placement. compteurtriangle is shared form state, and the compteur label
            ' shows it.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
