' Handles the mouse release on the triangle6_6 piece: a right click swaps it for triangle6_1,
' while any other release tries to snap it against a triangle already placed in Panel1 and, on
' success, opens a calculseul form with the calculations to solve. Three placements are tried in
' turn, each only when the earlier ones failed: 30 px to the right of a placed odd-numbered piece
' (trg1), 30 px to its left (trg2), or 53 px below it (trg3). Each placement then looks for
' further placed neighbours on the piece's other sides. Colour codes come back in couleur after
' couleur_triangle reads the name in couleur1, and edge numbers come back in chiffred, chiffreg or
' chiffreb after chiffrage reads the name in chiffre. A rejected colour or an overlap sends the
' piece back to triangle6_1's position and ends the handler, and a successful placement raises
' compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Private Sub triangle6_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle6_6.MouseUpEvent
        ' In this mouse event, 2 is the right button. It hides this piece and shows triangle6_1 in
        ' front, and the rest of the handler does not run afterwards.
        If e.button = 2 Then
            triangle6_6.Visible = False
            triangle6_1.Visible = True
            triangle6_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any other button besides 2 still runs the whole
        ' placement logic below without touching that flag.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Every placement and neighbour flag starts at 0 on each release. Later branches test
        ' these flags to decide which placement to try, which rows of the calculseul form to fill,
        ' and whether to raise the counter.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are triangle6_6's own numbers. chiffre1g is paired with a neighbour's right-side
        ' value, chiffre1d with a left-side value, and chiffre1h with a "b" value, whichever
        ' placement succeeds.
        chiffre1g = 8
        chiffre1d = 5
        chiffre1h = 8

        ' First attempt (trg1). Every name from triangle1_1 to triangle61_5 with an odd suffix is
        ' built and compared against each control in Panel1, so only odd-numbered pieces can be
        ' anchors here.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A control counts only when it is disabled, which this handler itself
                        ' does to a piece once it is snapped. The piece's Top must also lie above
                        ' socle1.Top minus triangle1_1.Height, so a piece dropped at or below that
                        ' line is never snapped here.
                        If ctrl.Enabled = False And triangle6_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the eight characters of "triangle" and
                            ' keeps the rest. For example, "triangle12_3" gives "12_3", so
                            ' couleur1 becomes "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The target spot is (ctrl.Top, ctrl.Left + 30), with a ±10 tolerance
                            ' on each axis. For example, with the anchor at Top 100 and Left 200,
                            ' a piece at Top 106 and Left 222 gives differences of 6 and -8, so it
                            ' snaps to Top 100 and Left 230.
                            If (triangle6_6.Top - ctrl.Top <= 10 And triangle6_6.Top - ctrl.Top >= -10) And (triangle6_6.Left - (ctrl.Left + 30) <= 10 And triangle6_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' For this side, only colour codes 2 or 4 are accepted. Code 4 is
                                ' also accepted in every other side check in this handler.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the name in chiffre and leaves its value in
                                    ' chiffred, which is kept in chiffre2d for the first
                                    ' calculation row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap makes the position exact. The neighbour and overlap
                                    ' scans below depend on this, because they compare with exact
                                    ' equality and no tolerance.
                                    triangle6_6.Top = ctrl.Top
                                    triangle6_6.Left = ctrl.Left + 30
                                    ' Disabling marks triangle6_6 as placed. This is the same
                                    ' state the scans test on other pieces.
                                    triangle6_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour at a matching spot returns the piece to
                                    ' triangle6_1's position and leaves the handler, so no form
                                    ' opens and the counter stays unchanged.
                                    triangle6_6.Top = triangle6_1.Top
                                    triangle6_6.Left = triangle6_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' Having snapped to the right of an anchor, the handler looks for a placed odd-numbered
        ' piece exactly 30 px further right on the same Top. It reads that piece's "g" colour.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The comparison is exact, which is valid only because the piece
                                ' was just snapped. For example, with the piece at Left 230 and
                                ' Top 100, a placed piece at Left 260 and Top 100 qualifies.
                                If triangle6_6.Left + 30 = ctrl2.Left And triangle6_6.Top = ctrl2.Top Then
                                    ' Colour codes 1 or 4 are accepted. The neighbour's value goes
                                    ' to chiffre3g and trd1 enables the second calculation row.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clash with this neighbour re-enables the piece as well
                                        ' as moving it back, so it can be dragged again.
                                        triangle6_6.Top = triangle6_1.Top
                                        triangle6_6.Left = triangle6_1.Left
                                        triangle6_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        ' This scan looks for a placed odd-numbered piece whose Top is exactly 53 px less than the
        ' piece's Top at the same Left. It checks that piece's "b" colour for codes 3 or 4, and
        ' trh1 enables the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle6_6.Top - 53 = ctrl3.Top And triangle6_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle6_6.Top = triangle6_1.Top
                                        triangle6_6.Left = triangle6_1.Left
                                        triangle6_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        ' The overlap check walks only the even-numbered names (suffixes 2, 4 and 6). It runs
        ' whether or not trg1 was set.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Any disabled even-numbered piece at exactly the same Top and Left,
                            ' other than triangle6_6 itself, counts as an overlap. The piece is
                            ' re-enabled, sent back to triangle6_1's spot, and the handler stops
                            ' before any form is created.
                            If triangle6_6.Top = ctrl4.Top And triangle6_6.Left = ctrl4.Left And ctrl4.Name <> "triangle6_6" Then
                                triangle6_6.Enabled = True
                                triangle6_6.Top = triangle6_1.Top
                                triangle6_6.Left = triangle6_1.Left
                                triangle6_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        If trg1 = 1 Then

            ' A new calculseul form is created and shown for each successful placement. Its labels
            ' are filled after Show, so the rows appear as the assignments below run.
            Dim calculseul0 As New calculseul()
            calculseul0.Show()

            ' Timer2 is started and valide is set to "1" whenever a form opens.
            Timer2.Enabled = True
            valide.Text = "1"

            ' Row 1 pairs the anchor's value chiffre2d with chiffre1g. An operation value outside
            ' 1 to 4 leaves chiffre1, chiffre2 and signe1 untouched.
            If operation = 1 Then
                calculseul0.chiffre1.Text = chiffre2d
                calculseul0.chiffre2.Text = chiffre1g
                calculseul0.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For operation 2, the larger value is written first. For example, chiffre2d = 3
                ' against chiffre1g = 8 shows "8 - 3". When the values are equal, the Else branch
                ' puts chiffre1g first, which displays the same text.
                If chiffre2d > chiffre1g Then
                    calculseul0.chiffre1.Text = chiffre2d
                    calculseul0.chiffre2.Text = chiffre1g
                Else
                    calculseul0.chiffre1.Text = chiffre1g
                    calculseul0.chiffre2.Text = chiffre2d
                End If
                calculseul0.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd. Because Rnd returns a value from 0 up to but excluding 1,
                ' Int(2 * Rnd() + 1) is always 1 or 2, so each order of the two factors comes up
                ' at random.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul0.chiffre1.Text = chiffre2d
                    calculseul0.chiffre2.Text = chiffre1g
                Else
                    calculseul0.chiffre1.Text = chiffre1g
                    calculseul0.chiffre2.Text = chiffre2d
                End If
                calculseul0.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Operation 4 orders its operands like operation 2, with the larger first. For
                ' example, 8 and 2 give "8 : 2".
                If chiffre2d > chiffre1g Then
                    calculseul0.chiffre1.Text = chiffre2d
                    calculseul0.chiffre2.Text = chiffre1g
                Else
                    calculseul0.chiffre1.Text = chiffre1g
                    calculseul0.chiffre2.Text = chiffre2d
                End If
                calculseul0.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's chiffre3g with this piece's chiffre1d, using the same ordering rules as
            ' row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul0.chiffre3.Text = chiffre3g
                    calculseul0.chiffre4.Text = chiffre1d
                    calculseul0.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul0.chiffre3.Text = chiffre3g
                        calculseul0.chiffre4.Text = chiffre1d
                    Else
                        calculseul0.chiffre3.Text = chiffre1d
                        calculseul0.chiffre4.Text = chiffre3g
                    End If
                    calculseul0.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul0.chiffre3.Text = chiffre3g
                        calculseul0.chiffre4.Text = chiffre1d
                    Else
                        calculseul0.chiffre3.Text = chiffre1d
                        calculseul0.chiffre4.Text = chiffre3g
                    End If
                    calculseul0.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul0.chiffre3.Text = chiffre3g
                        calculseul0.chiffre4.Text = chiffre1d
                    Else
                        calculseul0.chiffre3.Text = chiffre1d
                        calculseul0.chiffre4.Text = chiffre3g
                    End If
                    calculseul0.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when the piece 53 px above matched. It pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul0.chiffre5.Text = chiffre4b
                    calculseul0.chiffre6.Text = chiffre1h
                    calculseul0.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul0.chiffre5.Text = chiffre4b
                        calculseul0.chiffre6.Text = chiffre1h
                    Else
                        calculseul0.chiffre5.Text = chiffre1h
                        calculseul0.chiffre6.Text = chiffre4b
                    End If
                    calculseul0.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul0.chiffre5.Text = chiffre4b
                        calculseul0.chiffre6.Text = chiffre1h
                    Else
                        calculseul0.chiffre5.Text = chiffre1h
                        calculseul0.chiffre6.Text = chiffre4b
                    End If
                    calculseul0.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul0.chiffre5.Text = chiffre4b
                        calculseul0.chiffre6.Text = chiffre1h
                    Else
                        calculseul0.chiffre5.Text = chiffre1h
                        calculseul0.chiffre6.Text = chiffre4b
                    End If
                    calculseul0.signe3.Text = ":"
                End If
            End If

            ' Rows with no neighbour show "/" in every cell, and their result box is disabled so
            ' it cannot be answered.
            If trd1 = 0 Then
                calculseul0.chiffre3.Text = "/"
                calculseul0.chiffre4.Text = "/"
                calculseul0.resultat2.Text = "/"
                calculseul0.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul0.chiffre5.Text = "/"
                calculseul0.chiffre6.Text = "/"
                calculseul0.resultat3.Text = "/"
                calculseul0.resultat3.Enabled = False
            End If
            ' The total is disabled only when both extra rows are empty. A single extra row keeps
            ' the total active.
            If trd1 = 0 And trh1 = 0 Then
                calculseul0.total.Text = "/"
                calculseul0.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand that is shown gets a "nombrechiffre x"
            ' prefix in its m label. Labels for empty rows are left as they were.
            If chiffremultiple = 1 Then
                calculseul0.m1.Text = nombrechiffre & " x"
                calculseul0.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul0.m3.Text = nombrechiffre & " x"
                    calculseul0.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul0.m5.Text = nombrechiffre & " x"
                    calculseul0.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second attempt (trg2), reached only when no right-side snap happened. The target spot is
        ' now (ctrl.Top, ctrl.Left - 30), to the left of the anchor, and the anchor's "g" colour
        ' is tested.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle6_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The tolerance is ±10 on both axes around ctrl.Left - 30. For
                                ' example, an anchor at Left 200 accepts a piece whose Left is
                                ' between 160 and 180.
                                If (triangle6_6.Top - ctrl.Top <= 10 And triangle6_6.Top - ctrl.Top >= -10) And (triangle6_6.Left - (ctrl.Left - 30) <= 10 And triangle6_6.Left - (ctrl.Left - 30) >= -10) Then
                                    ' Colour codes 1 or 4 are accepted here. The anchor's value
                                    ' goes to chiffre2g, and gauche is set to 1 only in this
                                    ' branch.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle6_6.Top = ctrl.Top
                                        triangle6_6.Left = ctrl.Left - 30
                                        triangle6_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle6_6.Top = triangle6_1.Top
                                        triangle6_6.Left = triangle6_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' The neighbour scan now checks exactly 30 px to the left of the snapped piece,
            ' reading that piece's "d" colour and accepting codes 2 or 4 into chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' As in the first attempt, the comparison is exact because the
                                    ' piece already sits on the anchor's grid.
                                    If triangle6_6.Left - 30 = ctrl2.Left And triangle6_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle6_6.Top = triangle6_1.Top
                                            triangle6_6.Left = triangle6_1.Left
                                            triangle6_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' This check is the same as the trg1 case: a piece whose Top is 53 px less, tested on
            ' its "b" colour. Its value also lands in chiffre4b, the same field the first attempt
            ' uses.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' The match is exact equality against the snapped Top minus 53
                                    ' at the same Left.
                                    If triangle6_6.Top - 53 = ctrl3.Top And triangle6_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle6_6.Top = triangle6_1.Top
                                            triangle6_6.Left = triangle6_1.Left
                                            triangle6_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If


            ' The overlap check is repeated here because this branch can move the piece. It uses
            ' the same exclusion of triangle6_6 and the same reset-and-exit behaviour.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle6_6.Top = ctrl4.Top And triangle6_6.Left = ctrl4.Left And ctrl4.Name <> "triangle6_6" Then
                                    triangle6_6.Enabled = True
                                    triangle6_6.Top = triangle6_1.Top
                                    triangle6_6.Left = triangle6_1.Left
                                    triangle6_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h


            ' The form is filled as in the first attempt, but with different pairs. chiffre2g goes
            ' with chiffre1d, chiffre3d with chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then

                ' The local variable has the same name as the form class, so calculseul inside
                ' this block refers to the new instance.
                Dim calculseul As New calculseul()
                calculseul.Show()

                Timer2.Enabled = True
                valide.Text = "1"

                ' The operation codes mean the same here as above: 1 adds, 2 and 4 put the larger
                ' value first, and 3 randomises the order.
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If

                ' Row 2 appears only when the left-hand neighbour matched (trd2). Otherwise the
                ' "/" block below blanks it.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If

                End If

                ' Row 3 uses the same fields chiffre4b and chiffre1h as the first attempt, gated
                ' by trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If

                ' The empty-row handling matches the first form, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If


        ' Third attempt (trg3), run only when neither side snap happened. Here the anchor is above
        ' the piece, and the anchor's "b" colour is tested.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle6_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is ctrl.Top + 53 at ctrl.Left, with ±10 on each axis.
                                ' For example, an anchor at Top 100 and Left 200 with the piece at
                                ' Top 150 and Left 205 gives -3 and 5, so the piece snaps to Top
                                ' 153 and Left 200.
                                If (triangle6_6.Top - ctrl.Top - 53 <= 10 And triangle6_6.Top - ctrl.Top - 53 >= -10) And (triangle6_6.Left - ctrl.Left <= 10 And triangle6_6.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece snaps directly below the anchor. Unlike the
                                        ' side placements, Left is unchanged from the anchor's.
                                        triangle6_6.Top = ctrl.Top + 53
                                        triangle6_6.Left = ctrl.Left
                                        triangle6_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle6_6.Top = triangle6_1.Top
                                        triangle6_6.Left = triangle6_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' After snapping below, the left neighbour is checked exactly 30 px to the left. Its
            ' "d" colour must be 2 or 4, and its value goes into chiffre3d with trd3 set.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The match requires the same Top as the snapped piece and
                                    ' exact equality on Left.
                                    If triangle6_6.Left - 30 = ctrl2.Left And triangle6_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle6_6.Top = triangle6_1.Top
                                            triangle6_6.Left = triangle6_1.Left
                                            triangle6_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If


            ' The right neighbour is checked exactly 30 px to the right. Its "g" colour must be 1
            ' or 4, and its value goes into chiffre4g, with trh3 used as the flag for the third
            ' row.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' In this attempt the third row comes from a side neighbour,
                                    ' not from the piece above, because the anchor above already
                                    ' fills row 1.
                                    If triangle6_6.Left + 30 = ctrl3.Left And triangle6_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle6_6.Top = triangle6_1.Top
                                            triangle6_6.Left = triangle6_1.Left
                                            triangle6_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If



            ' The overlap check against placed even-numbered pieces is the same as in the other
            ' two attempts.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle6_6.Top = ctrl4.Top And triangle6_6.Left = ctrl4.Left And ctrl4.Name <> "triangle6_6" Then
                                    triangle6_6.Enabled = True
                                    triangle6_6.Top = triangle6_1.Top
                                    triangle6_6.Left = triangle6_1.Left
                                    triangle6_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' The form rows for this attempt are: chiffre2b with chiffre1h, chiffre3d with
            ' chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim calculseul_0 As New calculseul()
                calculseul_0.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' Row 1 uses the ordering rules from the first attempt, applied to the
                ' anchor-above value chiffre2b.
                If operation = 1 Then
                    calculseul_0.chiffre1.Text = chiffre2b
                    calculseul_0.chiffre2.Text = chiffre1h
                    calculseul_0.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul_0.chiffre1.Text = chiffre2b
                        calculseul_0.chiffre2.Text = chiffre1h
                    Else
                        calculseul_0.chiffre1.Text = chiffre1h
                        calculseul_0.chiffre2.Text = chiffre2b
                    End If
                    calculseul_0.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul_0.chiffre1.Text = chiffre2b
                        calculseul_0.chiffre2.Text = chiffre1h
                    Else
                        calculseul_0.chiffre1.Text = chiffre1h
                        calculseul_0.chiffre2.Text = chiffre2b
                    End If
                    calculseul_0.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul_0.chiffre1.Text = chiffre2b
                        calculseul_0.chiffre2.Text = chiffre1h
                    Else
                        calculseul_0.chiffre1.Text = chiffre1h
                        calculseul_0.chiffre2.Text = chiffre2b
                    End If
                    calculseul_0.signe1.Text = ":"
                End If
                ' Row 2 is shown only when trd3 was set by the left-neighbour scan.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul_0.chiffre3.Text = chiffre3d
                        calculseul_0.chiffre4.Text = chiffre1g
                        calculseul_0.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul_0.chiffre3.Text = chiffre3d
                            calculseul_0.chiffre4.Text = chiffre1g
                        Else
                            calculseul_0.chiffre3.Text = chiffre1g
                            calculseul_0.chiffre4.Text = chiffre3d
                        End If
                        calculseul_0.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul_0.chiffre3.Text = chiffre3d
                            calculseul_0.chiffre4.Text = chiffre1g
                        Else
                            calculseul_0.chiffre3.Text = chiffre1g
                            calculseul_0.chiffre4.Text = chiffre3d
                        End If
                        calculseul_0.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul_0.chiffre3.Text = chiffre3d
                            calculseul_0.chiffre4.Text = chiffre1g
                        Else
                            calculseul_0.chiffre3.Text = chiffre1g
                            calculseul_0.chiffre4.Text = chiffre3d
                        End If
                        calculseul_0.signe2.Text = ":"
                    End If
                End If
                ' Row 3 pairs the right neighbour's chiffre4g with this piece's chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul_0.chiffre5.Text = chiffre4g
                        calculseul_0.chiffre6.Text = chiffre1d
                        calculseul_0.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul_0.chiffre5.Text = chiffre4g
                            calculseul_0.chiffre6.Text = chiffre1d
                        Else
                            calculseul_0.chiffre5.Text = chiffre1d
                            calculseul_0.chiffre6.Text = chiffre4g
                        End If
                        calculseul_0.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul_0.chiffre5.Text = chiffre4g
                            calculseul_0.chiffre6.Text = chiffre1d
                        Else
                            calculseul_0.chiffre5.Text = chiffre1d
                            calculseul_0.chiffre6.Text = chiffre4g
                        End If
                        calculseul_0.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul_0.chiffre5.Text = chiffre4g
                            calculseul_0.chiffre6.Text = chiffre1d
                        Else
                            calculseul_0.chiffre5.Text = chiffre1d
                            calculseul_0.chiffre6.Text = chiffre4g
                        End If
                        calculseul_0.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour are blanked and their result boxes disabled, as in the
                ' other two forms.
                If trd3 = 0 Then
                    calculseul_0.chiffre3.Text = "/"
                    calculseul_0.chiffre4.Text = "/"
                    calculseul_0.resultat2.Text = "/"
                    calculseul_0.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul_0.chiffre5.Text = "/"
                    calculseul_0.chiffre6.Text = "/"
                    calculseul_0.resultat3.Text = "/"
                    calculseul_0.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul_0.total.Text = "/"
                    calculseul_0.total.Enabled = False
                End If


                ' The multiplier prefixes are applied only to rows that are shown, gated by trd3
                ' and trh3.
                If chiffremultiple = 1 Then
                    calculseul_0.m1.Text = nombrechiffre & " x"
                    calculseul_0.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul_0.m3.Text = nombrechiffre & " x"
                        calculseul_0.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul_0.m5.Text = nombrechiffre & " x"
                        calculseul_0.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' If no attempt snapped the piece, it returns to triangle6_1's position. It stays enabled,
        ' because only a successful snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle6_6.Top = triangle6_1.Top
            triangle6_6.Left = triangle6_1.Left
        End If

        ' Only one of trg1, trg2 and trg3 can be 1, because each later attempt runs only when the
        ' earlier flags are 0. The counter therefore rises by exactly one per successful
        ' placement, and compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If



    End Sub


End Class
