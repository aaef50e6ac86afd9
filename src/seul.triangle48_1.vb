' Handles releasing the mouse on one draggable triangle piece on Panel1 and decides whether the
' piece may stay where it was dropped. The handler tries three placements in turn: just right of a
' placed anchor piece, just left of one, or directly above one. Each try snaps within a 10-pixel
' window, then checks the touching neighbours through couleur_triangle and chiffrage, which share
' the fields couleur1, couleur, chiffre and chiffred/chiffreg/chiffreh with this code. The flags
' trg*, trd* and trh* are cleared on every call and record which try and which neighbours matched,
' so later blocks depend on the order of the scans. Any mismatch or overlap sends the piece back
' to triangle48_2's position; a success opens a calculseul form with up to three arithmetic rows
' and raises the placement counter.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A drop runs up to three placement tries, each made of an anchor scan, neighbour scans and an
    ''' overlap scan. It ends either with the piece snapped, disabled and a calculation form open,
    ''' or with the piece moved back to triangle48_2's position. Every failure leaves through Exit
    ''' Sub, which skips the counter update at the end.
    ''' </summary>
    Private Sub triangle48_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle48_1.MouseUpEvent
        ' Button 2 (right) swaps to triangle48_2: this one is hidden and the other shown on top.
        ' The placement checks below do not run on this piece.
        If e.button = 2 Then
            triangle48_1.Visible = False
            triangle48_2.Visible = True
            triangle48_2.BringToFront()
            Exit Sub

        End If
        ' Only the left button ends the drag state. A release with any button other than 1 or 2
        ' still falls through to the placement checks below without clearing _mouseDown.
        If e.button = 1 Then
            _mouseDown = False

        End If
        ' All nine flags start at 0 on each drop. trg1/trg2/trg3 say which of the three tries
        ' snapped the piece; trd and trh mark a matched side neighbour and a matched piece below
        ' for that try. They must be cleared before any scan runs, because later blocks test them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the values on this piece's own three sides. Each exercise row pairs one of
        ' them with the value read from the touching side of a neighbour; for example, the first
        ' try pairs chiffre1g = 2 with the anchor's d-side value.
        chiffre1g = 2
        chiffre1d = 7
        chiffre1b = 4
        ' First try: look for a placed piece that this one sits just to the right of. Names are
        ' built as triangle<a>_<b> with b = 2, 4 or 6, and Panel1.Controls is searched for each
        ' name, so only even-numbered pieces can serve as anchors here.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' The scan does not stop at the first match. A later anchor that is also in range
                ' is compared against the already snapped position.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is one that was already snapped into place. Only
                        ' pieces whose Top is more than one piece height above socle1's Top count
                        ' as anchors; pieces resting lower are ignored.
                        If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest, so triangle12_4 gives coul12_4d. couleur1 has to be set
                            ' before couleur_triangle runs, and couleur is tested right after it,
                            ' so this order must be kept.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Both the vertical offset and the offset from a point 30 pixels right
                            ' of the anchor must lie within -10..10. Example: an anchor at Left
                            ' 100, Top 200 and a drop at Left 135, Top 195 give offsets 5 and -5,
                            ' so the piece snaps. A drop at Left 145 gives an offset of 15, and
                            ' that anchor is skipped.
                            If triangle48_1.Top - ctrl.Top <= 10 And triangle48_1.Top - ctrl.Top >= -10 And triangle48_1.Left - (ctrl.Left + 30) <= 10 And triangle48_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' Couleur values 1 to 4 accept the anchor's d side; any other
                                ' value sends the piece back at once. The piece has not been
                                ' disabled yet in this branch, so Enabled needs no reset.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then


                                    ' chiffre is built the same way as couleur1. After chiffrage
                                    ' the d-side value is read from chiffred and copied to
                                    ' chiffre2d before another call can overwrite it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' Snap to the exact spot, then disable the piece. The
                                    ' neighbour and overlap scans compare exact coordinates, and
                                    ' being disabled is what makes other drops treat this piece as
                                    ' placed.
                                    triangle48_1.Top = ctrl.Top
                                    triangle48_1.Left = ctrl.Left + 30
                                    triangle48_1.Enabled = False

                                    ' trg1 = 1 turns on the neighbour scans and the form below,
                                    ' and it also skips the second and third tries.
                                    trg1 = 1
                                Else

                                    ' Rejected drops always return the piece to wherever
                                    ' triangle48_2 currently sits.
                                    triangle48_1.Top = triangle48_2.Top
                                    triangle48_1.Left = triangle48_2.Left
                                    Exit Sub

                                End If


                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right neighbour check, run only after a snap. A placed piece exactly 30 pixels further
        ' right on the same Top must show couleur 3 or 4 on its g side. A match stores its value
        ' for the second row; a mismatch re-enables this piece and sends it back, undoing the
        ' snap.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality works here because the piece has already been
                                ' moved to grid coordinates.
                                If triangle48_1.Left + 30 = ctrl2.Left And triangle48_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' The g-side value read from chiffreg is kept in
                                        ' chiffre3g, the neighbour operand of the second row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else

                                        triangle48_1.Top = triangle48_2.Top
                                        triangle48_1.Left = triangle48_2.Left
                                        ' The piece was disabled at the snap. It must be enabled
                                        ' again, or the scans of later drops would still treat it
                                        ' as placed.
                                        triangle48_1.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Neighbour below: a placed piece whose Top is exactly 53 pixels lower at the same Left
        ' must show couleur 1 or 4 on its h side. Example: with the piece snapped at Top 200, the
        ' scan looks for a piece at Top 253.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle48_1.Top + 53 = ctrl3.Top And triangle48_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()

                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else

                                        triangle48_1.Top = triangle48_2.Top
                                        triangle48_1.Left = triangle48_2.Left
                                        triangle48_1.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check on odd-numbered pieces (triangle<h>_1, _3, _5), which the scans above
        ' never search. A placed one at exactly the same Top and Left blocks this spot. This scan
        ' runs whether or not the first try snapped, and a hit sends the piece back before any
        ' form opens.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then


                        If Not ctrl4.Enabled Then
                            ' The name test keeps the piece from matching itself, because
                            ' triangle48_1 is one of the odd-numbered names this loop builds.
                            If triangle48_1.Top = ctrl4.Top And triangle48_1.Left = ctrl4.Left And ctrl4.Name <> "triangle48_1" Then
                                triangle48_1.Enabled = True
                                triangle48_1.Top = triangle48_2.Top
                                triangle48_1.Left = triangle48_2.Left
                                triangle48_1.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If

                Next
            Next
        Next


        ' Form for the first try. It is created and shown before its labels are filled, and Timer2
        ' is started and valide.Text set to 1 at the same time.
        If trg1 = 1 Then
            Dim nouveaucalcul As calculseul
            nouveaucalcul = New calculseul
            nouveaucalcul.Show()

            Timer2.Enabled = True

            valide.Text = 1

            ' operation picks the exercise type. 1 is addition with the neighbour value first, 2
            ' is subtraction, 3 is multiplication in random order and 4 is division. Example for
            ' 2: chiffre2d = 5 with chiffre1g = 2 shows 5 - 2, while chiffre2d = 1 shows 2 - 1.
            If operation = 1 Then

                nouveaucalcul.chiffre1.Text = chiffre2d
                nouveaucalcul.chiffre2.Text = chiffre1g
                nouveaucalcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first, which keeps the difference from going
                ' below zero. On a tie the else branch puts chiffre1g first, which shows the same
                ' numbers.
                If chiffre2d > chiffre1g Then

                    nouveaucalcul.chiffre1.Text = chiffre2d
                    nouveaucalcul.chiffre2.Text = chiffre1g
                Else

                    nouveaucalcul.chiffre1.Text = chiffre1g
                    nouveaucalcul.chiffre2.Text = chiffre2d

                End If
                nouveaucalcul.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer. Because Rnd returns a value in [0, 1),
                ' Int(2 * Rnd() + 1) yields 1 or 2: 1 keeps the neighbour value first, 2 swaps the
                ' operands.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then

                    nouveaucalcul.chiffre1.Text = chiffre2d
                    nouveaucalcul.chiffre2.Text = chiffre1g
                Else

                    nouveaucalcul.chiffre1.Text = chiffre1g
                    nouveaucalcul.chiffre2.Text = chiffre2d

                End If

                nouveaucalcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction, larger value first.
                If chiffre2d > chiffre1g Then

                    nouveaucalcul.chiffre1.Text = chiffre2d
                    nouveaucalcul.chiffre2.Text = chiffre1g
                Else

                    nouveaucalcul.chiffre1.Text = chiffre1g
                    nouveaucalcul.chiffre2.Text = chiffre2d

                End If
                nouveaucalcul.signe1.Text = ":"
            End If

            ' Second row, filled only when the right neighbour matched: chiffre3g against this
            ' piece's chiffre1d, with the same ordering rules per operation as the first row.
            If trd1 = 1 Then
                If operation = 1 Then

                    nouveaucalcul.chiffre3.Text = chiffre3g
                    nouveaucalcul.chiffre4.Text = chiffre1d
                    nouveaucalcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then

                        nouveaucalcul.chiffre3.Text = chiffre3g
                        nouveaucalcul.chiffre4.Text = chiffre1d
                    Else

                        nouveaucalcul.chiffre3.Text = chiffre1d
                        nouveaucalcul.chiffre4.Text = chiffre3g

                    End If
                    nouveaucalcul.signe2.Text = "-"
                ElseIf operation = 3 Then

                    ' Each row draws its own random order, so the rows of one multiplication form
                    ' can differ.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        nouveaucalcul.chiffre3.Text = chiffre3g
                        nouveaucalcul.chiffre4.Text = chiffre1d
                    Else

                        nouveaucalcul.chiffre3.Text = chiffre1d
                        nouveaucalcul.chiffre4.Text = chiffre3g

                    End If
                    nouveaucalcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then

                        nouveaucalcul.chiffre3.Text = chiffre3g
                        nouveaucalcul.chiffre4.Text = chiffre1d
                    Else

                        nouveaucalcul.chiffre3.Text = chiffre1d
                        nouveaucalcul.chiffre4.Text = chiffre3g
                    End If
                    nouveaucalcul.signe2.Text = ":"
                End If
            End If


            ' Third row, filled only when the piece below matched: chiffre4h against chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then

                    nouveaucalcul.chiffre5.Text = chiffre4h
                    nouveaucalcul.chiffre6.Text = chiffre1b
                    nouveaucalcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then

                        nouveaucalcul.chiffre5.Text = chiffre4h
                        nouveaucalcul.chiffre6.Text = chiffre1b
                    Else

                        nouveaucalcul.chiffre5.Text = chiffre1b
                        nouveaucalcul.chiffre6.Text = chiffre4h

                    End If
                    nouveaucalcul.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        nouveaucalcul.chiffre5.Text = chiffre4h
                        nouveaucalcul.chiffre6.Text = chiffre1b
                    Else

                        nouveaucalcul.chiffre5.Text = chiffre1b
                        nouveaucalcul.chiffre6.Text = chiffre4h

                    End If
                    nouveaucalcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then

                        nouveaucalcul.chiffre5.Text = chiffre4h
                        nouveaucalcul.chiffre6.Text = chiffre1b
                    Else

                        nouveaucalcul.chiffre5.Text = chiffre1b
                        nouveaucalcul.chiffre6.Text = chiffre4h

                    End If
                    nouveaucalcul.signe3.Text = ":"
                End If
            End If
            ' A row without a matched neighbour gets "/" in every box, and its result box is
            ' disabled, so the form takes answers only for the rows that exist.
            If trd1 = 0 Then
                nouveaucalcul.chiffre3.Text = "/"
                nouveaucalcul.chiffre4.Text = "/"
                nouveaucalcul.resultat2.Text = "/"
                nouveaucalcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                nouveaucalcul.chiffre5.Text = "/"
                nouveaucalcul.chiffre6.Text = "/"
                nouveaucalcul.resultat3.Text = "/"
                nouveaucalcul.resultat3.Enabled = False
            End If
            ' The total box is closed only when both extra rows are missing; with one extra row it
            ' stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                nouveaucalcul.total.Text = "/"
                nouveaucalcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand gets a label of nombrechiffre followed by "
            ' x", but only for the rows actually filled.
            If chiffremultiple = 1 Then
                nouveaucalcul.m1.Text = nombrechiffre & " x"
                nouveaucalcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    nouveaucalcul.m3.Text = nombrechiffre & " x"
                    nouveaucalcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    nouveaucalcul.m5.Text = nombrechiffre & " x"
                    nouveaucalcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second try, run only when the first found no anchor. The piece is now tested as sitting
        ' 30 pixels to the left of a placed even-numbered piece, and that anchor's g side is read.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The same ±10 window is measured from a point 30 pixels left of
                                ' the anchor. Example: an anchor at Left 100 expects the piece
                                ' near Left 70. A drop at Left 62 (offset -8) snaps to 70; one at
                                ' Left 55 (offset -15) does not.
                                If triangle48_1.Top - ctrl.Top <= 10 And triangle48_1.Top - ctrl.Top >= -10 And triangle48_1.Left - (ctrl.Left - 30) <= 10 And triangle48_1.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The anchor's g side must be couleur 3 or 4, the same rule
                                    ' the first try applies to a right neighbour's g side.
                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle48_1.Top = ctrl.Top
                                        triangle48_1.Left = ctrl.Left - 30
                                        triangle48_1.Enabled = False

                                        trg2 = 1
                                        gauche = 1
                                    Else

                                        triangle48_1.Top = triangle48_2.Top
                                        triangle48_1.Left = triangle48_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour: a placed piece exactly 30 pixels further left on the same Top, whose
            ' d side must be couleur 1 to 4. Its value becomes chiffre3d, the neighbour operand of
            ' row two.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle48_1.Left - 30 = ctrl2.Left And triangle48_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else


                                            triangle48_1.Top = triangle48_2.Top
                                            triangle48_1.Left = triangle48_2.Left
                                            triangle48_1.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Piece below, as in the first try: Top + 53 at the same Left, h side couleur 1 or 4,
            ' value into chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle48_1.Top + 53 = ctrl3.Top And triangle48_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else

                                            triangle48_1.Top = triangle48_2.Top
                                            triangle48_1.Left = triangle48_2.Left
                                            triangle48_1.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as in the first try. It runs whenever the first try found no
            ' anchor, whether or not this try snapped.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then


                            If Not ctrl4.Enabled Then

                                If triangle48_1.Top = ctrl4.Top And triangle48_1.Left = ctrl4.Left And ctrl4.Name <> "triangle48_1" Then
                                    triangle48_1.Enabled = True
                                    triangle48_1.Top = triangle48_2.Top
                                    triangle48_1.Left = triangle48_2.Left
                                    triangle48_1.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next
                Next
            Next
            ' Form for the second try. Row one pairs the left anchor's chiffre2g with this piece's
            ' chiffre1d, row two the left neighbour's chiffre3d with chiffre1g, and row three
            ' chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim nouveaucalcul As calculseul
                nouveaucalcul = New calculseul
                nouveaucalcul.Show()

                Timer2.Enabled = True
                valide.Text = 1

                If operation = 1 Then

                    nouveaucalcul.chiffre1.Text = chiffre2g
                    nouveaucalcul.chiffre2.Text = chiffre1d
                    nouveaucalcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 6 and chiffre1d = 7 put 7 first under subtraction or
                    ' division, giving 7 - 6 or 7 : 6.
                    If chiffre2g > chiffre1d Then

                        nouveaucalcul.chiffre1.Text = chiffre2g
                        nouveaucalcul.chiffre2.Text = chiffre1d
                    Else

                        nouveaucalcul.chiffre1.Text = chiffre1d
                        nouveaucalcul.chiffre2.Text = chiffre2g

                    End If
                    nouveaucalcul.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        nouveaucalcul.chiffre1.Text = chiffre2g
                        nouveaucalcul.chiffre2.Text = chiffre1d
                    Else

                        nouveaucalcul.chiffre1.Text = chiffre1d
                        nouveaucalcul.chiffre2.Text = chiffre2g
                    End If
                    nouveaucalcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then

                        nouveaucalcul.chiffre1.Text = chiffre2g
                        nouveaucalcul.chiffre2.Text = chiffre1d
                    Else

                        nouveaucalcul.chiffre1.Text = chiffre1d
                        nouveaucalcul.chiffre2.Text = chiffre2g

                    End If
                    nouveaucalcul.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then

                        nouveaucalcul.chiffre3.Text = chiffre3d
                        nouveaucalcul.chiffre4.Text = chiffre1g
                        nouveaucalcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            nouveaucalcul.chiffre3.Text = chiffre3d
                            nouveaucalcul.chiffre4.Text = chiffre1g
                        Else

                            nouveaucalcul.chiffre3.Text = chiffre1g
                            nouveaucalcul.chiffre4.Text = chiffre3d

                        End If
                        nouveaucalcul.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            nouveaucalcul.chiffre3.Text = chiffre3d
                            nouveaucalcul.chiffre4.Text = chiffre1g
                        Else

                            nouveaucalcul.chiffre3.Text = chiffre1g
                            nouveaucalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaucalcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                            nouveaucalcul.chiffre3.Text = chiffre3d
                            nouveaucalcul.chiffre4.Text = chiffre1g
                        Else

                            nouveaucalcul.chiffre3.Text = chiffre1g
                            nouveaucalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaucalcul.signe2.Text = ":"
                    End If
                End If



                If trh2 = 1 Then

                    If operation = 1 Then

                        nouveaucalcul.chiffre5.Text = chiffre4h
                        nouveaucalcul.chiffre6.Text = chiffre1b
                        nouveaucalcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then

                            nouveaucalcul.chiffre5.Text = chiffre4h
                            nouveaucalcul.chiffre6.Text = chiffre1b
                        Else

                            nouveaucalcul.chiffre5.Text = chiffre1b
                            nouveaucalcul.chiffre6.Text = chiffre4h

                        End If
                        nouveaucalcul.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            nouveaucalcul.chiffre5.Text = chiffre4h
                            nouveaucalcul.chiffre6.Text = chiffre1b
                        Else

                            nouveaucalcul.chiffre5.Text = chiffre1b
                            nouveaucalcul.chiffre6.Text = chiffre4h

                        End If
                        nouveaucalcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then

                            nouveaucalcul.chiffre5.Text = chiffre4h
                            nouveaucalcul.chiffre6.Text = chiffre1b
                        Else

                            nouveaucalcul.chiffre5.Text = chiffre1b
                            nouveaucalcul.chiffre6.Text = chiffre4h

                        End If
                        nouveaucalcul.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows and the total are blanked and closed exactly as in the first
                ' form.
                If trd2 = 0 Then
                    nouveaucalcul.chiffre3.Text = "/"
                    nouveaucalcul.chiffre4.Text = "/"
                    nouveaucalcul.resultat2.Text = "/"
                    nouveaucalcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    nouveaucalcul.chiffre5.Text = "/"
                    nouveaucalcul.chiffre6.Text = "/"
                    nouveaucalcul.resultat3.Text = "/"
                    nouveaucalcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    nouveaucalcul.total.Text = "/"
                    nouveaucalcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    nouveaucalcul.m1.Text = nombrechiffre & " x"
                    nouveaucalcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        nouveaucalcul.m3.Text = nombrechiffre & " x"
                        nouveaucalcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        nouveaucalcul.m5.Text = nombrechiffre & " x"
                        nouveaucalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third try, run only after both side tries failed. The piece is tested as sitting
        ' directly above a placed even-numbered piece, and that anchor's h side is read.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The vertical test requires Top - anchor.Top + 53 to be within
                                ' ±10, so the piece's Top must be near 53 pixels above the anchor.
                                ' Example: anchor Top 200 and piece Top 150 give 3, so the piece
                                ' snaps to Top 147 at the anchor's Left.
                                If triangle48_1.Top - ctrl.Top + 53 <= 10 And triangle48_1.Top - ctrl.Top + 53 >= -10 And triangle48_1.Left - ctrl.Left <= 10 And triangle48_1.Left - ctrl.Left >= -10 Then

                                    ' The anchor's h side must be couleur 1 or 4, the same rule
                                    ' used for a piece below in the other tries.
                                    If couleur = 1 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h keeps the anchor's h-side value. The piece is
                                        ' then placed exactly 53 pixels above the anchor at its
                                        ' Left and disabled.
                                        chiffre2h = chiffreh
                                        triangle48_1.Top = ctrl.Top - 53
                                        triangle48_1.Left = ctrl.Left
                                        triangle48_1.Enabled = False

                                        trg3 = 1
                                    Else

                                        triangle48_1.Top = triangle48_2.Top
                                        triangle48_1.Left = triangle48_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour of the raised piece: exactly 30 pixels to the left on the same Top, d
            ' side couleur 1 to 4, value into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle48_1.Left - 30 = ctrl2.Left And triangle48_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else


                                            triangle48_1.Top = triangle48_2.Top
                                            triangle48_1.Left = triangle48_2.Left
                                            triangle48_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right neighbour of the raised piece: exactly 30 pixels to the right on the same Top,
            ' g side couleur 3 or 4. A mismatch sends the piece back, like every other failed
            ' check.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle48_1.Left + 30 = ctrl3.Left And triangle48_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()

                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else


                                            triangle48_1.Top = triangle48_2.Top
                                            triangle48_1.Left = triangle48_2.Left
                                            triangle48_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap check for the third try, run whenever both side tries failed.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then


                            If Not ctrl4.Enabled Then
                                If triangle48_1.Top = ctrl4.Top And triangle48_1.Left = ctrl4.Left And ctrl4.Name <> "triangle48_1" Then
                                    triangle48_1.Enabled = True
                                    triangle48_1.Top = triangle48_2.Top
                                    triangle48_1.Left = triangle48_2.Left
                                    triangle48_1.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next
                Next
            Next
            ' Form for the third try. Row one pairs the lower anchor's chiffre2h with this piece's
            ' chiffre1b, and row two uses chiffre3d with chiffre1g when trd3 is set. No scan in
            ' this try sets trh3, so row three is blanked here.
            If trg3 = 1 Then

                Dim nouveaucalcul As calculseul
                nouveaucalcul = New calculseul
                nouveaucalcul.Show()

                Timer2.Enabled = True
                valide.Text = 1
                If operation = 1 Then

                    nouveaucalcul.chiffre1.Text = chiffre2h
                    nouveaucalcul.chiffre2.Text = chiffre1b
                    nouveaucalcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example with chiffre1b = 4: an anchor value of 9 shows 9 - 4, and a value of
                    ' 3 shows 4 - 3.
                    If chiffre2h > chiffre1b Then

                        nouveaucalcul.chiffre1.Text = chiffre2h
                        nouveaucalcul.chiffre2.Text = chiffre1b
                    Else

                        nouveaucalcul.chiffre1.Text = chiffre1b
                        nouveaucalcul.chiffre2.Text = chiffre2h

                    End If
                    nouveaucalcul.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        nouveaucalcul.chiffre1.Text = chiffre2h
                        nouveaucalcul.chiffre2.Text = chiffre1b
                    Else

                        nouveaucalcul.chiffre1.Text = chiffre1b
                        nouveaucalcul.chiffre2.Text = chiffre2h

                    End If
                    nouveaucalcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then

                        nouveaucalcul.chiffre1.Text = chiffre2h
                        nouveaucalcul.chiffre2.Text = chiffre1b
                    Else

                        nouveaucalcul.chiffre1.Text = chiffre1b
                        nouveaucalcul.chiffre2.Text = chiffre2h

                    End If
                    nouveaucalcul.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then

                        nouveaucalcul.chiffre3.Text = chiffre3d
                        nouveaucalcul.chiffre4.Text = chiffre1g
                        nouveaucalcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            nouveaucalcul.chiffre3.Text = chiffre3d
                            nouveaucalcul.chiffre4.Text = chiffre1g
                        Else

                            nouveaucalcul.chiffre3.Text = chiffre1g
                            nouveaucalcul.chiffre4.Text = chiffre3d

                        End If
                        nouveaucalcul.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            nouveaucalcul.chiffre3.Text = chiffre3d
                            nouveaucalcul.chiffre4.Text = chiffre1g
                        Else

                            nouveaucalcul.chiffre3.Text = chiffre1g
                            nouveaucalcul.chiffre4.Text = chiffre3d

                        End If
                        nouveaucalcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                            nouveaucalcul.chiffre3.Text = chiffre3d
                            nouveaucalcul.chiffre4.Text = chiffre1g
                        Else

                            nouveaucalcul.chiffre3.Text = chiffre1g
                            nouveaucalcul.chiffre4.Text = chiffre3d

                        End If
                        nouveaucalcul.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then

                    If operation = 1 Then

                        nouveaucalcul.chiffre5.Text = chiffre4h
                        nouveaucalcul.chiffre6.Text = chiffre1b
                        nouveaucalcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then

                            nouveaucalcul.chiffre5.Text = chiffre4h
                            nouveaucalcul.chiffre6.Text = chiffre1b
                        Else

                            nouveaucalcul.chiffre5.Text = chiffre1b
                            nouveaucalcul.chiffre6.Text = chiffre4h

                        End If
                        nouveaucalcul.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            nouveaucalcul.chiffre5.Text = chiffre4h
                            nouveaucalcul.chiffre6.Text = chiffre1b
                        Else

                            nouveaucalcul.chiffre5.Text = chiffre1b
                            nouveaucalcul.chiffre6.Text = chiffre4h

                        End If
                        nouveaucalcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then

                            nouveaucalcul.chiffre5.Text = chiffre4h
                            nouveaucalcul.chiffre6.Text = chiffre1b
                        Else

                            nouveaucalcul.chiffre5.Text = chiffre1b
                            nouveaucalcul.chiffre6.Text = chiffre4h

                        End If
                        nouveaucalcul.signe3.Text = ":"
                    End If
                End If
                ' Rows and the total without a matched neighbour are blanked and closed, as in the
                ' other forms.
                If trd3 = 0 Then
                    nouveaucalcul.chiffre3.Text = "/"
                    nouveaucalcul.chiffre4.Text = "/"
                    nouveaucalcul.resultat2.Text = "/"
                    nouveaucalcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    nouveaucalcul.chiffre5.Text = "/"
                    nouveaucalcul.chiffre6.Text = "/"
                    nouveaucalcul.resultat3.Text = "/"
                    nouveaucalcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    nouveaucalcul.total.Text = "/"
                    nouveaucalcul.total.Enabled = False
                End If
                ' Multiplier labels are added only for the rows this form actually filled.
                If chiffremultiple = 1 Then
                    nouveaucalcul.m1.Text = nombrechiffre & " x"
                    nouveaucalcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        nouveaucalcul.m3.Text = nombrechiffre & " x"
                        nouveaucalcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        nouveaucalcul.m5.Text = nombrechiffre & " x"
                        nouveaucalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Any snap counts as one more placed piece. This point is reached only when no check
        ' exited early, so rejected drops never raise the counter.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If


        ' Nothing snapped in any try, so the piece goes back to triangle48_2's position, and its
        ' Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle48_1.Top = triangle48_2.Top
            triangle48_1.Left = triangle48_2.Left
        End If

    End Sub

End Class
