' Handles the release of the movable piece triangle28_4 on Panel1, either swapping it for
' triangle28_5 or trying to snap it against triangles already placed. Three placement attempts run
' in order: the piece to the right of a placed triangle whose name ends in _1, _3 or _5, then to
' its left, then below it. The first attempt that snaps the piece checks the piece's two other
' sides against exact neighbours. Every side test goes through the shared
' couleur1/couleur_triangle and chiffre/chiffrage pairs, and a mismatch or an overlap sends the
' piece back to triangle28_1's position. A snap opens a calculseul window of up to three
' operations and raises the placed-piece counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "


    ''' <summary>
    ''' Runs on every button release over the piece. Placement is tried in a fixed order: the
    ''' right-of attempt (trg1), then the left-of attempt (trg2) only if the first did not snap,
    ''' then the below attempt (trg3) only if neither did. Any Exit Sub in a reject branch skips the
    ''' later attempts and the counter update at the end.
    ''' </summary>
    Private Sub triangle28_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle28_4.MouseUpEvent
        ' The right button swaps this piece for triangle28_5 and brings that one to the front. The
        ' checks below do not run for triangle28_4.
        If e.button = 2 Then
            triangle28_4.Visible = False
            triangle28_5.Visible = True
            triangle28_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the drag flag, but any button other than the right one still
        ' runs the placement logic below.
        If e.button = 1 Then _mouseDown = False
        ' The nine flags record which sides matched. trg/trd/trh 1, 2 and 3 belong to the
        ' right-of, left-of and below attempts, and are cleared on every release so earlier drops
        ' leave no trace.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers on the piece's own sides, fixed for triangle28_4: 1 on the g side,
        ' 7 on the d side and 8 on the h side. Each operation pairs one of them with the number of
        ' the neighbouring side that touches it.
        chiffre1g = 1
        chiffre1d = 7
        chiffre1h = 8
        ' Candidate anchors are built by name, triangle1_1 to triangle61_5 with odd suffixes only,
        ' 183 names in all. Each name is found by a linear scan of Panel1.Controls, so the cost
        ' grows with names times controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is a placed triangle. The piece must also sit higher
                        ' than the base top minus one triangle height; only these first-contact
                        ' scans apply that limit, and the neighbour scans do not.
                        If ctrl.Enabled = False And (triangle28_4.Top < socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 keeps the text after "triangle". For
                            ' triangle12_3 this gives "12_3", so couleur1 becomes "coul12_3d",
                            ' naming the d side of that triangle.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every placed candidate before the distance
                            ' test, so couleur always reflects the current ctrl when it is read
                            ' below.
                            couleur_triangle()
                            ' The piece must lie within 10 px vertically of the anchor and within
                            ' 10 px horizontally of a point 30 px to its right. Example: anchor at
                            ' Top 100, Left 210 and piece at Top 108, Left 242 gives 8 and 2, both
                            ' inside, so the piece snaps to Top 100, Left 240.
                            If (triangle28_4.Top - ctrl.Top <= 10 And triangle28_4.Top - ctrl.Top >= -10) And (triangle28_4.Left - (ctrl.Left + 30) <= 10 And triangle28_4.Left - (ctrl.Left + 30) >= -10) Then
                                ' The d side of the anchor is accepted when its value is 3 or 4. A
                                ' nearby anchor with any other value rejects the drop outright,
                                ' and no left-of or below attempt is tried.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage reads chiffre and fills chiffred. The value is
                                    ' copied into chiffre2d at once because later chiffrage calls
                                    ' reuse the same shared result fields.
                                    chiffre2d = chiffred
                                    triangle28_4.Top = ctrl.Top
                                    triangle28_4.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. From here on it is
                                    ' itself a candidate in the scans, which is why the overlap
                                    ' check excludes its own name.
                                    triangle28_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection puts the piece back at triangle28_1's position.
                                    ' Enabled is left as it is here, since the piece has not been
                                    ' disabled on this path.
                                    triangle28_4.Top = triangle28_1.Top
                                    triangle28_4.Left = triangle28_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Neighbour checks run only after a snap. They use exact equality because the piece now
        ' sits on the grid coordinates copied from the anchor.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right-hand neighbour touches the piece with its g side, so
                                ' that side's value is looked up.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' A right neighbour sits exactly 30 px to the right on the same
                                ' row. With the piece at Left 240, only a placed triangle at Left
                                ' 270 and the same Top qualifies.
                                If (triangle28_4.Left + 30 = ctrl2.Left And triangle28_4.Top = ctrl2.Top) Then
                                    ' The g side is accepted when its value is 2 or 4. Any other
                                    ' value undoes the snap.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The g-side number is stored in chiffre3g for the second
                                        ' operation row, where it is paired with the piece's d
                                        ' number.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This reject follows a snap, so the piece is re-enabled
                                        ' as well as moved back, letting it be picked up and
                                        ' scanned as unplaced again.
                                        triangle28_4.Top = triangle28_1.Top
                                        triangle28_4.Left = triangle28_1.Left
                                        triangle28_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This check runs whether or not a right neighbour was found; it looks for the triangle
        ' directly above the piece.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' A triangle above sits exactly 53 px higher at the same Left, and
                                ' its b side must carry 1 or 4 to be accepted.
                                If (triangle28_4.Top - 53 = ctrl3.Top And triangle28_4.Left = ctrl3.Left) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds the third operation row, where it is
                                        ' paired with the piece's h number.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle28_4.Top = triangle28_1.Top
                                        triangle28_4.Left = triangle28_1.Left
                                        triangle28_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check: a placed triangle whose name ends in _2, _4 or _6 at the exact same Top
        ' and Left means the slot is taken. It runs even when no snap happened, where an exact
        ' overlap is unlikely.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece, disabled by its own snap, from
                            ' counting as an overlap with itself.
                            If triangle28_4.Top = ctrl4.Top And triangle28_4.Left = ctrl4.Left And ctrl4.Name <> "triangle28_4" Then
                                triangle28_4.Enabled = True
                                triangle28_4.Top = triangle28_1.Top
                                triangle28_4.Left = triangle28_1.Left
                                triangle28_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A successful right-of snap opens one calculseul window. The first row always holds the
        ' anchor-to-piece pairing, and rows two and three are filled only for matched neighbours.
        If trg1 = 1 Then
            Dim calcul As New calculseul()
            ' Show does not block, so the fields set after it update the already visible window.
            calcul.Show()
            ' operation selects the exercise type: 1 fills a "+" row, 2 a "-" row, 3 an "x" row
            ' and 4 a ":" row. Any other value leaves the row's fields untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":" the larger number goes first. Example: chiffre2d 3 against
                ' chiffre1g 1 shows 3 then 1. When the two are equal, the Else branch shows the
                ' same pair anyway.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Int(2 * Rnd() + 1) yields 1 or 2, since Rnd
                ' lies in [0, 1), so the factor order of "x" is flipped about half the time.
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
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' The second row pairs the right neighbour's g number with the piece's d number,
            ' following the same per-operation ordering rules as the first row.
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
            ' The third row pairs the upper neighbour's b number with the piece's h number.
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
            ' Rows without a matching neighbour show "/" in every field, and their result box is
            ' disabled so nothing can be typed there.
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
            ' With only the first row active, the total box is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every active row gets a "nombrechiffre x" prefix on both
            ' operands. Rows marked "/" are left without it.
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
        ' Left-of attempt, tried only when the right-of attempt did not snap. It mirrors that
        ' attempt: the piece sits 30 px left of the anchor and touches the anchor's g side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And (triangle28_4.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: anchor at Top 100, Left 210 and piece at Top 95, Left
                                ' 184 gives -5 vertically and 184 - 180 = 4 horizontally, both
                                ' inside 10, so the piece snaps to Top 100, Left 180.
                                If (triangle28_4.Top - ctrl.Top <= 10 And triangle28_4.Top - ctrl.Top >= -10) And (triangle28_4.Left - (ctrl.Left - 30) <= 10 And triangle28_4.Left - (ctrl.Left - 30) >= -10) Then
                                    ' The anchor's g side is accepted when its value is 2 or 4.
                                    ' Any other value sends the piece back and ends the handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle28_4.Top = ctrl.Top
                                        triangle28_4.Left = ctrl.Left - 30
                                        triangle28_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this attempt and never cleared in
                                        ' this method, so it keeps its value across later drops.
                                        gauche = 1
                                    Else
                                        triangle28_4.Top = triangle28_1.Top
                                        triangle28_4.Left = triangle28_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a left-of snap the piece's other horizontal neighbour lies to its left, so
            ' here the d side of a triangle exactly 30 px left is checked.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle28_4.Left - 30 = ctrl2.Left And triangle28_4.Top = ctrl2.Top) Then
                                        ' The d side is accepted when its value is 3 or 4. Any
                                        ' other value undoes the snap, re-enables the piece and
                                        ' ends the handler.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle28_4.Top = triangle28_1.Top
                                            triangle28_4.Left = triangle28_1.Left
                                            triangle28_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The upper-neighbour check is the same as in the right-of attempt and reuses
            ' chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle28_4.Top - 53 = ctrl3.Top And triangle28_4.Left = ctrl3.Left) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle28_4.Top = triangle28_1.Top
                                            triangle28_4.Left = triangle28_1.Left
                                            triangle28_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as above, applied to the left-of position. It runs even when this
            ' attempt did not snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_4.Top = ctrl4.Top And triangle28_4.Left = ctrl4.Left And ctrl4.Name <> "triangle28_4" Then
                                    triangle28_4.Enabled = True
                                    triangle28_4.Top = triangle28_1.Top
                                    triangle28_4.Left = triangle28_1.Left
                                    triangle28_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The calculation window for a left-of snap pairs the anchor's g number with the
            ' piece's d number in the first row.
            If trg2 = 1 Then
                Dim calcul As New calculseul()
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
                    mul = Int(2 * Rnd() + 1)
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
                ' The second row pairs the left neighbour's d number with the piece's g number.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' The third row is identical to the right-of case: the upper b number against the
                ' piece's h number.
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
        ' Below attempt, tried only when neither horizontal attempt snapped. The piece hangs under
        ' an anchor, with its h side meeting the anchor's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And (triangle28_4.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The piece must lie within 10 px of a point 53 px under the
                                ' anchor, with Left within 10. Example: anchor at Top 100, Left
                                ' 210 and piece at Top 160, Left 205 gives 160 - 100 - 53 = 7 and
                                ' -5, so the piece snaps to Top 153, Left 210.
                                If (triangle28_4.Top - ctrl.Top - 53 <= 10 And triangle28_4.Top - ctrl.Top - 53 >= -10) And (triangle28_4.Left - ctrl.Left <= 10 And triangle28_4.Left - ctrl.Left >= -10) Then
                                    ' The anchor's b side is accepted when its value is 1 or 4,
                                    ' the same rule as the upper-neighbour checks.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle28_4.Top = ctrl.Top + 53
                                        triangle28_4.Left = ctrl.Left
                                        triangle28_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle28_4.Top = triangle28_1.Top
                                        triangle28_4.Left = triangle28_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this attempt the d side of a left neighbour exactly 30 px away is stored in
            ' chiffre3d, which the second operation row uses.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle28_4.Left - 30 = ctrl2.Left And triangle28_4.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle28_4.Top = triangle28_1.Top
                                            triangle28_4.Left = triangle28_1.Left
                                            triangle28_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right neighbour's g side, accepted when its value is 2 or 4, goes into chiffre4g
            ' for the third row. No triangle above is checked here, since the anchor already
            ' occupies that position.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle28_4.Left + 30 = ctrl3.Left And triangle28_4.Top = ctrl3.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle28_4.Top = triangle28_1.Top
                                            triangle28_4.Left = triangle28_1.Left
                                            triangle28_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check for the below position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_4.Top = ctrl4.Top And triangle28_4.Left = ctrl4.Left And ctrl4.Name <> "triangle28_4" Then
                                    triangle28_4.Enabled = True
                                    triangle28_4.Top = triangle28_1.Top
                                    triangle28_4.Left = triangle28_1.Left
                                    triangle28_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first row pairs the anchor's b number with the piece's h number.
            If trg3 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' The second row uses the left neighbour's d number against the piece's g number,
                ' as in the left-of attempt.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' The third row pairs the right neighbour's g number with the piece's d number.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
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
                        mul = Int(2 * Rnd() + 1)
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
        ' No attempt snapped, so the piece returns to triangle28_1's position. It was never
        ' disabled on this path, so Enabled needs no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle28_4.Top = triangle28_1.Top
            triangle28_4.Left = triangle28_1.Left
        End If
        ' The counter rises once per successful drop and only when the handler reaches this point.
        ' Every reject or overlap exits earlier and leaves the count unchanged.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
#End Region
End Class
