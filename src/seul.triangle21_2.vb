' Handles dropping the draggable triangle piece triangle21_2 on the board in Panel1 and, when it
' is accepted, opens a calculseul window with the sums to solve. The piece is tried against
' already-placed triangles in three ways, in a fixed order: docked 30 px to the right of one, 30
' px to the left of one, or 53 px below one. The first way that finds an anchor stops the later
' ones. Each match is accepted only if the "coul…" code that couleur_triangle resolves allows that
' edge, and its number is read through chiffrage. Any wrong colour or overlap sends the piece back
' to triangle21_1's position. Results pass through shared form fields: the tr* flags, the chiffre*
' values, operation, chiffremultiple, nombrechiffre and compteurtriangle.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs when a mouse button is released over the piece. Every accepting path snaps it to exact
    ''' coordinates, disables it, fills a new calculseul window and adds one to the counter. Every
    ''' rejecting path moves it back to triangle21_1 and leaves through Exit Sub or the final reset,
    ''' so the counter is not touched.
    ''' </summary>
    Private Sub triangle21_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle21_2.MouseUpEvent
        ' Right-button release swaps this piece for triangle21_3, which is shown and raised above
        ' other controls. It leaves before the flags are reset or any placement is tried.
        If e.button = 2 Then
            triangle21_2.Visible = False
            triangle21_3.Visible = True
            triangle21_3.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. Any button other than 2 still goes through
        ' the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The tr* flags are form fields, so they keep their values between calls and must be
        ' cleared first. trg1, trg2 and trg3 mark which of the three docking cases found an
        ' anchor. trd and trh mark the optional second and third neighbours of each case. The
        ' final counter test reads the trg flags, so stale values would count a drop twice.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the three numbers carried by this piece on its g, d and h sides. Each is
        ' paired with the matching number read from a neighbouring placed triangle.
        chiffre1g = 2
        chiffre1d = 7
        chiffre1h = 5


        'trouver de quel nombre il s'agit à droite


        For a = 1 To 61

            ' Odd suffixes 1, 3 and 5 with a from 1 to 61 give 183 candidate names. Each name is
            ' looked up by scanning every control in Panel1, and names with no matching control
            ' are simply skipped.
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a triangle already placed on the board.
                        ' Docking is tried only while the piece's Top is above socle1.Top minus
                        ' triangle1_1's height. Lower drops find nothing here and end in the reset
                        ' at the bottom of the method.
                        If ctrl.Enabled = False And triangle21_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8-letter "triangle" prefix. For
                            ' example, "triangle5_3" gives "5_3", so couleur1 becomes "coul5_3d",
                            ' the code for that triangle's d edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read after this call as the colour for couleur1. The call
                            ' runs for every placed candidate, even ones that are then too far
                            ' away.
                            couleur_triangle()
                            ' The drop is accepted within ±10 px of the spot 30 px right of the
                            ' candidate. Example: candidate at Left 100, Top 200 and piece at 135,
                            ' 195 gives 135−130 = 5 and 195−200 = −5, so it matches.
                            If triangle21_2.Top - ctrl.Top <= 10 And triangle21_2.Top - ctrl.Top >= -10 And triangle21_2.Left - (ctrl.Left + 30) <= 10 And triangle21_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d edge accepts colour 1 or 4. Any other colour on a nearby
                                ' triangle rejects the whole drop.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the key in chiffre; its d result, chiffred,
                                    ' is then stored as the left operand of the first row.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The piece snaps to the exact offset, so the neighbour tests
                                    ' that follow can use strict equality. The scan does not stop
                                    ' here, and later candidates are compared against the snapped
                                    ' position.
                                    triangle21_2.Top = ctrl.Top
                                    triangle21_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same state the
                                    ' scans in this method look for in other controls.
                                    triangle21_2.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A nearby triangle with the wrong colour sends the piece home
                                    ' and skips the other two docking cases. Enabled is untouched
                                    ' because the piece has not been disabled yet on this path.
                                    triangle21_2.Top = triangle21_1.Top
                                    triangle21_2.Left = triangle21_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The second neighbour must sit exactly 30 px to the right of the snapped piece at the
        ' same Top. Its g edge is checked against the piece's d number.
        If trg1 = 1 Then
            'triangle verticaux à gauche du triangle à déplacer
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact comparison works only because the piece was snapped above.
                                ' An unsnapped drop could never match here.
                                If triangle21_2.Left + 30 = ctrl2.Left And triangle21_2.Top = ctrl2.Top Then
                                    ' A g edge accepts colour 1 or 4 is not enough here; only
                                    ' colour 3 or 4 is allowed. A wrong colour undoes the
                                    ' placement already made.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' The piece was disabled when it snapped, so it must be
                                        ' re-enabled on rejection to stay draggable.
                                        triangle21_2.Top = triangle21_1.Top
                                        triangle21_2.Left = triangle21_1.Left
                                        triangle21_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' A triangle exactly 53 px above the snapped piece, in the same column, forms the third
        ' pairing through its b edge.
        If trg1 = 1 Then
            'triangle horizontaux en haut du triangle à deplacer
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle21_2.Top - 53 = ctrl3.Top And triangle21_2.Left = ctrl3.Left Then
                                    ' A b edge accepts colour 2 or 4. The result chiffreb goes to
                                    ' chiffre4b for the third row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle21_2.Top = triangle21_1.Top
                                        triangle21_2.Left = triangle21_1.Left
                                        triangle21_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Even suffixes 2, 4 and 6 name the other movable pieces. This check runs whether or not
        ' an anchor was found.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The piece is excluded by its own name. Another placed piece at
                            ' exactly the same Top and Left means the spot is taken.
                            If triangle21_2.Top = ctrl4.Top And triangle21_2.Left = ctrl4.Left And ctrl4.Name <> "triangle21_2" Then
                                ' On overlap the piece is re-enabled and sent home. Exit Sub here
                                ' also skips the calculation window and the counter, even when
                                ' trg1 is already 1.
                                triangle21_2.Enabled = True
                                triangle21_2.Top = triangle21_1.Top
                                triangle21_2.Left = triangle21_1.Left
                                triangle21_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' Runs only for an accepted first-case drop. chiffre1, chiffre2 and signe1 always get a
        ' pair; rows 2 and 3 are filled only when their flags are set.
        If trg1 = 1 Then
            ' The local variable shadows the class name. A new, separate window is created and
            ' shown for each accepted drop, and it is filled after Show.
            Dim calculseul As New calculseul
            calculseul.Show()

            ' valide is set to "1" and Timer2 is started on every accepted drop, in all three
            ' cases alike.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            ' Any other value leaves the row's operands and sign unset.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first. Example: chiffre2d = 3 and chiffre1g =
                ' 2 give "3 - 2". Equal values take the Else branch, which shows the same number
                ' twice.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd is in [0,1), so 2*Rnd()+1 lies in [1,3) and Int gives 1 or 2. That decides
                ' which operand is written first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the pair the same way as subtraction, larger first. Exact
                ' divisibility is not checked here.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If
            ' Row 2 pairs the right-hand neighbour's g number, chiffre3g, with this piece's d
            ' number, chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's b number, chiffre4b, with this piece's h number,
            ' chiffre1h.
            If trh1 = 1 Then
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
            ' A missing neighbour turns its row into "/" placeholders. Its result box is disabled
            ' so it cannot be filled in.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, leaving a single
            ' calculation.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every active operand gets the prefix nombrechiffre & "
            ' x". For example, nombrechiffre 3 shows "3 x" before each number. Rows marked "/" get
            ' no prefix.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The second case runs only if the first found no anchor. The piece is now tried against
        ' the g edge of a placed triangle on its right.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle21_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is 30 px left of the candidate, within ±10 px.
                                ' Example: candidate Left 100 and piece Left 65 give 65−70 = −5,
                                ' which is accepted.
                                If triangle21_2.Top - ctrl.Top <= 10 And triangle21_2.Top - ctrl.Top >= -10 And triangle21_2.Left - (ctrl.Left - 30) <= 10 And triangle21_2.Left - (ctrl.Left - 30) >= -10 Then

                                    ' A g edge accepts colour 3 or 4. The number chiffreg becomes
                                    ' chiffre2g and is paired with this piece's d number.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle21_2.Top = ctrl.Top
                                        ' The piece snaps so that its Left is exactly 30 px less
                                        ' than the anchor's. gauche is set only in this case.
                                        triangle21_2.Left = ctrl.Left - 30
                                        triangle21_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle21_2.Top = triangle21_1.Top
                                        triangle21_2.Left = triangle21_1.Left
                                        ' As in the first case, a nearby wrong-coloured anchor
                                        ' ends the method without trying the third case.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second neighbour is now exactly 30 px to the left of the piece. Its d edge,
            ' colour 1 or 4, is paired with chiffre1g.
            If trg2 = 1 Then
                'triangle verticaux à droite du triangle à déplacer
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle21_2.Left - 30 = ctrl2.Left And triangle21_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1


                                        Else
                                            ' The rejection re-enables the piece because the snap
                                            ' above disabled it.
                                            triangle21_2.Top = triangle21_1.Top
                                            triangle21_2.Left = triangle21_1.Left
                                            triangle21_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The upper neighbour test is the same as in the first case. It fills chiffre4b and
            ' trh2 instead.
            If trg2 = 1 Then
                'triangle horizontaux en haut du triangle à deplacer
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle21_2.Top - 53 = ctrl3.Top And triangle21_2.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1


                                        Else
                                            triangle21_2.Top = triangle21_1.Top
                                            triangle21_2.Left = triangle21_1.Left
                                            triangle21_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap test is repeated for this case. It can undo a successful snap before the
            ' window opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_2.Top = ctrl4.Top And triangle21_2.Left = ctrl4.Left And ctrl4.Name <> "triangle21_2" Then
                                    triangle21_2.Enabled = True
                                    triangle21_2.Top = triangle21_1.Top
                                    triangle21_2.Left = triangle21_1.Left
                                    triangle21_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' The window is built as in the first case, but row 1 pairs the anchor's g number,
            ' chiffre2g, with this piece's d number.
            If trg2 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()

                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first: with chiffre2g = 1 and chiffre1d = 7, the Else branch writes
                    ' "7 - 1".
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
                ' Row 2 pairs the left neighbour's d number, chiffre3d, with this piece's g
                ' number, chiffre1g.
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
                ' Row 3 is identical to the first case because the upper neighbour is found the
                ' same way.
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
                ' Placeholders and disabled results for missing rows follow the same rules as the
                ' first case, using the trd2 and trh2 flags.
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
                ' The multiple prefixes are applied only to rows that are actually present, as
                ' decided by trd2 and trh2.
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
        ' The third case runs only when neither side docking found an anchor. The piece is tried
        ' directly below a placed triangle, against its b edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height limit against socle1 applies here. It is tested per
                            ' candidate before the colour lookup.
                            If ctrl.Enabled = False And triangle21_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The offset is 53 px down in the same column, each within ±10 px.
                                ' Example: candidate at 100, 200 and piece at 104, 258 give
                                ' 258−200−53 = 5 and 4, so the piece snaps to 100, 253.
                                If triangle21_2.Top - ctrl.Top - 53 <= 10 And triangle21_2.Top - ctrl.Top - 53 >= -10 And (triangle21_2.Left - ctrl.Left <= 10 And triangle21_2.Left - ctrl.Left >= -10) Then

                                    ' A b edge accepts colour 2 or 4. Its number becomes chiffre2b
                                    ' and is paired with this piece's h number.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        triangle21_2.Top = ctrl.Top + 53
                                        triangle21_2.Left = ctrl.Left
                                        triangle21_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle21_2.Top = triangle21_1.Top
                                        triangle21_2.Left = triangle21_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 2 of this case uses a placed triangle exactly 30 px to the left, with its d edge
            ' checked for colour 1 or 4.
            If trg3 = 1 Then
                'triangle verticaux à droite du triangle à déplacer
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle21_2.Left - 30 = ctrl2.Left And triangle21_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1


                                        Else
                                            triangle21_2.Top = triangle21_1.Top
                                            triangle21_2.Left = triangle21_1.Left
                                            triangle21_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Row 3 of this case is the triangle exactly 30 px to the right, not one above. Its g
            ' edge is read, and trh3 records it.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle21_2.Left + 30 = ctrl3.Left And triangle21_2.Top = ctrl3.Top Then

                                        ' A g edge accepts colour 3 or 4. The value goes to
                                        ' chiffre4g rather than chiffre4b, because this row pairs
                                        ' with chiffre1d.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1


                                        Else
                                            triangle21_2.Top = triangle21_1.Top
                                            triangle21_2.Left = triangle21_1.Left
                                            triangle21_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap test runs once more, after all of this case's neighbour checks.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_2.Top = ctrl4.Top And triangle21_2.Left = ctrl4.Left And ctrl4.Name <> "triangle21_2" Then
                                    triangle21_2.Enabled = True
                                    triangle21_2.Top = triangle21_1.Top
                                    triangle21_2.Left = triangle21_1.Left
                                    triangle21_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' The window is built as before. Row 1 pairs chiffre2b with chiffre1h, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()

                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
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
                ' This row uses chiffre4g and chiffre1d, unlike the other two cases, which use
                ' chiffre4b and chiffre1h here.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are marked with "/" as in the other cases, driven by trd3 and trh3.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                ' The prefix rules match the other cases and are keyed on this case's flags.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No anchor in any case means the drop was outside every snapping zone or below the socle
        ' limit. The piece, still enabled, returns to triangle21_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle21_2.Top = triangle21_1.Top
            triangle21_2.Left = triangle21_1.Left
        End If
        ' Exactly one trg flag can be set, so each accepted drop raises compteurtriangle by one.
        ' compteur shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
