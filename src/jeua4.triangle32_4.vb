' Handles the mouse release of the draggable piece triangle32_4 on the jeua4 form. A right click
' swaps it for triangle32_5. Any other release tries to snap it beside a piece already placed in
' Panel1, and on success opens a calculseul form filled with arithmetic exercises. Placement is
' tried in a fixed order: to the right of a placed piece, then to its left, then below it. Each
' attempt tests colour codes and numbers that couleur_triangle and chiffrage return through shared
' fields (couleur1/couleur, chiffre/chiffreg/chiffred/chiffreb), and the tr* flags record which
' neighbours matched. A rejected or occupied spot sends the piece back to triangle32_1's position,
' and a successful placement increments compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' There are three exits besides the right-click one: a colour mismatch, an occupied spot, or
    ''' the normal end. Only the normal end can open a calculseul form or increment the counter.
    ''' Every early exit leaves the flags as they were at that moment.
    ''' </summary>
    Private Sub triangle32_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle32_4.MouseUpEvent
        ' Right button (2) hides this piece and shows triangle32_5 on top. The placement logic below
        ' does not run.
        If (e.button = 2) Then
            triangle32_4.Visible = False
            triangle32_5.Visible = True
            triangle32_5.BringToFront()
            Exit Sub
        End If
        ' Left button (1) ends the drag. Everything below runs for any button but the right one.
        If (e.button = 1) Then
            _mouseDown = False
        End If
        ' These flags are shared fields, so they are cleared on every release. Later blocks test
        ' trg1 and trg2 to decide whether to try the next placement, and a stale 1 from an earlier
        ' drop would skip an attempt or show a form for a neighbour that is not there.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the second operands paired with each neighbour's number in the exercises
        ' below. They start at 1 on every call, and no line in this handler assigns them again. So
        ' with operation 1 and chiffre2d = 6, the first exercise shows 6 + 1.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1h = 1
        ' Placed pieces are found by name rather than by reference. That means 61 × 3 names
        ' (suffixes 1, 3, 5), each compared against every control in Panel1, so the cost grows
        ' with the panel's control count.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece, because this handler
                        ' disables a piece when it snaps. The Top test only admits drops higher
                        ' than socle1.Top minus one piece height, so a drop at or below that line
                        ' never snaps here and ends at the home position.
                        If Not ctrl.Enabled And (triangle32_4.Top < socle1.Top - triangle1_1.Height) Then
                            ' Mid is 1-based and "triangle" has 8 characters, so from character 9
                            ' it takes the index part of the name. For example, "triangle12_3"
                            ' gives couleur1 = "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called for every disabled candidate, even one
                            ' far from the drop. So couleur only describes the candidate currently
                            ' being tested, and it must be read before the next call overwrites
                            ' it.
                            couleur_triangle()
                            ' The snap target is 30 pixels right of the candidate at the same Top,
                            ' with a ±10 pixel tolerance on each axis. With a candidate at Left
                            ' 100, Top 200, a drop at Left 137, Top 195 gives differences of 7 and
                            ' −5 and snaps. A drop at Left 141 gives 11 and does not.
                            If (triangle32_4.Top - ctrl.Top <= 10 And triangle32_4.Top - ctrl.Top >= -10) And (triangle32_4.Left - (ctrl.Left + 30) <= 10 And triangle32_4.Left - (ctrl.Left + 30) >= -10) Then
                                ' For the "d" key, codes 3 or 4 are accepted. Any other code
                                ' inside the snap window rejects the drop outright instead of
                                ' trying the next candidate.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is handed the same key in chiffre, and the "d"
                                    ' variant of its result is read from chiffred. That value
                                    ' becomes the first operand of the first exercise.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is set to the candidate's exact coordinates. The
                                    ' neighbour and occupancy scans below use exact equality, so
                                    ' without this step a near-miss drop would never find its
                                    ' neighbours.
                                    triangle32_4.Top = ctrl.Top
                                    triangle32_4.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. It then becomes a
                                    ' candidate for later drops of other pieces, and it would
                                    ' match itself in the occupancy scan if its name were not
                                    ' excluded there.
                                    triangle32_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On rejection the piece returns to triangle32_1's spot and
                                    ' the handler exits. No form is shown and the counter is
                                    ' unchanged. Enabled is not touched on this path.
                                    triangle32_4.Top = triangle32_1.Top
                                    triangle32_4.Left = triangle32_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This runs only after a snap in the first attempt. A neighbour is found only if its
        ' coordinates equal the expected ones exactly, as those of snapped pieces do.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This is the piece exactly 30 pixels to the right at the same
                                ' Top. It is read through its "g" key.
                                If triangle32_4.Left + 30 = ctrl2.Left And triangle32_4.Top = ctrl2.Top Then
                                    ' Codes 2 or 4 are accepted for a "g" key. Any other code on
                                    ' the touching neighbour undoes the whole placement.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle32_4.Top = triangle32_1.Top
                                        triangle32_4.Left = triangle32_1.Left
                                        ' The piece is re-enabled because the snap disabled it.
                                        ' After this reset it is no longer counted as placed.
                                        triangle32_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This looks for the piece exactly 53 pixels above at the same Left, read through its "b"
        ' key. A "b" code must be 1 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle32_4.Top - 53 = ctrl3.Top And triangle32_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle32_4.Top = triangle32_1.Top
                                        triangle32_4.Left = triangle32_1.Left
                                        triangle32_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This occupancy scan runs whether or not a snap happened. If any disabled piece with
        ' suffix 2, 4 or 6 sits at exactly the same coordinates, the drop is undone. triangle32_4
        ' is itself one of those suffixes, hence the name exclusion.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            If (triangle32_4.Top = ctrl4.Top And triangle32_4.Left = ctrl4.Left) And ctrl4.Name <> "triangle32_4" Then
                                ' The piece is re-enabled and sent home, and the handler exits
                                ' before any form or counter update. trg1 may still be 1 at that
                                ' point.
                                triangle32_4.Enabled = True
                                triangle32_4.Top = triangle32_1.Top
                                triangle32_4.Left = triangle32_1.Left
                                triangle32_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' One new calculseul form is opened per successful placement. Earlier forms are not closed
        ' here.
        If trg1 = 1 Then
            Dim calculs As calculseul
            calculs = New calculseul
            ' Show is non-modal, so the form is already visible while its fields are filled below,
            ' and the handler does not wait for it.
            calculs.Show()
            ' Each operation code sets the sign shown: 1 gives "+", 2 gives "-", 3 gives "x", 4
            ' gives ":". Any other value leaves the first row's operands and sign untouched.
            If operation = 1 Then
                calculs.chiffre1.Text = chiffre2d
                calculs.chiffre2.Text = chiffre1g
                calculs.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so chiffre2d = 3 and chiffre1g = 1
                ' give 3 − 1. On a tie the else branch runs, which shows the same two values.
                If chiffre2d > chiffre1g Then
                    calculs.chiffre1.Text = chiffre2d
                    calculs.chiffre2.Text = chiffre1g
                Else
                    calculs.chiffre1.Text = chiffre1g
                    calculs.chiffre2.Text = chiffre2d
                End If
                calculs.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. This picks one of the two operand orders with roughly equal chance.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculs.chiffre1.Text = chiffre2d
                    calculs.chiffre2.Text = chiffre1g
                Else
                    calculs.chiffre1.Text = chiffre1g
                    calculs.chiffre2.Text = chiffre2d
                End If
                calculs.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, so with 12 and 3 the row reads 12 :
                ' 3.
                If chiffre2d > chiffre1g Then
                    calculs.chiffre1.Text = chiffre2d
                    calculs.chiffre2.Text = chiffre1g
                Else
                    calculs.chiffre1.Text = chiffre1g
                    calculs.chiffre2.Text = chiffre2d
                End If
                calculs.signe1.Text = ":"
            End If
            ' The second row is filled only when the right-hand neighbour matched. Its number in
            ' chiffre3g is paired with chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculs.chiffre3.Text = chiffre3g
                    calculs.chiffre4.Text = chiffre1d
                    calculs.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculs.chiffre3.Text = chiffre3g
                        calculs.chiffre4.Text = chiffre1d
                    Else
                        calculs.chiffre3.Text = chiffre1d
                        calculs.chiffre4.Text = chiffre3g
                    End If
                    calculs.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculs.chiffre3.Text = chiffre3g
                        calculs.chiffre4.Text = chiffre1d
                    Else
                        calculs.chiffre3.Text = chiffre1d
                        calculs.chiffre4.Text = chiffre3g
                    End If
                    calculs.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculs.chiffre3.Text = chiffre3g
                        calculs.chiffre4.Text = chiffre1d
                    Else
                        calculs.chiffre3.Text = chiffre1d
                        calculs.chiffre4.Text = chiffre3g
                    End If
                    calculs.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only when the piece above matched. It pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculs.chiffre5.Text = chiffre4b
                    calculs.chiffre6.Text = chiffre1h
                    calculs.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculs.chiffre5.Text = chiffre4b
                        calculs.chiffre6.Text = chiffre1h
                    Else
                        calculs.chiffre5.Text = chiffre1h
                        calculs.chiffre6.Text = chiffre4b
                    End If
                    calculs.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculs.chiffre5.Text = chiffre4b
                        calculs.chiffre6.Text = chiffre1h
                    Else
                        calculs.chiffre5.Text = chiffre1h
                        calculs.chiffre6.Text = chiffre4b
                    End If
                    calculs.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculs.chiffre5.Text = chiffre4b
                        calculs.chiffre6.Text = chiffre1h
                    Else
                        calculs.chiffre5.Text = chiffre1h
                        calculs.chiffre6.Text = chiffre4b
                    End If
                    calculs.signe3.Text = ":"
                End If
            End If
            ' When the second row has no neighbour, its operands and result show "/" and the
            ' result field is disabled. This runs after the operation branches, which skipped this
            ' row anyway.
            If trd1 = 0 Then
                calculs.chiffre3.Text = "/"
                calculs.chiffre4.Text = "/"
                calculs.resultat2.Text = "/"
                calculs.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculs.chiffre5.Text = "/"
                calculs.chiffre6.Text = "/"
                calculs.resultat3.Text = "/"
                calculs.resultat3.Enabled = False
            End If
            ' The total field is disabled only when neither extra row is in use, leaving a single
            ' exercise.
            If trd1 = 0 And trh1 = 0 Then
                calculs.total.Text = "/"
                calculs.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used operand gets a multiplier prefix. For example,
            ' nombrechiffre = 10 labels m1 and m2 "10 x". m3–m6 are set only for rows that were
            ' filled.
            If chiffremultiple = 1 Then
                calculs.m1.Text = nombrechiffre & " x"
                calculs.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculs.m3.Text = nombrechiffre & " x"
                    calculs.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculs.m5.Text = nombrechiffre & " x"
                    calculs.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' This second attempt runs only if no right-side snap happened. It repeats the scan but
        ' targets the spot 30 pixels left of a placed piece, using that piece's "g" key.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And (triangle32_4.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' With a candidate at Left 100, the target Left is 70. A drop
                                ' between Left 60 and 80 within ±10 of the candidate's Top snaps.
                                If (triangle32_4.Top - ctrl.Top <= 10 And triangle32_4.Top - ctrl.Top >= -10) And (triangle32_4.Left - (ctrl.Left - 30) <= 10 And triangle32_4.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle32_4.Top = ctrl.Top
                                        triangle32_4.Left = ctrl.Left - 30
                                        triangle32_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this left-side snap, and nothing
                                        ' in this handler reads it.
                                        gauche = 1
                                    Else
                                        triangle32_4.Top = triangle32_1.Top
                                        triangle32_4.Left = triangle32_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a left-side snap, the piece 30 pixels further left must offer a "d" code of 3
            ' or 4. Its number goes into chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle32_4.Left - 30 = ctrl2.Left And triangle32_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle32_4.Top = triangle32_1.Top
                                            triangle32_4.Left = triangle32_1.Left
                                            triangle32_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' As in the first attempt, the piece exactly 53 pixels above supplies a "b" code,
            ' which must be 1 or 4, and a number in chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle32_4.Top - 53 = ctrl3.Top And triangle32_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle32_4.Top = triangle32_1.Top
                                            triangle32_4.Left = triangle32_1.Left
                                            triangle32_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This is the same occupancy test as after the first attempt. It must run after the
            ' snap so it compares the final coordinates.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If (triangle32_4.Top = ctrl4.Top And triangle32_4.Left = ctrl4.Left) And ctrl4.Name <> "triangle32_4" Then
                                    triangle32_4.Enabled = True
                                    triangle32_4.Top = triangle32_1.Top
                                    triangle32_4.Left = triangle32_1.Left
                                    triangle32_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This form pairs chiffre2g with chiffre1d in the first row, chiffre3d with chiffre1g
            ' in the second, and chiffre4b with chiffre1h in the third.
            If trg2 = 1 Then
                Dim calculs As calculseul
                calculs = New calculseul
                calculs.Show()
                If operation = 1 Then
                    calculs.chiffre1.Text = chiffre2g
                    calculs.chiffre2.Text = chiffre1d
                    calculs.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' As before, subtraction and division place the larger of chiffre2g and
                    ' chiffre1d first. Multiplication picks a random order.
                    If chiffre2g > chiffre1d Then
                        calculs.chiffre1.Text = chiffre2g
                        calculs.chiffre2.Text = chiffre1d
                    Else
                        calculs.chiffre1.Text = chiffre1d
                        calculs.chiffre2.Text = chiffre2g
                    End If
                    calculs.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculs.chiffre1.Text = chiffre2g
                        calculs.chiffre2.Text = chiffre1d
                    Else
                        calculs.chiffre1.Text = chiffre1d
                        calculs.chiffre2.Text = chiffre2g
                    End If
                    calculs.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculs.chiffre1.Text = chiffre2g
                        calculs.chiffre2.Text = chiffre1d
                    Else
                        calculs.chiffre1.Text = chiffre1d
                        calculs.chiffre2.Text = chiffre2g
                    End If
                    calculs.signe1.Text = ":"
                End If

                ' The second row is filled only if the left-hand neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculs.chiffre3.Text = chiffre3d
                        calculs.chiffre4.Text = chiffre1g
                        calculs.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = ":"
                    End If
                End If
                ' The third row is filled only if the piece above matched.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculs.chiffre5.Text = chiffre4b
                        calculs.chiffre6.Text = chiffre1h
                        calculs.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculs.chiffre5.Text = chiffre4b
                            calculs.chiffre6.Text = chiffre1h
                        Else
                            calculs.chiffre5.Text = chiffre1h
                            calculs.chiffre6.Text = chiffre4b
                        End If
                        calculs.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculs.chiffre5.Text = chiffre4b
                            calculs.chiffre6.Text = chiffre1h
                        Else
                            calculs.chiffre5.Text = chiffre1h
                            calculs.chiffre6.Text = chiffre4b
                        End If
                        calculs.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculs.chiffre5.Text = chiffre4b
                            calculs.chiffre6.Text = chiffre1h
                        Else
                            calculs.chiffre5.Text = chiffre1h
                            calculs.chiffre6.Text = chiffre4b
                        End If
                        calculs.signe3.Text = ":"
                    End If
                End If
                ' Rows without a matching neighbour are blanked with "/", and their result fields
                ' are disabled.
                If trd2 = 0 Then
                    calculs.chiffre3.Text = "/"
                    calculs.chiffre4.Text = "/"
                    calculs.resultat2.Text = "/"
                    calculs.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculs.chiffre5.Text = "/"
                    calculs.chiffre6.Text = "/"
                    calculs.resultat3.Text = "/"
                    calculs.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculs.total.Text = "/"
                    calculs.total.Enabled = False
                End If
                ' The multiplier prefixes follow the same rule as in the first form, keyed on trd2
                ' and trh2.
                If chiffremultiple = 1 Then
                    calculs.m1.Text = nombrechiffre & " x"
                    calculs.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculs.m3.Text = nombrechiffre & " x"
                        calculs.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculs.m5.Text = nombrechiffre & " x"
                        calculs.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' This third attempt runs only when neither side snap happened. It targets the spot 53
        ' pixels below a placed piece at the same Left, reading that piece's "b" key.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And (triangle32_4.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' With a candidate at Top 200, the target Top is 253. A drop at
                                ' Top 258 gives 258 − 200 − 53 = 5 and snaps if Left is also
                                ' within ±10.
                                If (triangle32_4.Top - ctrl.Top - 53 <= 10 And triangle32_4.Top - ctrl.Top - 53 >= -10) And (triangle32_4.Left - ctrl.Left <= 10 And triangle32_4.Left - ctrl.Left >= -10) Then
                                    ' Codes 1 or 4 are accepted for the "b" key of the piece
                                    ' above. Otherwise the piece goes home and the handler exits.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle32_4.Top = ctrl.Top + 53
                                        triangle32_4.Left = ctrl.Left
                                        triangle32_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle32_4.Top = triangle32_1.Top
                                        triangle32_4.Left = triangle32_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a snap below, the piece 30 pixels to the left supplies a "d" code of 3 or 4
            ' and a number in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle32_4.Left - 30 = ctrl2.Left And triangle32_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle32_4.Top = triangle32_1.Top
                                            triangle32_4.Left = triangle32_1.Left
                                            triangle32_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The piece 30 pixels to the right supplies a "g" code of 2 or 4. Its number is kept
            ' in chiffre4g, and the match is recorded in trh3, which drives the third row here.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle32_4.Left + 30 = ctrl3.Left And triangle32_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle32_4.Top = triangle32_1.Top
                                            triangle32_4.Left = triangle32_1.Left
                                            triangle32_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The occupancy check is repeated for the snap-below position before any form is
            ' opened.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If (triangle32_4.Top = ctrl4.Top And triangle32_4.Left = ctrl4.Left) And ctrl4.Name <> "triangle32_4" Then
                                    triangle32_4.Enabled = True
                                    triangle32_4.Top = triangle32_1.Top
                                    triangle32_4.Left = triangle32_1.Left
                                    triangle32_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This form pairs chiffre2b with chiffre1h in the first row, chiffre3d with chiffre1g
            ' in the second, and chiffre4g with chiffre1d in the third.
            If trg3 = 1 Then
                Dim calculs As calculseul
                calculs = New calculseul
                calculs.Show()
                If operation = 1 Then
                    calculs.chiffre1.Text = chiffre2b
                    calculs.chiffre2.Text = chiffre1h
                    calculs.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculs.chiffre1.Text = chiffre2b
                        calculs.chiffre2.Text = chiffre1h
                    Else
                        calculs.chiffre1.Text = chiffre1h
                        calculs.chiffre2.Text = chiffre2b
                    End If
                    calculs.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculs.chiffre1.Text = chiffre2b
                        calculs.chiffre2.Text = chiffre1h
                    Else
                        calculs.chiffre1.Text = chiffre1h
                        calculs.chiffre2.Text = chiffre2b
                    End If
                    calculs.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculs.chiffre1.Text = chiffre2b
                        calculs.chiffre2.Text = chiffre1h
                    Else
                        calculs.chiffre1.Text = chiffre1h
                        calculs.chiffre2.Text = chiffre2b
                    End If
                    calculs.signe1.Text = ":"
                End If

                ' The second row is filled only if the left-hand neighbour matched.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculs.chiffre3.Text = chiffre3d
                        calculs.chiffre4.Text = chiffre1g
                        calculs.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = ":"
                    End If
                End If
                ' The third row here comes from the right-hand neighbour, not from a piece above.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculs.chiffre5.Text = chiffre4g
                        calculs.chiffre6.Text = chiffre1d
                        calculs.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculs.chiffre5.Text = chiffre4g
                            calculs.chiffre6.Text = chiffre1d
                        Else
                            calculs.chiffre5.Text = chiffre1d
                            calculs.chiffre6.Text = chiffre4g
                        End If
                        calculs.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculs.chiffre5.Text = chiffre4g
                            calculs.chiffre6.Text = chiffre1d
                        Else
                            calculs.chiffre5.Text = chiffre1d
                            calculs.chiffre6.Text = chiffre4g
                        End If
                        calculs.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculs.chiffre5.Text = chiffre4g
                            calculs.chiffre6.Text = chiffre1d
                        Else
                            calculs.chiffre5.Text = chiffre1d
                            calculs.chiffre6.Text = chiffre4g
                        End If
                        calculs.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows are blanked and disabled in the same way as in the other two
                ' forms.
                If trd3 = 0 Then
                    calculs.chiffre3.Text = "/"
                    calculs.chiffre4.Text = "/"
                    calculs.resultat2.Text = "/"
                    calculs.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculs.chiffre5.Text = "/"
                    calculs.chiffre6.Text = "/"
                    calculs.resultat3.Text = "/"
                    calculs.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculs.total.Text = "/"
                    calculs.total.Enabled = False
                End If
                ' The multiplier prefixes are applied to m3–m6 only for rows whose neighbour
                ' matched.
                If chiffremultiple = 1 Then
                    calculs.m1.Text = nombrechiffre & " x"
                    calculs.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculs.m3.Text = nombrechiffre & " x"
                        calculs.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculs.m5.Text = nombrechiffre & " x"
                        calculs.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' If no attempt snapped, including a drop too close to socle1, the piece returns to
        ' triangle32_1's position. Enabled is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle32_4.Top = triangle32_1.Top
            triangle32_4.Left = triangle32_1.Left
        End If
        ' The counter grows by one per successful placement only. Early exits return before this
        ' point, so rejected drops and occupied spots never count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
