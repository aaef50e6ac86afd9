' Handles the release of the draggable piece triangle57_3 on Panel1. It snaps the piece beside a
' piece that has already been placed and disabled, checks the colours of that anchor and of any
' new neighbours, and then opens a calculseul form whose arithmetic rows are built from the
' touching numbers. Every colour and number lookup follows the same order: a name is built in
' couleur1 or chiffre, couleur_triangle() or chiffrage() is called, and couleur, chiffred,
' chiffreg or chiffreh is read afterwards. None of these variables is declared in this handler.
' The trg, trd and trh flags carry which sides matched from the search loops to the form-filling
' code and to the counter.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Right button swaps this piece for triangle57_4, and the placement checks below do not run
    ''' after a right release. The piece is tried right of a placed piece, then left of one, then
    ''' above one. The first fit opens a calculseul exercise; a piece that fits nowhere, or touches
    ''' a wrong colour, goes back to the spot of triangle57_2.
    ''' </summary>
    Private Sub triangle57_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle57_3.MouseUpEvent
        ' Button value 2 is handled before the flag reset below, so a right release leaves the
        ' flags and counters as the previous release left them.
        If e.button = 2 Then
            triangle57_3.Visible = False
            triangle57_4.Visible = True
            triangle57_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any button value other than 2 still runs the
        ' placement below, with _mouseDown left untouched.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The flags are zeroed on each release so that only this drop's matches decide which form
        ' rows are filled and whether the counter moves. Suffix 1 belongs to the right-of
        ' placement, 2 to left-of and 3 to above.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed numbers for this piece. Each exercise row pairs one of them with a
        ' neighbour's number: chiffre1g with chiffre2d or chiffre3d, chiffre1d with chiffre2g or
        ' chiffre3g, and chiffre1b with chiffre2h or chiffre4h.
        chiffre1g = 3
        chiffre1d = 1
        chiffre1b = 6
        'calcul libre groupe base
        For a = 1 To 61
            ' Only the even-numbered pieces (_2, _4, _6) of the 61 groups can serve as anchors,
            ' which gives 183 names. Each name is matched by scanning all of Panel1.Controls, so a
            ' name with no control never matches.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece. Its Top must also lie more
                        ' than one triangle1_1 height above socle1's top, so pieces still resting
                        ' at the base level cannot act as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter "triangle" prefix. For
                            ' "triangle12_4" it yields "12_4", so couleur1 becomes "coul12_4d"
                            ' before couleur_triangle() runs and couleur is tested.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a ±10 pixel window on each axis around the spot 30 pixels
                            ' right of the anchor. Example: with the anchor at Left 200, Top 100,
                            ' a drop at Left 235, Top 105 is 5 off on each axis and snaps to Left
                            ' 230, Top 100. A drop at Left 241 is 11 off and is ignored.
                            If triangle57_3.Top - ctrl.Top <= 10 And triangle57_3.Top - ctrl.Top >= -10 And triangle57_3.Left - (ctrl.Left + 30) <= 10 And triangle57_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 2 or 4 on the anchor's "d" colour allows this
                                ' placement. Any other value inside the window sends the piece
                                ' back at once, without trying other anchors or opening a form.
                                If couleur = 2 Or couleur = 4 Then
                                    ' The anchor's number is read from chiffred after chiffrage()
                                    ' and kept in chiffre2d. It becomes row one's operand, paired
                                    ' with chiffre1g.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping writes exact coordinates. The neighbour and overlap
                                    ' checks below compare against them with strict equality.
                                    ' Disabling the piece puts it in the same state that the loops
                                    ' use to recognise placed pieces.
                                    triangle57_3.Top = ctrl.Top
                                    triangle57_3.Left = ctrl.Left + 30
                                    triangle57_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The piece goes back to triangle57_2's position and the
                                    ' handler ends, so nothing below runs for this drop.
                                    triangle57_3.Top = triangle57_2.Top
                                    triangle57_3.Left = triangle57_2.Left
                                    Exit Sub
                                End If

                                'calcul libre groupe droit
                            End If
                        End If

                    End If
                Next
            Next
        Next
        ' Neighbour checks run only after a snap, because they compare the snapped coordinates
        ' exactly rather than within a tolerance.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the "g" colour of each placed even piece is looked up, e.g.
                                ' "coul14_2g" for triangle14_2.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This matches a piece exactly 30 pixels to the right at the same
                                ' Top. Any couleur from 1 to 4 on it is accepted.
                                If triangle57_3.Left + 30 = ctrl2.Left And triangle57_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' The right neighbour's number fills row two, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle57_3.Top = triangle57_2.Top
                                        triangle57_3.Left = triangle57_2.Left
                                        triangle57_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            'calcul libre groupe haut
        End If
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' This is the "h" colour of a piece exactly 53 pixels below at the
                                ' same Left. Only couleur 3 or 4 is accepted, and its number goes
                                ' to chiffre4h for row three, paired with chiffre1b.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle57_3.Top + 53 = ctrl3.Top And triangle57_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle57_3.Top = triangle57_2.Top
                                        triangle57_3.Left = triangle57_2.Left
                                        triangle57_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If
        ' calcul libre carre ombre
        For h = 1 To 61
            ' The odd-numbered pieces (_1, _3, _5) are checked for overlap. Any placed one sitting
            ' at exactly the piece's coordinates sends it back.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes this piece itself. triangle57_3 is in this
                            ' odd list, and once snapped and disabled it would always match its
                            ' own position.
                            If triangle57_3.Top = ctrl4.Top And triangle57_3.Left = ctrl4.Left And ctrl4.Name <> "triangle57_3" Then
                                triangle57_3.Enabled = True
                                triangle57_3.Top = triangle57_2.Top
                                triangle57_3.Left = triangle57_2.Left
                                triangle57_3.Enabled = True
                                ' Leaving here skips the form and the counter, as well as the left
                                ' and above attempts below.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' One calculseul form is created and shown for a right-of placement, and its boxes are
        ' filled after Show.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul

            calcul1.Show()
            Timer2.Enabled = True
            ' valide.Text receives the integer 1, which Visual Basic turns into the text "1".
            valide.Text = 1
            ' operation chooses the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". For any other
            ' value, row one gets neither operands nor a sign.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g


                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the larger number is placed first. Example: chiffre2d = 2 and
                ' chiffre1g = 3 fail the test and show "3 - 2". Equal values take the Else branch,
                ' which shows the same two numbers.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2, each about half the time. This picks the operand order of the product at
                ' random. Randomize reseeds from the system timer before each draw.
                mul = Int(2 * Rnd() + 1)


                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If
                calcul1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first order, so 2 and 6 become "6 : 2".
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"

            End If

            ' Row two is filled only when a right neighbour was accepted. It pairs chiffre3g with
            ' chiffre1d and uses the same ordering rules per operation as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)


                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g

                    End If
                    calcul1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"

                End If
            End If
            ' Row three needs trh1 from the check below, and pairs chiffre4h with chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)


                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h

                    End If
                    calcul1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = ":"

                End If
            End If
            ' An unused row shows "/" in both operands and in its result, and the result box is
            ' disabled so nothing can be typed there.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' The total is disabled only when both extra rows are unused, leaving a single-row
            ' exercise.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each shown operand gets the prefix nombrechiffre followed
            ' by " x"; nombrechiffre = 10 gives "10 x". m1 and m2 are always set, and m3 to m6
            ' only for filled rows.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"


                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"

                End If

            End If
        End If

        ' The left-of attempt runs only when the right-of attempt did not snap, so the right side
        ' always takes priority.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the anchor's "g" colour is used, and any couleur from 1 to
                                ' 4 is accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same ±10 window is used, centred 30 pixels left of the
                                ' anchor. With the anchor at Left 200, Top 100, a drop with Left
                                ' from 160 to 180 and Top from 90 to 110 snaps to Left 170, Top
                                ' 100.
                                If triangle57_3.Top - ctrl.Top <= 10 And triangle57_3.Top - ctrl.Top >= -10 And triangle57_3.Left - (ctrl.Left - 30) <= 10 And triangle57_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle57_3.Top = ctrl.Top
                                        triangle57_3.Left = ctrl.Left - 30
                                        triangle57_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this left-of placement path.
                                        gauche = 1
                                    Else
                                        triangle57_3.Top = triangle57_2.Top
                                        triangle57_3.Left = triangle57_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' These neighbour checks mirror the first set. A piece 30 pixels further left must
            ' show couleur 2 or 4 on its "d" colour, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle57_3.Left - 30 = ctrl2.Left And triangle57_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle57_3.Top = triangle57_2.Top
                                            triangle57_3.Left = triangle57_2.Left
                                            triangle57_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The below-neighbour check is the same as in the right-of case, but sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle57_3.Top + 53 = ctrl3.Top And triangle57_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle57_3.Top = triangle57_2.Top
                                            triangle57_3.Left = triangle57_2.Left
                                            triangle57_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' calcul libre carre ombre
            For h = 1 To 61
                ' The overlap test is repeated because the piece may have snapped to new
                ' coordinates in this attempt.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_3.Top = ctrl4.Top And triangle57_3.Left = ctrl4.Left And ctrl4.Name <> "triangle57_3" Then
                                    triangle57_3.Enabled = True
                                    triangle57_3.Top = triangle57_2.Top
                                    triangle57_3.Left = triangle57_2.Left
                                    triangle57_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This is the form for a left-of placement. Row one pairs chiffre2g with chiffre1d,
            ' row two pairs chiffre3d with chiffre1g, and row three pairs chiffre4h with
            ' chiffre1b, with the same per-operation rules as the first form.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul

                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = 1
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' The larger number goes first again; chiffre2g = 5 and chiffre1d = 1 give "5
                    ' - 1".
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)


                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g

                    End If
                    calcul2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"

                End If
                If trd2 = 1 Then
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
                If trh2 = 1 Then

                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)


                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h

                        End If
                        calcul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"

                    End If
                End If
                ' The same "/" filling applies, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' The prefix rule is the same as for the first form.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"


                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If
        End If

        ' The above attempt runs only when neither side placement snapped, so it has the lowest
        ' priority.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor underneath is judged by its "h" colour, which must be
                                ' 3 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 compares against the spot one step above the anchor.
                                ' With the anchor at Top 200, drops with Top from 137 to 157 and
                                ' Left within 10 of the anchor's Left snap to Top 147.
                                If triangle57_3.Top - ctrl.Top + 53 <= 10 And triangle57_3.Top - ctrl.Top + 53 >= -10 And triangle57_3.Left - ctrl.Left <= 10 And triangle57_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        ' The anchor's number becomes chiffre2h for row one,
                                        ' paired with chiffre1b.
                                        triangle57_3.Top = ctrl.Top - 53
                                        triangle57_3.Left = ctrl.Left
                                        triangle57_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle57_3.Top = triangle57_2.Top
                                        triangle57_3.Left = triangle57_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' After snapping above, a piece 30 pixels to the left must show couleur 2 or 4 on its
            ' "d" colour; its number goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle57_3.Left - 30 = ctrl2.Left And triangle57_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle57_3.Top = triangle57_2.Top
                                            triangle57_3.Left = triangle57_2.Left
                                            triangle57_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A piece 30 pixels to the right accepts any couleur from 1 to 4 on its "g" colour.
            ' Its number is stored in chiffre3g, and the same trd3 flag is set.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle57_3.Left + 30 = ctrl3.Left And triangle57_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle57_3.Top = triangle57_2.Top
                                            triangle57_3.Left = triangle57_2.Left
                                            triangle57_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' calcul libre carre ombre
            For h = 1 To 61
                ' The overlap test runs again for the position reached by the above snap.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_3.Top = ctrl4.Top And triangle57_3.Left = ctrl4.Left And ctrl4.Name <> "triangle57_3" Then
                                    triangle57_3.Enabled = True
                                    triangle57_3.Top = triangle57_2.Top
                                    triangle57_3.Left = triangle57_2.Left
                                    triangle57_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This is the form for an above placement. Row one pairs chiffre2h with chiffre1b, and
            ' row two pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul

                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = 1
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Example: chiffre2h = 4 and chiffre1b = 6 show "6 - 4".
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)


                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h

                    End If
                    calcul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"

                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)


                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d

                        End If
                        calcul3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then

                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)


                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h

                        End If
                        calcul3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"

                    End If
                End If
                ' The same "/" filling applies, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                ' The prefix rule is the same as for the first form.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"


                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If
        End If

        ' The counter grows by one for each successful placement, whichever side matched. Rejected
        ' drops have already left through Exit Sub and never reach it.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' This is reached only when no anchor fell inside any snap window. The piece returns to
        ' triangle57_2's position and no form opens.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle57_3.Top = triangle57_2.Top
            triangle57_3.Left = triangle57_2.Left
        End If
    End Sub
End Class
