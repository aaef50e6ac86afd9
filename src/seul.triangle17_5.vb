' Handles the release of the draggable piece triangle17_5 on Panel1. A right click swaps it for
' triangle17_6; any other release tries to snap it next to an already placed piece whose touching
' side has an accepted couleur code. The snap is tried in a fixed order: to the right of a placed
' piece, else to its left, else on top of it. Each snap then checks for further neighbours and
' records their values through chiffrage. A failed colour check or an overlap with another placed
' piece sends the piece back to triangle17_2's position and ends the handler. On success a new
' calculseul form is filled with one to three arithmetic rows pairing this piece's values with its
' neighbours' values, and the placement counter goes up; couleur_triangle and chiffrage take no
' arguments and are fed through form-level fields set just before each call.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over the piece; e.button follows the ActiveX convention
    ''' of 1 for the left button and 2 for the right.
    ''' </summary>
    Private Sub triangle17_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle17_5.MouseUpEvent
        ' At most one of these forms is created per drop: calcul2 only when attempt one failed,
        ' and calcul3 only when attempts one and two both failed. They are locals, so this handler
        ' keeps no reference once it returns.
        Dim calcul1, calcul2, calcul3 As calculseul

        ' A right click does no placement at all: it hides this piece and brings triangle17_6 to
        ' the front, and it leaves every placement flag and counter untouched.
        If e.button = 2 Then
            triangle17_5.Visible = False
            triangle17_6.Visible = True
            triangle17_6.BringToFront()
            Exit Sub
        End If
        ' Ends the drag for a left release; any other button code except 2 still falls through to
        ' the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Per-drop flags, one trio per attempt. trgN marks the main snap of attempt N, trdN a side
        ' neighbour and trhN a neighbour below. The later blocks and the final counter read them,
        ' so they must be cleared on every drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed values carried by this piece. chiffre1g is paired with the anchor's side in
        ' attempt one and with the left neighbour in attempts two and three. chiffre1d is paired
        ' with the right neighbour in attempt one and with the anchor in attempt two. chiffre1b is
        ' paired with the piece below or the anchor underneath.
        chiffre1g = 5
        chiffre1d = 2
        chiffre1b = 4

        ' First attempt: every name from triangle1_2 to triangle61_6 whose second number is even
        ' is a candidate anchor. This piece's own second number is odd, so it never matches itself
        ' here.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' The inner loop is a linear lookup by name, so each scan walks the whole control
                ' collection about 61 × 3 times. A name with no matching control is simply
                ' skipped.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as placed. The anchor must also sit above
                        ' socle1 by more than one piece height (triangle1_1.Height). For example,
                        ' with socle1.Top = 500 and a height of 53, the anchor's Top must be below
                        ' 447.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-letter prefix "triangle", so
                            ' triangle3_4 gives "coul3_4d". The trailing letter picks which side's
                            ' code couleur_triangle loads into couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle reads the name in couleur1 and leaves its code in
                            ' couleur; that code only matters when the position test below passes.
                            couleur_triangle()
                            ' Allows ±10 pixels on both axes around the spot 30 px right of the
                            ' anchor. For example, anchor Left 180, Top 300 and drop Left 212, Top
                            ' 305 give offsets 2 and 5, so the piece snaps to Left 210, Top 300.
                            If triangle17_5.Top - ctrl.Top <= 10 And triangle17_5.Top - ctrl.Top >= -10 And triangle17_5.Left - (ctrl.Left + 30) <= 10 And triangle17_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 3 and 4 accept a join on this side of the anchor; any
                                ' other code rejects the drop at once.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the control name in chiffre and leaves the
                                    ' side's value in chiffred. It is copied into chiffre2d before
                                    ' the neighbour checks below call chiffrage again.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap aligns the piece exactly with the anchor, so the
                                    ' follow-up checks can use exact equality instead of the ±10
                                    ' window.
                                    triangle17_5.Top = ctrl.Top
                                    triangle17_5.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, which is the same
                                    ' state these searches look for in other pieces.
                                    triangle17_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected: the piece goes back to the resting place given by
                                    ' triangle17_2 and the handler stops, so no form opens and the
                                    ' counter is unchanged.
                                    triangle17_5.Top = triangle17_2.Top
                                    triangle17_5.Left = triangle17_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second check of attempt one: a placed even-numbered piece directly to the right whose
        ' "g" side must carry code 1 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' An exact match is required because the piece has already been
                                ' snapped; 30 px is the same horizontal step used for the snap.
                                If triangle17_5.Left + 30 = ctrl2.Left And triangle17_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' This value feeds row two of calcul1, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else

                                        ' A clashing neighbour undoes the whole drop. The piece
                                        ' returns home and is enabled again, since it was disabled
                                        ' when it snapped.
                                        triangle17_5.Top = triangle17_2.Top
                                        triangle17_5.Left = triangle17_2.Left
                                        triangle17_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third check: a placed even-numbered piece exactly 53 px lower at the same Left, whose
        ' "h" side must carry code 2 or 4. This runs whether or not a right neighbour was found.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' 53 px is the vertical step between rows, the same offset the
                                ' third attempt uses to sit a piece on top of an anchor.
                                If triangle17_5.Top + 53 = ctrl3.Top And triangle17_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else

                                        ' As for the right neighbour, a bad code below cancels the
                                        ' snap and re-enables the piece.
                                        triangle17_5.Top = triangle17_2.Top
                                        triangle17_5.Left = triangle17_2.Left
                                        triangle17_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check against the odd-numbered pieces. If another disabled one already sits at
        ' the exact snapped position, the drop is undone; the name test keeps the piece from
        ' matching itself.
        For h = 1 To 61
            ' Odd second numbers 1, 3 and 5 are the group this piece belongs to; the even ones
            ' were already checked as anchors above.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle17_5.Top = ctrl4.Top And triangle17_5.Left = ctrl4.Left And ctrl4.Name <> "triangle17_5" Then
                                triangle17_5.Enabled = True
                                triangle17_5.Top = triangle17_2.Top
                                triangle17_5.Left = triangle17_2.Left
                                triangle17_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Builds the calculation form for attempt one. Row one always exists; rows two and three
        ' exist only when the matching check found a neighbour.
        If trg1 = 1 Then
            ' A new form is created and shown before its fields are filled; nothing in this
            ' handler closes or disposes of it.
            calcul1 = New calculseul
            calcul1.Show()
            ' Timer2 is started and valide.Text is set to "1" every time a calculation form opens.
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the sign. 1 adds in a fixed order, 2 subtracts and 4 divides with
            ' the larger value first, and 3 multiplies in a random order.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Putting the larger value first keeps the shown difference from going negative.
                ' For example, chiffre2d = 3 and chiffre1g = 5 display as 5 - 3; equal values fall
                ' to the Else branch, which shows the same thing.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If

                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize with no argument reseeds from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd + 1 lies in [1, 3). Int then yields 1
                ' or 2 with even odds, which decides which factor is written first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also shows the larger value first, as subtraction does.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = ":"

            End If

            ' Row two pairs the right neighbour's chiffre3g with this piece's chiffre1d, using the
            ' same ordering rules as row one.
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
                    mul = Int((2 * Rnd()) + 1)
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

            ' Row three pairs the value found below (chiffre4h) with this piece's chiffre1b.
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
                    mul = Int((2 * Rnd()) + 1)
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

            ' Rows without a neighbour are filled with "/" and their result boxes are disabled, so
            ' those boxes take no input.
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

            ' When only row one exists, the total box is also marked "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand label gets nombrechiffre followed by "
            ' x" as a prefix; for example, nombrechiffre 3 gives "3 x". Labels of blanked rows are
            ' left alone.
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

        ' Second attempt, tried only when the right-side snap did not happen. It runs the same
        ' scan but looks for a spot 30 px left of an anchor and tests the anchor's "g" side for
        ' code 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same ±10 window, mirrored. For example, anchor Left 180 and
                                ' drop Left 148 give 148 - 150 = -2, so the piece snaps to Left
                                ' 150.
                                If triangle17_5.Top - ctrl.Top <= 10 And triangle17_5.Top - ctrl.Top >= -10 And triangle17_5.Left - (ctrl.Left - 30) <= 10 And triangle17_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle17_5.Top = ctrl.Top
                                        ' The piece lands exactly 30 px left of the anchor at the
                                        ' anchor's Top, which is the alignment the exact-match
                                        ' checks rely on.
                                        triangle17_5.Left = ctrl.Left - 30
                                        triangle17_5.Enabled = False
                                        trg2 = 1
                                        ' gauche records that this drop went to the left of its
                                        ' anchor; this handler sets it but does not clear it at
                                        ' the start of a drop.
                                        gauche = 1
                                    Else
                                        triangle17_5.Top = triangle17_2.Top
                                        triangle17_5.Left = triangle17_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a placed piece exactly 30 px further left whose "d" side must carry code 3
            ' or 4. Its value becomes chiffre3d for row two, paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle17_5.Left - 30 = ctrl2.Left And triangle17_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle17_5.Top = triangle17_2.Top
                                            triangle17_5.Left = triangle17_2.Left
                                            triangle17_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The check below is the same as in attempt one and also writes chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle17_5.Top + 53 = ctrl3.Top And triangle17_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else

                                            triangle17_5.Top = triangle17_2.Top
                                            triangle17_5.Left = triangle17_2.Left
                                            triangle17_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap check as attempt one. It runs after the neighbour checks, so a
            ' clash discards everything they found.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle17_5.Top = ctrl4.Top And triangle17_5.Left = ctrl4.Left And ctrl4.Name <> "triangle17_5" Then
                                    triangle17_5.Enabled = True
                                    triangle17_5.Top = triangle17_2.Top
                                    triangle17_5.Left = triangle17_2.Left
                                    triangle17_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Form for attempt two. Row one pairs chiffre2g with chiffre1d, row two pairs
            ' chiffre3d with chiffre1g, and row three pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' Same sign and ordering rules as calcul1, now comparing chiffre2g with chiffre1d.
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int((2 * Rnd()) + 1)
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

                ' Row two is filled only when a left neighbour was found.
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' Row three is filled only when the check below found a piece; ties in the
                ' comparisons fall to the Else branch, which shows the same result.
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' Missing rows and the total are blanked by the same rules as calcul1, keyed on
                ' trd2 and trh2.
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

        ' Third attempt, only when neither side snap worked: the piece is set on top of an anchor,
        ' testing the anchor's "h" side for code 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The target spot is 53 px above the anchor at the same Left. For
                                ' example, anchor Top 300 and drop Top 250 give 250 - 300 + 53 =
                                ' 3, which is inside ±10, so the piece snaps to Top 247.
                                If triangle17_5.Top - ctrl.Top + 53 <= 10 And triangle17_5.Top - ctrl.Top + 53 >= -10 And triangle17_5.Left - ctrl.Left <= 10 And triangle17_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        ' chiffre2h feeds row one of calcul3, paired with
                                        ' chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle17_5.Top = ctrl.Top - 53
                                        triangle17_5.Left = ctrl.Left
                                        triangle17_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle17_5.Top = triangle17_2.Top
                                        triangle17_5.Left = triangle17_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' From the raised position, looks for a placed piece 30 px to the left whose "d" side
            ' must be 3 or 4. A match sets trd3 and chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle17_5.Left - 30 = ctrl2.Left And triangle17_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle17_5.Top = triangle17_2.Top
                                            triangle17_5.Left = triangle17_2.Left
                                            triangle17_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Then looks for a piece 30 px to the right whose "g" side must be 1 or 4. A match
            ' also sets trd3 and stores its value in chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle17_5.Left + 30 = ctrl3.Left And triangle17_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else

                                            triangle17_5.Top = triangle17_2.Top
                                            triangle17_5.Left = triangle17_2.Left
                                            triangle17_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check as in the other attempts; a clash undoes this snap too.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle17_5.Top = ctrl4.Top And triangle17_5.Left = ctrl4.Left And ctrl4.Name <> "triangle17_5" Then
                                    triangle17_5.Enabled = True
                                    triangle17_5.Top = triangle17_2.Top
                                    triangle17_5.Left = triangle17_2.Left
                                    triangle17_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for attempt three. Row one pairs chiffre2h with chiffre1b and row two pairs
            ' chiffre3d with chiffre1g, under the same operation rules.
            If trg3 = 1 Then
                calcul3 = New calculseul
                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int((2 * Rnd()) + 1)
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

                ' Row two is built from chiffre3d whenever trd3 is 1.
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
                        mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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

                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If

                ' This attempt never sets trh3, so it keeps the zero from the reset and row three
                ' of calcul3 is always blanked here.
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

                ' Operand prefixes are set as for the other two forms.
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

        ' The counter advances only for a drop that passed every check, since each rejection above
        ' exits before reaching this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' A drop near no anchor snaps nowhere and simply returns to triangle17_2's position; no
        ' snap happened, so the piece is not disabled here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle17_5.Top = triangle17_2.Top
            triangle17_5.Left = triangle17_2.Left
        End If


    End Sub

End Class
