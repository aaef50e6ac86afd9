' Handles the release of the triangle61_1 piece on Panel1. The right button swaps it for
' triangle61_2; otherwise it tries three placements in a fixed order: 30 px right of a placed
' piece, 30 px left of one, then 53 px above one. For each placement it checks the couleur code of
' every touching edge through couleur_triangle and reads neighbour numbers through chiffrage. It
' cancels the drop on a wrong code or an overlap, and otherwise opens a calculseul window with up
' to three operations. Each operation pairs a neighbour's number with this piece's fixed 1, 6 or
' 5. The flags, numbers and couleur values used here are declared outside this handler and shared
' with those helpers.
Partial Public Class seul
    Inherits Form

    Private Sub triangle61_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle61_1.MouseUpEvent
        ' Button 2 is the right button. It hides this piece and brings triangle61_2 to the front,
        ' and the drop checks below do not run for triangle61_1.
        If e.button = 2 Then
            triangle61_1.Visible = False
            triangle61_2.Visible = True
            triangle61_2.BringToFront()
            Exit Sub
        End If
        ' The flag is cleared only for button 1, but the drop checks below run for any button
        ' other than 2, so a release of any other button also tries to place the piece.
        If e.button = 1 Then _mouseDown = False

        ' There is one window variable per placement path, and at most one is created per release:
        ' path 2 runs only when trg1 stays 0, and path 3 only when trg1 and trg2 both stay 0.
        Dim calcul1, calcul2, calcul3 As calculseul

        ' All nine flags are reset on every release because they live outside this handler and
        ' would otherwise carry an earlier drop's results into the windows and the counter. trgN
        ' means path N snapped the piece to an anchor. trdN and trhN mean a side or lower
        ' neighbour was also found on that path.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed values of this piece's edges. On every path, the piece 30 px to the
        ' left is paired with chiffre1g, the piece 30 px to the right with chiffre1d, and the
        ' piece 53 px below with chiffre1b.
        chiffre1g = 1
        chiffre1d = 6
        chiffre1b = 5


        ' Path 1 looks for an anchor among pieces whose names end in _2, _4 or _6, numbered 1 to
        ' 61, so that this piece snaps 30 px to its right. Each of the 183 generated names is
        ' matched by walking all of Panel1.Controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                ' Only controls held directly in Panel1.Controls are searched, so a piece inside
                ' another container is never found as an anchor or neighbour.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only placed pieces count as anchors, and a placed piece is recognised by
                        ' Enabled = False, the mark this handler sets on a snap. The anchor must
                        ' also sit at least one piece height above socle1. For example, with
                        ' socle1.Top = 500 and triangle1_1.Height = 53, only anchors with Top
                        ' below 447 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_4" gives "coul12_4d". couleur_triangle is called with
                            ' couleur1 set this way, and couleur is tested after it returns.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The snap tolerance is 10 px each way around the slot at (ctrl.Left +
                            ' 30, ctrl.Top). Example: with an anchor at Left 200, Top 100 and the
                            ' piece dropped at Left 236, Top 95, the offsets are 236 - 230 = 6 and
                            ' 95 - 100 = -5. Both are within range, so the piece snaps.
                            If triangle61_1.Top - ctrl.Top <= 10 And triangle61_1.Top - ctrl.Top >= -10 And triangle61_1.Left - (ctrl.Left + 30) <= 10 And triangle61_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' On this edge any couleur from 1 to 4 is accepted, and any other
                                ' value rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with chiffre holding the same coul name.
                                    ' The value it leaves in chiffred is copied to chiffre2d at
                                    ' once, because later chiffrage calls in this handler write
                                    ' the shared result variables again.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Moving to the exact slot matters because the neighbour and
                                    ' overlap checks below compare positions with strict equality.
                                    ' Those checks only line up once Top and Left sit on exact
                                    ' multiples of the 30 and 53 px offsets.
                                    triangle61_1.Top = ctrl.Top
                                    triangle61_1.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the same mark
                                    ' the anchor and neighbour scans look for on later drops.
                                    triangle61_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a rejected colour the piece goes back to triangle61_2's
                                    ' position. The handler then ends without opening a window or
                                    ' changing the counter.
                                    triangle61_1.Top = triangle61_2.Top
                                    triangle61_1.Left = triangle61_2.Left
                                    Exit Sub

                                End If

                            End If
                        End If
                    End If


                Next

            Next
        Next

        ' This finds path 1's right neighbour: a placed piece exactly 30 px further right on the
        ' same row, whose g code must be 3 or 4. Finding no such piece is allowed and leaves trd1
        ' at 0, but a piece there with any other code cancels the whole drop.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle61_1.Left + 30 = ctrl2.Left And triangle61_1.Top = ctrl2.Top Then

                                    ' This edge accepts only couleur 3 or 4, a narrower set than
                                    ' the 1 to 4 accepted on the anchor's d edge.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle61_1.Top = triangle61_2.Top
                                        triangle61_1.Left = triangle61_2.Left
                                        ' Re-enabling removes the placed mark set at the snap, so
                                        ' the piece can be dragged again and later drops do not
                                        ' take it as an anchor.
                                        triangle61_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This finds path 1's lower neighbour: a placed piece exactly 53 px below at the same
        ' Left, whose h code must be 2 or 4, with the same allow-absent, cancel-on-mismatch rule.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' Strict equality works here because placed pieces were moved to
                                ' exact offsets of their anchors when they snapped.
                                If triangle61_1.Top + 53 = ctrl3.Top And triangle61_1.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle61_1.Top = triangle61_2.Top
                                        triangle61_1.Left = triangle61_2.Left
                                        triangle61_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The overlap check runs over the odd-numbered pieces (_1, _3, _5). If any placed one sits
        ' at exactly this piece's position, the drop is cancelled even though every edge check
        ' passed. The name test is needed because triangle61_1 is itself disabled after the snap
        ' and would otherwise match its own position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then


                        If ctrl4.Enabled = False Then

                            If triangle61_1.Top = ctrl4.Top And triangle61_1.Left = ctrl4.Left And ctrl4.Name <> "triangle61_1" Then
                                triangle61_1.Enabled = True
                                triangle61_1.Top = triangle61_2.Top
                                triangle61_1.Left = triangle61_2.Left
                                triangle61_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Path 1 succeeded, so a new calculseul window is created and shown; windows opened by
        ' earlier drops are not closed here. Timer2 is started, and valide.Text receives the
        ' integer 1, which VB converts to the text "1".
        If trg1 = 1 Then

            calcul1 = New calculseul
            calcul1.Show()
            Timer2.Enabled = True
            valide.Text = 1

            ' operation selects the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            ' Any other value leaves signe1 and both number boxes as the new form set them.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For "-" the larger value goes first, so the difference is not negative: with
                ' chiffre2d = 3 and chiffre1g = 1 the row reads 3 - 1. On a tie the else branch
                ' runs and shows the same value twice.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If

                calcul1.signe1.Text = "-"



            ElseIf operation = 3 Then

                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. This coin toss decides which factor is shown first. Randomize reseeds from
                ' the system timer before every toss.
                Randomize()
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

                ' Division also puts the larger value first, so the dividend is at least as large
                ' as the divisor.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = ":"


            End If

            ' The second row pairs the right neighbour's chiffre3g with chiffre1d and follows the
            ' same per-operation ordering rules as the first row.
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

                    ' The coin is tossed again for this row, so the two factors of each row are
                    ' ordered independently.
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

            ' The third row pairs the number of the piece below, chiffre4h, with chiffre1b.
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
            ' A row with no neighbour gets "/" in both operands and in its result box, and that
            ' result box is disabled so nothing can be typed into it.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = 0
            End If

            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = 0
            End If
            ' The total box is disabled only when the second and third rows are both empty; a
            ' single-row exercise still has no total to enter.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = 0
            End If
            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" in
            ' its two m labels. Rows shown as "/" keep their m labels as created, and row 1 is
            ' always filled on this path.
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
        ' Path 2 is tried only when no anchor took the piece in path 1. Here the piece snaps 30 px
        ' to the left of an anchor, and the anchor's g code, which faces this piece, must be 3 or
        ' 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' This uses the same 10 px window as path 1, centred on (ctrl.Left
                                ' - 30, ctrl.Top).
                                If triangle61_1.Top - ctrl.Top <= 10 And triangle61_1.Top - ctrl.Top >= -10 And triangle61_1.Left - (ctrl.Left - 30) <= 10 And triangle61_1.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle61_1.Top = ctrl.Top
                                        triangle61_1.Left = ctrl.Left - 30
                                        triangle61_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and this handler
                                        ' never reads it.
                                        gauche = 1
                                    Else
                                        triangle61_1.Top = triangle61_2.Top
                                        triangle61_1.Left = triangle61_2.Left
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If


                    Next

                Next
            Next

            ' The other side on this path is the placed piece exactly 30 px further left, whose d
            ' code (1 to 4) supplies chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle61_1.Left - 30 = ctrl2.Left And triangle61_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else

                                            triangle61_1.Top = triangle61_2.Top
                                            triangle61_1.Left = triangle61_2.Left
                                            triangle61_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This lower-neighbour check matches path 1's. It writes the same shared chiffre4h,
            ' which does not clash because only one path per release reaches its window.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()


                                    If triangle61_1.Top + 53 = ctrl3.Top And triangle61_1.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle61_1.Top = triangle61_2.Top
                                            triangle61_1.Left = triangle61_2.Left
                                            triangle61_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap cancel as in path 1 runs here, after the neighbour checks and
            ' before any window is opened.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then

                                If triangle61_1.Top = ctrl4.Top And triangle61_1.Left = ctrl4.Left And ctrl4.Name <> "triangle61_1" Then
                                    triangle61_1.Enabled = True
                                    triangle61_1.Top = triangle61_2.Top
                                    triangle61_1.Left = triangle61_2.Left
                                    triangle61_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' In the path 2 window the anchor lies to the right, so its chiffre2g is paired with
            ' chiffre1d, and the left neighbour's chiffre3d is paired with chiffre1g.
            If trg2 = 1 Then

                calcul2 = New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = 1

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

                    ' The coin toss is the same as in path 1 and is drawn anew here.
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


                ' The third row uses the chiffre4h that this path's lower-neighbour check just
                ' read.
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
                ' As in path 1, each missing row is blanked with "/" and its result box is
                ' disabled.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = 0
                End If

                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = 0

                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = 0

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
        ' Path 3 runs only when neither side placement happened. The piece snaps 53 px above an
        ' anchor at the same Left, and the anchor's h code must be 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The slot here is (ctrl.Left, ctrl.Top - 53). Example: with an
                                ' anchor at Top 300 and the piece dropped at Top 250, 250 - 300 +
                                ' 53 = 3 is inside the 10 px window, so the piece snaps to Top
                                ' 247.
                                If triangle61_1.Top - ctrl.Top + 53 <= 10 And triangle61_1.Top - ctrl.Top + 53 >= -10 And triangle61_1.Left - ctrl.Left <= 10 And triangle61_1.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle61_1.Top = ctrl.Top - 53
                                        triangle61_1.Left = ctrl.Left
                                        triangle61_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle61_1.Top = triangle61_2.Top
                                        triangle61_1.Left = triangle61_2.Left
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If


                    Next

                Next
            Next

            ' This finds the left neighbour at exactly 30 px, read through its d code into
            ' chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle61_1.Left - 30 = ctrl2.Left And triangle61_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            triangle61_1.Top = triangle61_2.Top
                                            triangle61_1.Left = triangle61_2.Left
                                            triangle61_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This finds the right neighbour at exactly 30 px, checked through its g code; a match
            ' also sets trd3 to 1.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()


                                    If triangle61_1.Left + 30 = ctrl3.Left And triangle61_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle61_1.Top = triangle61_2.Top
                                            triangle61_1.Left = triangle61_2.Left
                                            triangle61_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Overlap cancel for path 3, run after both side checks.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then

                                If triangle61_1.Top = ctrl4.Top And triangle61_1.Left = ctrl4.Left And ctrl4.Name <> "triangle61_1" Then
                                    triangle61_1.Enabled = True
                                    triangle61_1.Top = triangle61_2.Top
                                    triangle61_1.Left = triangle61_2.Left
                                    triangle61_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' In the path 3 window the anchor lies below, so its chiffre2h is paired with
            ' chiffre1b.
            If trg3 = 1 Then

                calcul3 = New calculseul
                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = 1

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' This is the subtraction order for the vertical pair: with chiffre2h = 2 and
                    ' chiffre1b = 5 the row reads 5 - 2.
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
                ' No check on this path sets trh3, so it keeps the 0 from the reset and the
                ' placeholders further down fill the third row.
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
                ' Either side check can set trd3, so the second row shows "/" only when neither
                ' side neighbour was found.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = 0
                End If

                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = 0

                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = 0

                End If
                ' The m labels are filled for path 3 the same way as for paths 1 and 2.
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
        ' Only an accepted drop reaches this point, because every cancel above leaves through Exit
        ' Sub. The counter therefore counts accepted placements, and compteur shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no path found an anchor within 10 px, the piece returns to triangle61_2's position.
        ' Enabled is not changed here, because only a snap disables the piece.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle61_1.Top = triangle61_2.Top
            triangle61_1.Left = triangle61_2.Left
        End If

    End Sub
End Class
