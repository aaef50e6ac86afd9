' Handles the mouse release of the draggable piece triangle39_2 on Panel1. A right release swaps
' it for triangle39_3; any other release tries to snap it beside a triangle already placed,
' meaning a disabled control. Three placements are tried in order: 30 units right of a neighbor,
' 30 units left of one, then 53 units below one. Each accepts the drop only when the couleur value
' that couleur_triangle leaves for the neighbor's side is in an allowed set, then probes the other
' sides of the snapped spot for more placed neighbors. Neighbor numbers come from chiffrage
' through chiffred, chiffreg and chiffreb and are paired with this piece's fixed numbers in a new
' calculseul window. A rejected or unmatched drop sends the piece back to triangle39_1's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every release over triangle39_2, and the outcome depends only on where the control
    ''' sits at that moment. Each early Exit Sub below skips both the calculseul window and the
    ''' counter update at the end.
    ''' </summary>
    Private Sub triangle39_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle39_2.MouseUpEvent
        ' The right-button branch returns, so the matching below does not run for a right-button
        ' release.
        If e.button = 2 Then
            ' Only visibility and z-order change on a right release; no position is restored and
            ' neither the flags nor the counter are touched.
            triangle39_2.Visible = False
            triangle39_3.Visible = True
            triangle39_3.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' The drag flag is cleared only for a left release; other button values fall through
            ' to the matching without changing it.
            _mouseDown = False
        End If

        ' These nine flags are not declared in this handler, so they must be cleared on every
        ' drop. Otherwise a match left from an earlier drop would gate the later sections and
        ' raise the counter again.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own numbers: in the window they are the partners of the numbers read from
        ' neighbors. For example, in the first section chiffre2d pairs with chiffre1g, chiffre3g
        ' with chiffre1d, and chiffre4b with chiffre1h.
        chiffre1g = 3
        chiffre1d = 9
        chiffre1h = 6

        '--------------------------------------------------------TRIANGLES GAUCHE-------------------------------------------------------------------

        For a = 1 To 61
            ' Scans the names triangle1_1 to triangle61_5 using odd second indices only (1, 3, 5).
            ' Even indices are checked further down as possible occupants of the landing spot.
            For b = 1 To 5 Step 2

                ' For example, a = 12 and b = 3 give "triangle12_3".
                triangle = "triangle" & a & "_" & b

                ' Linear search of Panel1 for each of the 183 names; a name that matches no
                ' control never enters the body.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed neighbors. A drop lower than
                        ' triangle1_1's height above socle1 finds no match here, so trg1 stays 0
                        ' and the right-hand attempt runs.
                        If ctrl.Enabled = False And triangle39_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight-character prefix "triangle", so
                            ' "triangle12_3" gives the key "coul12_3d". couleur_triangle is called
                            ' with that key in couleur1, and the next test reads couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Tolerance box of 10 units each way around the snap point: the
                            ' neighbor's Top, and its Left plus 30. Example: a neighbor at Left
                            ' 100, Top 200 and a drop at Left 137, Top 195 give 137 - 130 = 7 and
                            ' 195 - 200 = -5. Both are in range, so the piece snaps to Left 130,
                            ' Top 200.
                            If (((triangle39_2.Top - ctrl.Top) <= 10) And ((triangle39_2.Top - ctrl.Top) >= -10)) And (((triangle39_2.Left - (ctrl.Left + 30)) <= 10) And ((triangle39_2.Left - (ctrl.Left + 30)) >= -10)) Then
                                ' Only couleur 2 or 4 accepts the drop. Any other value ends the
                                ' whole handler, even if another candidate later in the scan would
                                ' have matched.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre carries the same key as couleur1; the number that
                                    ' chiffrage yields is taken from chiffred right after the
                                    ' call.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The exact snap matters: the later probes compare positions
                                    ' with strict equality, so an unsnapped position would never
                                    ' find the other neighbors.
                                    triangle39_2.Top = ctrl.Top
                                    triangle39_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is also how
                                    ' this handler recognizes every other placed triangle.
                                    triangle39_2.Enabled = False

                                    ' trg1 gates the two probes, the window below, and it also
                                    ' suppresses the right-hand and bottom attempts.
                                    trg1 = 1
                                Else
                                    ' The drop is rejected before the piece was disabled, so only
                                    ' its position is restored from triangle39_1.
                                    triangle39_2.Top = triangle39_1.Top
                                    triangle39_2.Left = triangle39_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the piece snapped, look for a placed triangle exactly 30 units to its right and
        ' read that neighbor's "g" key.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Strict equality is required here: a piece at Left 130 pairs only
                                ' with a control at Left 160 on the same Top.
                                If ((triangle39_2.Left + 30) = ctrl2.Left) And (triangle39_2.Top = ctrl2.Top) Then
                                    ' Accepted values for this side are couleur 3 or 4. Anything
                                    ' else undoes the snap, which is why Enabled is restored along
                                    ' with the position.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle39_2.Top = triangle39_1.Top
                                        triangle39_2.Left = triangle39_1.Left
                                        triangle39_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Upper probe: a placed triangle exactly 53 units above in the same column, read through
        ' its "b" key and accepted for couleur 1 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If ((triangle39_2.Top - 53) = ctrl3.Top) And (triangle39_2.Left = ctrl3.Left) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is also filled by the right-hand section and
                                        ' is never reset, so it holds a value from this drop only
                                        ' when trh1 or trh2 is set.
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        triangle39_2.Top = triangle39_1.Top
                                        triangle39_2.Left = triangle39_1.Left
                                        triangle39_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Occupancy check over the even-indexed names (2, 4, 6): any other placed triangle at
        ' exactly this position undoes the drop. It runs whether or not the snap succeeded. Once
        ' disabled, triangle39_2 matches its own position, hence the name exclusion.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If ((triangle39_2.Top = ctrl4.Top) And (triangle39_2.Left = ctrl4.Left)) And Not (ctrl4.Name = "triangle39_2") Then
                                ' Enabled is restored so the piece can be dragged again whichever
                                ' step disabled it.
                                triangle39_2.Enabled = True
                                triangle39_2.Top = triangle39_1.Top
                                triangle39_2.Left = triangle39_1.Left
                                triangle39_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Reached only after a snap in which every probe passed. Each such drop opens a fresh
        ' calculseul window rather than reusing an existing one.
        If trg1 = 1 Then

            Dim ses1 As calculseul
            ses1 = New calculseul
            ses1.Show()
            Timer2.Enabled = True

            ' The integer 1 is converted implicitly to the text "1".
            valide.Text = 1

            ' operation picks the sign of each row: 1 gives +, 2 gives -, 3 gives x, and 4 gives
            ' :. Any other value leaves the row's labels as the new form created them.
            If operation = 1 Then
                ses1.chiffre1.Text = chiffre2d
                ses1.chiffre2.Text = chiffre1g
                ses1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division the larger number goes first. For example,
                ' chiffre2d = 2 and chiffre1g = 3 show 3 - 2. Equal values take the Else branch,
                ' which looks the same.
                If chiffre2d > chiffre1g Then
                    ses1.chiffre1.Text = chiffre2d
                    ses1.chiffre2.Text = chiffre1g
                Else
                    ses1.chiffre1.Text = chiffre1g
                    ses1.chiffre2.Text = chiffre2d
                End If
                ses1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with even odds, which decides which operand comes first. Randomize reseeds
                ' from the system timer on every call.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    ses1.chiffre1.Text = chiffre2d
                    ses1.chiffre2.Text = chiffre1g
                Else
                    ses1.chiffre1.Text = chiffre1g
                    ses1.chiffre2.Text = chiffre2d
                End If
                ses1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    ses1.chiffre1.Text = chiffre2d
                    ses1.chiffre2.Text = chiffre1g
                Else
                    ses1.chiffre1.Text = chiffre1g
                    ses1.chiffre2.Text = chiffre2d
                End If
                ses1.signe1.Text = ":"
            End If

            ' The second row is filled only when the right-side probe succeeded. It pairs
            ' chiffre3g with chiffre1d under the same sign and ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    ses1.chiffre3.Text = chiffre3g
                    ses1.chiffre4.Text = chiffre1d
                    ses1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        ses1.chiffre3.Text = chiffre3g
                        ses1.chiffre4.Text = chiffre1d
                    Else
                        ses1.chiffre3.Text = chiffre1d
                        ses1.chiffre4.Text = chiffre3g
                    End If
                    ses1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        ses1.chiffre3.Text = chiffre3g
                        ses1.chiffre4.Text = chiffre1d
                    Else
                        ses1.chiffre3.Text = chiffre1d
                        ses1.chiffre4.Text = chiffre3g
                    End If
                    ses1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        ses1.chiffre3.Text = chiffre3g
                        ses1.chiffre4.Text = chiffre1d
                    Else
                        ses1.chiffre3.Text = chiffre1d
                        ses1.chiffre4.Text = chiffre3g
                    End If
                    ses1.signe2.Text = ":"
                End If
            End If

            ' The third row, for the neighbor above, pairs chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    ses1.chiffre5.Text = chiffre4b
                    ses1.chiffre6.Text = chiffre1h
                    ses1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        ses1.chiffre5.Text = chiffre4b
                        ses1.chiffre6.Text = chiffre1h
                    Else
                        ses1.chiffre5.Text = chiffre1h
                        ses1.chiffre6.Text = chiffre4b
                    End If
                    ses1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        ses1.chiffre5.Text = chiffre4b
                        ses1.chiffre6.Text = chiffre1h
                    Else
                        ses1.chiffre5.Text = chiffre1h
                        ses1.chiffre6.Text = chiffre4b
                    End If
                    ses1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        ses1.chiffre5.Text = chiffre4b
                        ses1.chiffre6.Text = chiffre1h
                    Else
                        ses1.chiffre5.Text = chiffre1h
                        ses1.chiffre6.Text = chiffre4b
                    End If
                    ses1.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbor shows "/" and has its result box disabled, so the window asks
            ' only for the operations that exist.
            If trd1 = 0 Then
                ses1.chiffre3.Text = "/"
                ses1.chiffre4.Text = "/"
                ses1.resultat2.Text = "/"
                ses1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                ses1.chiffre5.Text = "/"
                ses1.chiffre6.Text = "/"
                ses1.resultat3.Text = "/"
                ses1.resultat3.Enabled = False
            End If

            ' The total is disabled only when neither extra row exists, that is, when the window
            ' holds a single operation.
            If trd1 = 0 And trh1 = 0 Then
                ses1.total.Text = "/"
                ses1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, both operand labels of each active row get the
            ' nombrechiffre & " x" prefix; rows showing "/" get none.
            If chiffremultiple = 1 Then
                ses1.m1.Text = nombrechiffre & " x"
                ses1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    ses1.m3.Text = nombrechiffre & " x"
                    ses1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    ses1.m5.Text = nombrechiffre & " x"
                    ses1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        '--------------------------------------------------------TRIANGLES DROITE-------------------------------------------------------------------
        If trg1 = 0 Then
            ' Right-hand attempt, run only if the first snap failed. The piece snaps 30 units to
            ' the left of a placed neighbor, read through the neighbor's "g" key and accepted for
            ' couleur 3 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle39_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Same 10-unit box, centered 30 units left of the neighbor.
                                ' Example: a neighbor at Left 100 and a drop at Left 75 give 75 -
                                ' 70 = 5, which is in range, so the piece snaps to Left 70.
                                If (((triangle39_2.Top - ctrl.Top) <= 10) And ((triangle39_2.Top - ctrl.Top) >= -10)) And (((triangle39_2.Left - (ctrl.Left - 30)) <= 10) And ((triangle39_2.Left - (ctrl.Left - 30)) >= -10)) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle39_2.Top = ctrl.Top
                                        triangle39_2.Left = ctrl.Left - 30
                                        triangle39_2.Enabled = False

                                        trg2 = 1

                                        ' gauche is set only on this branch and is not cleared at
                                        ' the start of the handler.
                                        gauche = 1

                                    Else
                                        triangle39_2.Top = triangle39_1.Top
                                        triangle39_2.Left = triangle39_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' From the new spot, look for a placed triangle exactly 30 units to the left through
            ' its "d" key (couleur 2 or 4); its number pairs with chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If ((triangle39_2.Left - 30) = ctrl2.Left) And (triangle39_2.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle39_2.Top = triangle39_1.Top
                                            triangle39_2.Left = triangle39_1.Left
                                            triangle39_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Upper probe with the same 53-unit offset and the same chiffre4b field as the first
            ' section.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If ((triangle39_2.Top - 53) = ctrl3.Top) And (triangle39_2.Left = ctrl3.Left) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle39_2.Top = triangle39_1.Top
                                            triangle39_2.Left = triangle39_1.Left
                                            triangle39_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Occupancy check as before. It runs even when trg2 stayed 0, and then it compares
            ' only the unsnapped drop position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If ((triangle39_2.Top = ctrl4.Top) And (triangle39_2.Left = ctrl4.Left)) And Not (ctrl4.Name = "triangle39_2") Then
                                    triangle39_2.Enabled = True
                                    triangle39_2.Top = triangle39_1.Top
                                    triangle39_2.Left = triangle39_1.Left
                                    triangle39_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Built like the first window, but the first row pairs chiffre2g with chiffre1d and
            ' the second row pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim ses2 As calculseul
                ses2 = New calculseul
                ses2.Show()
                Timer2.Enabled = True

                valide.Text = 1

                If operation = 1 Then
                    ses2.chiffre1.Text = chiffre2g
                    ses2.chiffre2.Text = chiffre1d
                    ses2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        ses2.chiffre1.Text = chiffre2g
                        ses2.chiffre2.Text = chiffre1d
                    Else
                        ses2.chiffre1.Text = chiffre1d
                        ses2.chiffre2.Text = chiffre2g
                    End If
                    ses2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        ses2.chiffre1.Text = chiffre2g
                        ses2.chiffre2.Text = chiffre1d
                    Else
                        ses2.chiffre1.Text = chiffre1d
                        ses2.chiffre2.Text = chiffre2g
                    End If
                    ses2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        ses2.chiffre1.Text = chiffre2g
                        ses2.chiffre2.Text = chiffre1d
                    Else
                        ses2.chiffre1.Text = chiffre1d
                        ses2.chiffre2.Text = chiffre2g
                    End If
                    ses2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        ses2.chiffre3.Text = chiffre3d
                        ses2.chiffre4.Text = chiffre1g
                        ses2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            ses2.chiffre3.Text = chiffre3d
                            ses2.chiffre4.Text = chiffre1g
                        Else
                            ses2.chiffre3.Text = chiffre1g
                            ses2.chiffre4.Text = chiffre3d
                        End If
                        ses2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            ses2.chiffre3.Text = chiffre3d
                            ses2.chiffre4.Text = chiffre1g
                        Else
                            ses2.chiffre3.Text = chiffre1g
                            ses2.chiffre4.Text = chiffre3d
                        End If
                        ses2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            ses2.chiffre3.Text = chiffre3d
                            ses2.chiffre4.Text = chiffre1g
                        Else
                            ses2.chiffre3.Text = chiffre1g
                            ses2.chiffre4.Text = chiffre3d
                        End If
                        ses2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        ses2.chiffre5.Text = chiffre4b
                        ses2.chiffre6.Text = chiffre1h
                        ses2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            ses2.chiffre5.Text = chiffre4b
                            ses2.chiffre6.Text = chiffre1h
                        Else
                            ses2.chiffre5.Text = chiffre1h
                            ses2.chiffre6.Text = chiffre4b
                        End If
                        ses2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            ses2.chiffre5.Text = chiffre4b
                            ses2.chiffre6.Text = chiffre1h
                        Else
                            ses2.chiffre5.Text = chiffre1h
                            ses2.chiffre6.Text = chiffre4b
                        End If
                        ses2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            ses2.chiffre5.Text = chiffre4b
                            ses2.chiffre6.Text = chiffre1h
                        Else
                            ses2.chiffre5.Text = chiffre1h
                            ses2.chiffre6.Text = chiffre4b
                        End If
                        ses2.signe3.Text = ":"
                    End If
                End If

                If trd2 = 0 Then
                    ses2.chiffre3.Text = "/"
                    ses2.chiffre4.Text = "/"
                    ses2.resultat2.Text = "/"
                    ses2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    ses2.chiffre5.Text = "/"
                    ses2.chiffre6.Text = "/"
                    ses2.resultat3.Text = "/"
                    ses2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    ses2.total.Text = "/"
                    ses2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    ses2.m1.Text = nombrechiffre & " x"
                    ses2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        ses2.m3.Text = nombrechiffre & " x"
                        ses2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        ses2.m5.Text = nombrechiffre & " x"
                        ses2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '--------------------------------------------------------TRIANGLES DU BAS-----------------------------------------------------------------------------
        If trg1 = 0 And trg2 = 0 Then
            ' Bottom attempt, tried only after both side attempts failed. The piece snaps 53 units
            ' below a placed neighbor, read through its "b" key and accepted for couleur 1 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle39_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Subtracting 53 centers the box on the spot under the neighbor.
                                ' Example: a neighbor at Top 200 and a drop at Top 260 give 260 -
                                ' 200 - 53 = 7, which is within 10, so the piece snaps to Top 253
                                ' at the neighbor's Left.
                                If (((triangle39_2.Top - ctrl.Top - 53) <= 10) And ((triangle39_2.Top - ctrl.Top - 53) >= -10)) And (((triangle39_2.Left - ctrl.Left) <= 10) And ((triangle39_2.Left - ctrl.Left) >= -10)) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        triangle39_2.Top = ctrl.Top + 53
                                        triangle39_2.Left = ctrl.Left
                                        triangle39_2.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle39_2.Top = triangle39_1.Top
                                        triangle39_2.Left = triangle39_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Look for a placed triangle exactly 30 units left, via its "d" key; its number pairs
            ' with chiffre1g in the second row.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If ((triangle39_2.Left - 30) = ctrl2.Left) And (triangle39_2.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle39_2.Top = triangle39_1.Top
                                            triangle39_2.Left = triangle39_1.Left
                                            triangle39_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Look for a placed triangle exactly 30 units right, via its "g" key. Its number goes
            ' to chiffre4g and pairs with chiffre1d in the third row. This section makes no upward
            ' probe, since the snapping neighbor is the one above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If ((triangle39_2.Left + 30) = ctrl3.Left) And (triangle39_2.Top = ctrl3.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            triangle39_2.Top = triangle39_1.Top
                                            triangle39_2.Left = triangle39_1.Left
                                            triangle39_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If ((triangle39_2.Top = ctrl4.Top) And (triangle39_2.Left = ctrl4.Left)) And Not (ctrl4.Name = "triangle39_2") Then
                                    triangle39_2.Enabled = True
                                    triangle39_2.Top = triangle39_1.Top
                                    triangle39_2.Left = triangle39_1.Left
                                    triangle39_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window rows: first chiffre2b with chiffre1h, second chiffre3d with chiffre1g, third
            ' chiffre4g with chiffre1d, all under the same sign and ordering rules.
            If trg3 = 1 Then
                Dim ses4 As calculseul
                ses4 = New calculseul
                ses4.Show()
                Timer2.Enabled = True

                valide.Text = 1

                If operation = 1 Then
                    ses4.chiffre1.Text = chiffre2b
                    ses4.chiffre2.Text = chiffre1h
                    ses4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        ses4.chiffre1.Text = chiffre2b
                        ses4.chiffre2.Text = chiffre1h
                    Else
                        ses4.chiffre1.Text = chiffre1h
                        ses4.chiffre2.Text = chiffre2b
                    End If
                    ses4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        ses4.chiffre1.Text = chiffre2b
                        ses4.chiffre2.Text = chiffre1h
                    Else
                        ses4.chiffre1.Text = chiffre1h
                        ses4.chiffre2.Text = chiffre2b
                    End If
                    ses4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        ses4.chiffre1.Text = chiffre2b
                        ses4.chiffre2.Text = chiffre1h
                    Else
                        ses4.chiffre1.Text = chiffre1h
                        ses4.chiffre2.Text = chiffre2b
                    End If
                    ses4.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        ses4.chiffre3.Text = chiffre3d
                        ses4.chiffre4.Text = chiffre1g
                        ses4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            ses4.chiffre3.Text = chiffre3d
                            ses4.chiffre4.Text = chiffre1g
                        Else
                            ses4.chiffre3.Text = chiffre1g
                            ses4.chiffre4.Text = chiffre3d
                        End If
                        ses4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            ses4.chiffre3.Text = chiffre3d
                            ses4.chiffre4.Text = chiffre1g
                        Else
                            ses4.chiffre3.Text = chiffre1g
                            ses4.chiffre4.Text = chiffre3d
                        End If
                        ses4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            ses4.chiffre3.Text = chiffre3d
                            ses4.chiffre4.Text = chiffre1g
                        Else
                            ses4.chiffre3.Text = chiffre1g
                            ses4.chiffre4.Text = chiffre3d
                        End If
                        ses4.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        ses4.chiffre5.Text = chiffre4g
                        ses4.chiffre6.Text = chiffre1d
                        ses4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            ses4.chiffre5.Text = chiffre4g
                            ses4.chiffre6.Text = chiffre1d
                        Else
                            ses4.chiffre5.Text = chiffre1d
                            ses4.chiffre6.Text = chiffre4g
                        End If
                        ses4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            ses4.chiffre5.Text = chiffre4g
                            ses4.chiffre6.Text = chiffre1d
                        Else
                            ses4.chiffre5.Text = chiffre1d
                            ses4.chiffre6.Text = chiffre4g
                        End If
                        ses4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            ses4.chiffre5.Text = chiffre4g
                            ses4.chiffre6.Text = chiffre1d
                        Else
                            ses4.chiffre5.Text = chiffre1d
                            ses4.chiffre6.Text = chiffre4g
                        End If
                        ses4.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then
                    ses4.chiffre3.Text = "/"
                    ses4.chiffre4.Text = "/"
                    ses4.resultat2.Text = "/"
                    ses4.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    ses4.chiffre5.Text = "/"
                    ses4.chiffre6.Text = "/"
                    ses4.resultat3.Text = "/"
                    ses4.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    ses4.total.Text = "/"
                    ses4.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    ses4.m1.Text = nombrechiffre & " x"
                    ses4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        ses4.m3.Text = nombrechiffre & " x"
                        ses4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        ses4.m5.Text = nombrechiffre & " x"
                        ses4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' No snap in any section, so the piece returns to triangle39_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle39_2.Top = triangle39_1.Top
            triangle39_2.Left = triangle39_1.Left
        End If
        ' At most one of trg1, trg2 and trg3 can be set, because each later section requires the
        ' earlier flags to be 0. The counter therefore rises by exactly one per placed drop.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub ' FIN TRIANGLE39_2_MOUSEUP
End Class
