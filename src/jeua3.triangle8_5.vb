' Handles the mouse release on the puzzle piece triangle8_5 inside Panel1. A release that is not a
' right-click tries to snap the piece next to a piece that is already placed. It tries three
' layouts in a fixed order: to the right of a placed piece, then to its left, then above it. Each
' layout checks side codes through couleur_triangle and reads side numbers through chiffrage. It
' also checks the pieces now touching the new position. If the piece lands exactly on a placed
' odd-numbered piece, or a code does not match, the piece goes back to triangle8_2's position.
' Otherwise a new calculseul window is filled with up to three number pairs and the operator
' chosen by operation, and the placed-piece counter goes up.
Partial Public Class jeua3
    Inherits Form

    Private Sub triangle8_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle8_5.MouseUpEvent
        ' A right-button release hides this piece and shows triangle8_6, brought to the front so
        ' it is drawn and clicked on top. The placement checks below do not run for triangle8_5.
        If e.button = 2 Then
            triangle8_5.Visible = False
            triangle8_6.Visible = True
            triangle8_6.BringToFront()
            Exit Sub
        End If
        ' Only button code 1 clears _mouseDown. Any release other than code 2 goes on to the
        ' placement checks, so the drop is evaluated for every non-right release.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are not declared in this handler and keep their values between calls, so
        ' they are cleared before each drop. A 1 left over from an earlier drop would otherwise
        ' select the wrong layout or fill calculseul with stale pairs. The trg flags record which
        ' anchor layout matched; the trd and trh flags record which side or bottom neighbour also
        ' matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own side numbers. chiffre1g is paired with a neighbour on its
        ' left, chiffre1d with a neighbour on its right, and chiffre1b with a neighbour below it,
        ' as the calculseul filling further down shows.
        chiffre1g = 2
        chiffre1d = 7
        chiffre1b = 1
        ' position drope : trg1 verification triangle gauche  
        For a = 1 To 61
            ' The two loops build every name from triangle1_2 to triangle61_6 with an even suffix,
            ' 183 names in all. For each name, every control in Panel1 is scanned, so the cost
            ' grows with both the name range and the panel's control count. Names with no matching
            ' control are simply skipped.
            For b = 2 To 6 Step 2
                ' Example: a = 12 and b = 4 give the name "triangle12_4".
                triangle = ("triangle" + CStr(a) + "_") + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only pieces already fixed in place (Enabled = False) can be anchors. The
                        ' anchor's Top must also be above socle1.Top minus one piece height
                        ' (triangle1_1.Height), which leaves out pieces sitting on the lowest row.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid takes up to 12 characters starting at character 9, which is
                            ' everything after "triangle". For "triangle12_4" this gives
                            ' "coul12_4d", the key for that piece's d side.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur is read right after this call, so the checks below rely on
                            ' couleur_triangle setting couleur for the key held in couleur1.
                            couleur_triangle()

                            ' Snap window: the drop must be within 10 of the anchor's Top and
                            ' within 10 of the anchor's Left + 30. Example: anchor at Left 100,
                            ' Top 200, piece dropped at Left 135, Top 195. Then 135 − 130 = 5 and
                            ' 195 − 200 = −5, so it snaps to Left 130, Top 200.
                            If triangle8_5.Top - ctrl.Top <= 10 And triangle8_5.Top - ctrl.Top >= -10 And triangle8_5.Left - (ctrl.Left + 30) <= 10 And triangle8_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d-side code must be 3 or 4. Any other code rejects
                                ' the drop.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage is given the same "coul…d" key through chiffre,
                                    ' and its chiffred result is kept in chiffre2d. That value
                                    ' becomes the partner of this piece's chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters because the neighbour
                                    ' and overlap checks below compare positions with strict
                                    ' equality. Disabling the piece marks it as placed, so it can
                                    ' serve as an anchor for later drops.
                                    triangle8_5.Top = ctrl.Top
                                    triangle8_5.Left = ctrl.Left + 30
                                    triangle8_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection puts the piece back at triangle8_2's position and
                                    ' leaves the handler, so no calculseul window opens and the
                                    ' counter does not change.
                                    triangle8_5.Top = triangle8_2.Top
                                    triangle8_5.Left = triangle8_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' With the piece anchored on its left, this checks for a placed even-numbered piece
        ' exactly one step (30) to its right on the same row. That piece's g-side code must be 1
        ' or 4, and its number goes into chiffre3g.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = ("triangle" + CStr(c) + "_") + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Strict equality works here because both this piece and placed
                                ' pieces sit on exact snapped coordinates.
                                If triangle8_5.Left + 30 = ctrl2.Left And triangle8_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection restores Enabled = True because the snap
                                        ' above disabled the piece. The piece therefore stays
                                        ' draggable after it returns to triangle8_2's position.
                                        triangle8_5.Top = triangle8_2.Top
                                        triangle8_5.Left = triangle8_2.Left
                                        triangle8_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If
        ' This checks for a placed piece directly below, at Top + 53 in the same column. Its
        ' h-side code must be 1 less than… no: its h-side code must be 2 or 4, and its number goes
        ' into chiffre4h. Example: piece snapped at Top 200 looks for a neighbour at Top 253.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = ("triangle" + CStr(f) + "_") + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle8_5.Top + 53 = ctrl3.Top And triangle8_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle8_5.Top = triangle8_2.Top
                                        triangle8_5.Left = triangle8_2.Left
                                        triangle8_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If


        ' retire le triangle en drop si mauvaise position
        For h = 1 To 61
            ' This overlap check only looks at odd suffixes (_1, _3, _5), which the anchor and
            ' neighbour loops never consider. If a placed piece of that kind sits at exactly the
            ' snapped position, the drop is undone.
            For i = 1 To 5 Step 2
                triangle4 = ("triangle" + CStr(h) + "_") + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name guard keeps the piece from matching itself when this
                            ' piece's own name falls in the scanned range.
                            If triangle8_5.Top = ctrl4.Top And triangle8_5.Left = ctrl4.Left And ctrl4.Name <> "triangle8_5" Then
                                ' Undoing here leaves the handler before the calculseul window and
                                ' the counter update. The chiffre values set during the snap are
                                ' simply left unused.
                                triangle8_5.Enabled = True
                                triangle8_5.Top = triangle8_2.Top
                                triangle8_5.Left = triangle8_2.Left
                                triangle8_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        ' Reached only when the right-of-anchor layout matched and no overlap was found. A fresh
        ' calculseul window is created and shown on each successful drop. Its fields are filled
        ' after Show, so the window is already open while its labels are set.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' The operation code picks the operator: 1 is "+", 2 is "-", 3 is "x" and 4 is ":".
            ' Any other value leaves the first pair's labels untouched. The numbers go into Text
            ' through implicit conversion.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":" the larger number is written first, so the exercise never has a
                ' negative difference or a divisor larger than the dividend. Example: chiffre2d =
                ' 5 and chiffre1g = 2 give "5 - 2". On a tie the else branch runs, which shows the
                ' same values.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2. Example: Rnd 0.7 gives Int(2.4) = 2, so chiffre1g is shown first. This
                ' randomises only the order of the operands for "x".
                mul = Int((2 - 1 + 1) * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' The second pair is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's g number with this piece's chiffre1d, using the same operator rules as
            ' the first pair.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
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
            ' The third pair is filled only when the neighbour below matched. It pairs that
            ' neighbour's h number with this piece's chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If

            ' Any pair whose neighbour did not match shows "/" in both operands and its result
            ' box. The result box is disabled, so only the pairs that exist can be answered.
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
            ' The total box is disabled only when neither the side pair nor the bottom pair
            ' exists, which leaves just the single anchor pair.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled pair gets the prefix "nombrechiffre x" on its
            ' m labels. Example: nombrechiffre 3 gives "3 x" in front of each operand. The m3 to
            ' m6 prefixes are set only for pairs that exist.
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

        ' Second layout, tried only if the right-of-anchor layout did not match: the piece goes to
        ' the left of a placed piece.
        If trg1 = 0 Then
            ' position drope : trg2 verification triangle gauche 
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = ("triangle" + CStr(a) + "_") + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Same ±10 window as before, but the target is ctrl.Left − 30.
                                ' Example: anchor at Left 100 with a drop at Left 65 gives 65 − 70
                                ' = −5, so the piece snaps to Left 70.
                                If triangle8_5.Top - ctrl.Top <= 10 And triangle8_5.Top - ctrl.Top >= -10 And triangle8_5.Left - (ctrl.Left - 30) <= 10 And triangle8_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' In this layout the anchor's g-side code must be 1 or 4, and
                                    ' its number becomes chiffre2g, the partner of this piece's
                                    ' chiffre1d.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle8_5.Top = ctrl.Top
                                        triangle8_5.Left = ctrl.Left - 30
                                        triangle8_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this layout. It is not read in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle8_5.Top = triangle8_2.Top
                                        triangle8_5.Left = triangle8_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' This checks for a placed piece one step further left, at Left − 30 on the same row.
            ' Its d-side code must be 3 or 4, and its number goes into chiffre3d to pair with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = ("triangle" + CStr(c) + "_") + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle8_5.Left - 30 = ctrl2.Left And triangle8_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle8_5.Top = triangle8_2.Top
                                            triangle8_5.Left = triangle8_2.Left
                                            triangle8_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The below-neighbour check works as in the first layout: Top + 53, same Left, h code
            ' 2 or 4, number into chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle" + CStr(f) + "_") + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle8_5.Top + 53 = ctrl3.Top And triangle8_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle8_5.Top = triangle8_2.Top
                                            triangle8_5.Left = triangle8_2.Left
                                            triangle8_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' retire le triangle en drop si mauvaise position
            For h = 1 To 61
                ' This is the same exact-overlap undo as in the first layout. Because it runs
                ' before the window is built, an overlap cancels the whole drop.
                For i = 1 To 5 Step 2
                    triangle4 = ("triangle" + CStr(h) + "_") + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle8_5.Top = ctrl4.Top And triangle8_5.Left = ctrl4.Left And ctrl4.Name <> "triangle8_5" Then
                                    triangle8_5.Enabled = True
                                    triangle8_5.Top = triangle8_2.Top
                                    triangle8_5.Left = triangle8_2.Left
                                    triangle8_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' The pairs mirror the first layout: the anchor's g number with this piece's d number
            ' (chiffre1d), and the left neighbour's d number with chiffre1g.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' This pair is filled only when the left neighbour matched. It uses chiffre3d
                ' against this piece's chiffre1g, with the larger number first for "-" and ":".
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
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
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
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' Missing pairs get the same "/" placeholders and disabled result boxes as in the
                ' first layout.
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
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third layout, tried only when neither side layout matched: the piece goes directly above
        ' a placed piece.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = ("triangle" + CStr(a) + "_") + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The check is true when triangle8_5.Top is within 10 of ctrl.Top
                                ' − 53 and Left is within 10 of ctrl.Left. Example: anchor at Top
                                ' 300 and a drop at Top 250 gives 250 − 300 + 53 = 3, so the piece
                                ' snaps to Top 247.
                                If triangle8_5.Top - ctrl.Top + 53 <= 10 And triangle8_5.Top - ctrl.Top + 53 >= -10 And triangle8_5.Left - ctrl.Left <= 10 And triangle8_5.Left - ctrl.Left >= -10 Then
                                    ' The anchor's h-side code must be 2 or 4, and its number
                                    ' becomes chiffre2h, the partner of this piece's chiffre1b.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle8_5.Top = ctrl.Top - 53
                                        triangle8_5.Left = ctrl.Left
                                        triangle8_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle8_5.Top = triangle8_2.Top
                                        triangle8_5.Left = triangle8_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' Once stacked above the anchor, the piece checks for a placed piece 30 to its left on
            ' the same row. That piece's d-side code must be 3 or 4, and its number goes into
            ' chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = ("triangle" + CStr(c) + "_") + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle8_5.Left - 30 = ctrl2.Left And triangle8_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle8_5.Top = triangle8_2.Top
                                            triangle8_5.Left = triangle8_2.Left
                                            triangle8_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' This checks for a placed piece 30 to the right on the same row, whose g-side code
            ' must be 1 or 4. A code mismatch returns the piece to triangle8_2's position.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle" + CStr(f) + "_") + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle8_5.Left + 30 = ctrl3.Left And triangle8_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle8_5.Top = triangle8_2.Top
                                            triangle8_5.Left = triangle8_2.Left
                                            triangle8_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' retire le triangle en drop si mauvaise position
            For h = 1 To 61
                ' This is the same exact-overlap undo against placed odd-numbered pieces, run
                ' before any window is shown.
                For i = 1 To 5 Step 2
                    triangle4 = ("triangle" + CStr(h) + "_") + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle8_5.Top = ctrl4.Top And triangle8_5.Left = ctrl4.Left And ctrl4.Name <> "triangle8_5" Then
                                    triangle8_5.Enabled = True
                                    triangle8_5.Top = triangle8_2.Top
                                    triangle8_5.Left = triangle8_2.Left
                                    triangle8_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Here the first pair is the anchor below against this piece's bottom number
            ' (chiffre2h with chiffre1b). The side pair uses chiffre3d against chiffre1g.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' The side pair is filled only when trd3 is 1, using the same operator rules as
                ' the other layouts.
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
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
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
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' Placeholders and disabled result boxes are applied here too, depending on which
                ' neighbour flags are still 0.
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
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The counter goes up once per successful drop, whichever layout matched. Drops that were
        ' undone have already left the handler and never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' compteurtriangle is written straight into compteur.Text, so the on-screen count
            ' follows the running total.
            compteur.Text = compteurtriangle
        End If
        ' If no anchor matched in any layout, the piece goes back to triangle8_2's position. It
        ' stays enabled, since only a successful snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle8_5.Top = triangle8_2.Top
            triangle8_5.Left = triangle8_2.Left
        End If
    End Sub
End Class
