' Handles the release of the draggable piece triangle28_3 on Panel1 and decides whether it can
' stay where it was dropped. A right release swaps it for triangle28_4. Any other release tries
' three placements in turn, each against an already placed triangle: to its right, then to its
' left, then above it. A placement first checks the colour code of the side being touched, then
' snaps the piece into place. It then checks further neighbours and refuses a drop onto an
' occupied spot. A successful placement opens a calculseul form holding up to three exercises
' built from the numbers on the touching sides, and bumps the counter. The methods share
' form-level state: couleur_triangle reads couleur1 and leaves couleur, chiffrage reads chiffre
' and leaves chiffreg, chiffred or chiffreh, and the trg, trd and trh flags record which pairings
' succeeded.
Partial Public Class seul
    Inherits Form

    Private Sub triangle28_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle28_3.MouseUpEvent
        ' The right button only swaps triangle28_3 for triangle28_4. The snap checks below do not
        ' run after a right release.
        If e.button = 2 Then
            triangle28_3.Visible = False
            triangle28_4.Visible = True
            ' BringToFront keeps the swapped-in piece drawn above any sibling controls it overlaps
            ' inside its container.
            triangle28_4.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown; any other button value that is not 2 leaves
        ' _mouseDown as it is but still runs every snap check below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are not declared in this method, so they would keep the previous release's
        ' values without this reset. trg1, trg2 and trg3 mark which of the three anchor placements
        ' succeeded. trd and trh mark whether the side neighbour and the neighbour below were
        ' paired in that placement.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0


        ' These are the fixed numbers on this piece's three sides. chiffre1g is paired with a
        ' piece touching its left side, chiffre1d with one on its right, and chiffre1b with one
        ' below it.
        chiffre1g = 8 : chiffre1d = 7 : chiffre1b = 1

        ' Builds every candidate name from triangle1_2 to triangle61_6 using only even suffixes,
        ' which gives 61 x 3 = 183 names. Each name is compared against every control in Panel1,
        ' so only controls that actually exist take part.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as an already placed piece. Controls whose Top
                        ' is not above socle1.Top minus the height of triangle1_1 are skipped as
                        ' anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the 8 letters of "triangle" and keeps the
                            ' index part, so "triangle5_4" gives "coul5_4d". couleur_triangle is
                            ' called with couleur1 set and couleur is read just after. The call
                            ' happens before the position test, so couleur always reflects the
                            ' last scanned control.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" : couleur_triangle()
                            ' The test accepts a drop within 10 pixels either way of the spot just
                            ' right of the anchor (anchor Left + 30, same Top). Example: anchor at
                            ' Top 100, Left 200; drop at Top 106, Left 224 gives differences 6 and
                            ' -6, so it passes and snaps to Top 100, Left 230.
                            If triangle28_3.Top - ctrl.Top <= 10 And triangle28_3.Top - ctrl.Top >= -10 And triangle28_3.Left - (ctrl.Left + 30) <= 10 And triangle28_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's right side (key suffix d) must have colour code 1
                                ' or 4 to touch this piece's left side. Any other code rejects the
                                ' drop outright.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage reads the key in chiffre and the number is picked
                                    ' up from chiffred. It becomes the left operand partner of
                                    ' chiffre1g.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" : chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps to the exact offset, so the later neighbour
                                    ' checks can use exact equality. Disabling it marks it as
                                    ' placed for other scans, which is why the overlap check
                                    ' further down excludes it by name. The scan is not exited
                                    ' here, so a later control within range of the new position
                                    ' can override the values and position.
                                    triangle28_3.Top = ctrl.Top : triangle28_3.Left = ctrl.Left + 30 : triangle28_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the piece back to the position of
                                    ' triangle28_2. Exit Sub skips the other passes, the exercise
                                    ' form and the counter.
                                    triangle28_3.Top = triangle28_2.Top : triangle28_3.Left = triangle28_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Looks for a placed piece exactly 30 pixels to the right at the same Top. That piece's
        ' left side (key suffix g) touches this piece's right side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" : couleur_triangle()
                                ' Exact equality works here only because the snap above placed
                                ' triangle28_3 on whole offsets. There is no 10-pixel tolerance at
                                ' this step, and no check against the socle1 line.
                                If triangle28_3.Left + 30 = ctrl2.Left And triangle28_3.Top = ctrl2.Top Then
                                    ' A left side is accepted with code 2 or 4. Code 4 is accepted
                                    ' by every side in this handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g" : chiffrage()
                                        ' chiffre3g is paired with chiffre1d in the second
                                        ' exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch with the neighbour undoes the whole
                                        ' placement: the piece returns to triangle28_2's position
                                        ' and is re-enabled so it can be dragged again.
                                        triangle28_3.Top = triangle28_2.Top : triangle28_3.Left = triangle28_2.Left : triangle28_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '##############################
        If trg1 = 1 Then
            ' Looks for a placed piece directly below, 53 pixels lower at the same Left. Its
            ' top-side key uses suffix h, and the accepted codes are 3 or 4.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" : couleur_triangle()
                                If triangle28_3.Top + 53 = ctrl3.Top And triangle28_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h" : chiffrage()
                                        ' chiffre4h is paired with chiffre1b in the third exercise
                                        ' row.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else

                                        triangle28_3.Top = triangle28_2.Top : triangle28_3.Left = triangle28_2.Left : triangle28_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Scans placed triangles with odd suffixes 1, 3 and 5. This check runs whether or not the
        ' first pass snapped, so an unsnapped drop exactly on a placed odd-numbered triangle also
        ' returns the piece and skips the second and third passes.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test matters because triangle28_3 itself has an odd suffix
                            ' and is disabled after snapping; without it the piece would always
                            ' collide with itself.
                            If triangle28_3.Top = ctrl4.Top And triangle28_3.Left = ctrl4.Left And ctrl4.Name <> "triangle28_3" Then
                                ' An exact overlap with another placed piece means the spot is
                                ' taken, so the piece goes back to triangle28_2's position and is
                                ' made draggable again.
                                triangle28_3.Enabled = True : triangle28_3.Top = triangle28_2.Top : triangle28_3.Left = triangle28_2.Left : triangle28_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The exercise is built only after every neighbour and overlap check has passed. A new
        ' calculseul form is created and shown on each successful drop.
        If trg1 = 1 Then
            Dim calcul As New calculseul : calcul.Show()


            ' Enables Timer2 and puts "1" in valide; both are left for other code of this form to
            ' act on.
            Timer2.Enabled = True : valide.Text = "1"

            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Row one
            ' always pairs the anchor's number with the number on this piece's touching side.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":" the value that compares greater is put first. Example: chiffre2d
                ' = 5 and chiffre1g = 8 makes 5 > 8 false, so chiffre1 shows 8 and chiffre2 shows
                ' 5.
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
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. For "x" this picks the operand order at random, each order about half the
                ' time.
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
            'mise en page du résultat du chiffre 3 et 5
            If trd1 = 1 Then

                ' Row two uses the right neighbour's number chiffre3g against chiffre1d, with the
                ' same sign and ordering rules as row one.
                If operation = 1 Then

                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre3g = 2 and chiffre1d = 7 fails the test, so chiffre3 shows 7
                    ' and chiffre4 shows 2.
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

            'mise en page du résultat du chiffre 6

            If trh1 = 1 Then

                ' Row three uses the lower neighbour's number chiffre4h against chiffre1b.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' When a row has no neighbour, its operands and result show "/" and the result box is
            ' disabled, so only filled rows can be answered.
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
            ' The total is only meaningful with at least two rows, so it is blanked and disabled
            ' when rows two and three are both empty.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, nombrechiffre followed by " x" is written into m1 and m2
            ' of row one. It goes into the row two and row three fields only for rows that were
            ' filled.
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
        '########################################################################
        '############   triangle 3 suite
        '#####################################################################################
        If trg1 = 0 Then
            ' Second pass, used only if the first pass found no anchor: here the anchor lies to
            ' the right of the drop, so the piece's right side touches the anchor's left side (key
            ' suffix g, codes 2 or 4).
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" : couleur_triangle()
                                ' The target spot is the anchor Left - 30 at the same Top, with 10
                                ' pixels of tolerance. Example: anchor at Top 100, Left 200 and a
                                ' drop at Top 95, Left 178 give differences -5 and 8, so the piece
                                ' snaps to Top 100, Left 170.
                                If triangle28_3.Top - ctrl.Top <= 10 And triangle28_3.Top - ctrl.Top >= -10 And triangle28_3.Left - (ctrl.Left - 30) <= 10 And triangle28_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" : chiffrage()
                                        chiffre2g = chiffreg
                                        triangle28_3.Top = ctrl.Top : triangle28_3.Left = ctrl.Left - 30 : triangle28_3.Enabled = False
                                        ' gauche is set to 1 only in this pass and is not reset at
                                        ' the start of the handler.
                                        trg2 = 1 : gauche = 1
                                    Else
                                        triangle28_3.Top = triangle28_2.Top : triangle28_3.Left = triangle28_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a placed piece exactly 30 pixels to the left at the same Top. Its right
            ' side (suffix d) must carry code 1 or 4, and its number becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" : couleur_triangle()
                                    ' Exact equality relies on the snap at the anchor step having
                                    ' set whole offsets.
                                    If triangle28_3.Left - 30 = ctrl2.Left And triangle28_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" : chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle28_3.Top = triangle28_2.Top : triangle28_3.Left = triangle28_2.Left : triangle28_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '##############################

            If trg2 = 1 Then
                ' Same lower-neighbour test as in the first pass: 53 pixels down, same Left, and a
                ' top-side code of 3 or 4.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" : couleur_triangle()
                                    If triangle28_3.Top + 53 = ctrl3.Top And triangle28_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h" : chiffrage()
                                            ' A match stores chiffre4h and sets trh2 together.
                                            chiffre4h = chiffreh : trh2 = 1
                                        Else
                                            triangle28_3.Top = triangle28_2.Top : triangle28_3.Left = triangle28_2.Left : triangle28_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '###############################

            For h = 1 To 61
                ' Same occupied-spot check as after the first pass. It runs even if this pass did
                ' not snap, and returns the piece on an exact overlap with another placed
                ' odd-suffix triangle.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_3.Top = ctrl4.Top And triangle28_3.Left = ctrl4.Left And ctrl4.Name <> "triangle28_3" Then
                                    triangle28_3.Enabled = True : triangle28_3.Top = triangle28_2.Top : triangle28_3.Left = triangle28_2.Left : triangle28_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Builds the exercise form for pass two. Row one pairs the anchor's chiffre2g with
            ' chiffre1d, row two pairs chiffre3d with chiffre1g, and row three pairs chiffre4h
            ' with chiffre1b.
            If trg2 = 1 Then
                Dim calcul As New calculseul : calcul.Show()
                Timer2.Enabled = True : valide.Text = "1"

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 9 and chiffre1d = 7 puts 9 first, so "-" and ":" keep
                    ' the greater operand on the left.
                    If chiffre2g > chiffre1d Then

                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Gives the same random 1-or-2 choice of operand order for "x" as in pass one.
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
                'mise en page du résultat du chiffre 3 et 5
                If trd2 = 1 Then

                    ' Row two pairs the left neighbour's chiffre3d with this piece's left-side
                    ' number chiffre1g.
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

                'mise en page du résultat du chiffre 6

                If trh2 = 1 Then

                    ' Row three is filled only when trh2 was set by the lower-neighbour check.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Rows without a neighbour show "/" and have their result box disabled, as in pass
                ' one.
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
                ' Writes nombrechiffre followed by " x" into the row one fields, and into the row
                ' two and row three fields only for filled rows.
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
        '####################################################################################
        '############   triangle 3 suite
        '#####################################################################################

        If trg1 = 0 And trg2 = 0 Then
            ' Third pass, used only when neither side placement found an anchor: the piece is
            ' tested as sitting above an anchor. The anchor's top side (suffix h, codes 3 or 4)
            ' touches this piece's bottom.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h" : couleur_triangle()
                                ' The target Top is the anchor Top - 53. Example: anchor at Top
                                ' 200, Left 150 and a drop at Top 152, Left 155 give 152 - 200 +
                                ' 53 = 5 and 5, both within 10, so the piece snaps to Top 147,
                                ' Left 150.
                                If triangle28_3.Top - ctrl.Top + 53 <= 10 And triangle28_3.Top - ctrl.Top + 53 >= -10 And triangle28_3.Left - ctrl.Left <= 10 And triangle28_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h" : chiffrage() : chiffre2h = chiffreh
                                        ' The piece snaps exactly 53 pixels above the anchor and
                                        ' is disabled to mark it placed.
                                        triangle28_3.Top = ctrl.Top - 53 : triangle28_3.Left = ctrl.Left : triangle28_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle28_3.Top = triangle28_2.Top : triangle28_3.Left = triangle28_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a placed piece exactly 30 pixels to the left. Its right side needs code 1
            ' or 4, and its number becomes chiffre3d for row two.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" : couleur_triangle()
                                    ' Exact equality relies on the snap at the anchor step having
                                    ' set whole offsets.
                                    If triangle28_3.Left - 30 = ctrl2.Left And triangle28_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" : chiffrage()
                                            chiffre3d = chiffred : trd3 = 1
                                        Else

                                            triangle28_3.Top = triangle28_2.Top : triangle28_3.Left = triangle28_2.Left : triangle28_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Looks for a placed piece exactly 30 pixels to the right at the same Top; its left
            ' side needs code 2 or 4. A mismatch undoes the placement, as in the left-neighbour
            ' check.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" : couleur_triangle()
                                    ' Exact equality again: only a piece exactly 30 pixels to the
                                    ' right at the same Top is considered.
                                    If triangle28_3.Left + 30 = ctrl3.Left And triangle28_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g" : chiffrage()
                                            chiffre3g = chiffreg : trd3 = 1
                                        Else
                                            triangle28_3.Top = triangle28_2.Top : triangle28_3.Left = triangle28_2.Left : triangle28_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '##############################

            For h = 1 To 61
                ' Final occupied-spot check for the third pass: an exact overlap with another
                ' placed odd-suffix triangle sends the piece back.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_3.Top = ctrl4.Top And triangle28_3.Left = ctrl4.Left And ctrl4.Name <> "triangle28_3" Then
                                    triangle28_3.Enabled = True : triangle28_3.Top = triangle28_2.Top : triangle28_3.Left = triangle28_2.Left : triangle28_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Builds the exercise for a placement above an anchor. Row one pairs the anchor's
            ' chiffre2h with this piece's bottom number chiffre1b.
            If trg3 = 1 Then

                Dim calcul As New calculseul : calcul.Show()
                Timer2.Enabled = True : valide.Text = "1"

                ' Row one takes the same sign for each value of operation as the other passes.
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
                    mul = Int(2 * Rnd() + 1)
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
                'mise en page du résultat du chiffre 3 et 5

                If trd3 = 1 Then

                    ' Row two pairs chiffre3d with chiffre1g when trd3 is 1.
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

                'mise en page du résultat du chiffre 6

                If trh3 = 1 Then

                    ' Row three uses chiffre4h against chiffre1b when trh3 is 1, with the same
                    ' ordering rules.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Empty rows show "/" with their result box disabled, and the total is blanked
                ' below when both are empty.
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
                ' Writes nombrechiffre followed by " x" into the row one fields, and into the row
                ' two and row three fields only for filled rows.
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

        ' The counter rises by one per successful placement, whichever of the three passes made
        ' it. Its value is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor matched in any pass, so the piece returns to the position of triangle28_2 and
        ' stays enabled for another drag.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle28_3.Top = triangle28_2.Top
            triangle28_3.Left = triangle28_2.Left
        End If

    End Sub
End Class
