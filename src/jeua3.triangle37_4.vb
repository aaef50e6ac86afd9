' Handles the release of one draggable triangle piece on the board panel: a right click swaps it
' for its alternate piece, and a left release tries to snap it beside a triangle already placed.
' Three placements are tried in turn: right of, left of, then below a placed triangle, each
' running only if no earlier one snapped. After a snap, placed triangles touching the piece's
' other edges are found, and their edge colours and numbers are read through the shared
' couleur_triangle and chiffrage helpers and form fields. A good drop opens a calculseul exercise
' and bumps the piece counter; a colour mismatch or overlap returns the piece to triangle37_1's
' spot.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The result is a side effect on the form: the piece ends either snapped and disabled or back
    ''' at triangle37_1's coordinates. Because attempts two and three are gated on the earlier flags
    ''' being 0, at most one calculseul form is opened per release.
    ''' </summary>
    Private Sub triangle37_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle37_4.MouseUpEvent
        ' Only one of these three is ever created on a given release, matching whichever placement
        ' attempt succeeded.
        Dim calcul1, calcul2, calcul3 As calculseul

        ' Button 2 is the right button. It swaps this piece for triangle37_5 and brings that one
        ' to the front. The rest of the handler does not run after the swap.
        If e.button = 2 Then
            triangle37_4.Visible = False
            triangle37_5.Visible = True
            triangle37_5.BringToFront()
            Exit Sub
        End If

        ' A right click has already left the handler, so it never reaches this line and _mouseDown
        ' is not cleared by it. Any button value other than 1 or 2 skips this line but still runs
        ' the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ''debut
        trg1 = 0 : trd1 = 0 : trh1 = 0
        ' The flags are reset on every release. For attempt N, trgN means the piece was snapped
        ' against a first placed triangle, and trdN and trhN mean the two further neighbours were
        ' found and matched.
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0

        ' These are this piece's own numbers on its g, d and h edges, fixed for this piece. Each
        ' exercise line pairs one of them with the number read from the neighbour edge it touches.
        chiffre1g = 4
        chiffre1d = 7
        chiffre1h = 1
        'First loop
        For a = 1 To 61
            ' Only odd suffixes (_1, _3, _5) are scanned as snap targets here. Even-suffixed
            ' pieces such as this one are checked separately for overlap further down.
            For b = 1 To 5 Step 2
                ' Mid from character 9 drops the eight letters of "triangle", so "triangle12_3"
                ' yields "12_3" and couleur1 becomes "coul12_3d". The length 12 only needs to
                ' cover the rest of the name.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    ' A candidate must already be placed, which the code marks with Enabled =
                    ' False. The piece must also sit above socle1.Top minus triangle1_1.Height. A
                    ' release on or below that line never snaps in any of the three attempts.
                    If ctrl.Name = triangle And ctrl.Enabled = False And triangle37_4.Top < socle1.Top - triangle1_1.Height Then
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                        ' couleur_triangle works from the name left in couleur1, and the code then
                        ' tests the shared couleur field. The trailing "d" selects the candidate's
                        ' d edge, the one this piece's g edge would touch.
                        couleur_triangle()
                        ' The snap point is 30 px right of the candidate on the same row, with a
                        ' tolerance of ±10 px on each axis. For a candidate at Left 100 and Top
                        ' 200, the piece is accepted for Left 120 to 140 and Top 190 to 210.
                        If triangle37_4.Top - ctrl.Top <= 10 And triangle37_4.Top - ctrl.Top >= -10 And triangle37_4.Left - (ctrl.Left + 30) <= 10 And triangle37_4.Left - (ctrl.Left + 30) >= -10 Then
                            ' d edges accept colour 3 or 4. Elsewhere g edges accept 1 or 4 and b
                            ' edges accept 2 or 4, so colour 4 passes on every edge.
                            If couleur = 3 Or couleur = 4 Then
                                ' chiffrage works from the name in chiffre, and the code then
                                ' reads the neighbour's number from chiffred. The g and b variants
                                ' below are read from chiffreg and chiffreb.
                                chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                chiffrage()
                                chiffre2d = chiffred
                                ' The piece is snapped to exact coordinates because the neighbour
                                ' searches that follow test plain equality, for example Left + 30
                                ' = ctrl2.Left, with no tolerance.
                                triangle37_4.Top = ctrl.Top
                                triangle37_4.Left = ctrl.Left + 30
                                ' Disabling is the same placed marker the scans look for, so from
                                ' here on this piece counts as placed. Later reject paths must set
                                ' Enabled back to True to undo it.
                                triangle37_4.Enabled = False
                                trg1 = 1
                            Else
                                ' A candidate within range but with the wrong colour ends the
                                ' whole release. The piece goes back to triangle37_1's spot, and
                                ' attempts two and three are never tried. The piece was not
                                ' disabled yet, so Enabled is left alone.
                                triangle37_4.Top = triangle37_1.Top
                                triangle37_4.Left = triangle37_1.Left
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The scan above does not stop after a snap. Later candidates are tested against the
        ' already snapped coordinates, and the last accepted one wins.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then
                            ' The right-hand neighbour's g edge is the one this piece's d edge
                            ' touches.
                            couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                            couleur_triangle()
                            ' Exact match only: a placed triangle lying exactly 30 px to the right
                            ' on the same Top.
                            If triangle37_4.Left + 30 = ctrl2.Left And triangle37_4.Top = ctrl2.Top Then
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                    chiffrage()
                                    chiffre3g = chiffreg
                                    trd1 = 1
                                Else
                                    ' Rejecting here undoes the snap and re-enables the piece.
                                    ' Because the handler exits, the counter is not incremented
                                    ' even though trg1 is already 1.
                                    triangle37_4.Top = triangle37_1.Top
                                    triangle37_4.Left = triangle37_1.Left
                                    triangle37_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                            ' The upper neighbour's b edge is the one this piece's h edge touches.
                            couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                            couleur_triangle()
                            ' Exact match only: a placed triangle exactly 53 px higher at the same
                            ' Left.
                            If triangle37_4.Top - 53 = ctrl3.Top And triangle37_4.Left = ctrl3.Left Then
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                    chiffrage()
                                    chiffre4b = chiffreb
                                    trh1 = 1
                                Else
                                    triangle37_4.Top = triangle37_1.Top
                                    triangle37_4.Left = triangle37_1.Left
                                    triangle37_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' This overlap check runs even when trg1 is 0; in that case it compares the unsnapped
        ' coordinates. It looks for a placed even-suffixed triangle at exactly this position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then
                        ' This piece is itself even-suffixed and disabled after a snap. Without
                        ' the name test it would always collide with itself.
                        If triangle37_4.Top = ctrl4.Top And triangle37_4.Left = ctrl4.Left And ctrl4.Name <> "triangle37_4" Then
                            triangle37_4.Enabled = True

                            triangle37_4.Top = triangle37_1.Top
                            triangle37_4.Left = triangle37_1.Left
                            triangle37_4.Enabled = True
                            Exit Sub
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then
            ''' 1er calcul '''
            calcul1 = New calculseul()
            ' Show is non-modal, so the handler keeps filling the new form's fields after it
            ' appears. Each successful drop opens a fresh form.
            calcul1.Show()

            If operation = 1 Then
                ' The first line pairs the left neighbour's d number (chiffre2d) with this piece's
                ' g number (chiffre1g = 4).
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g

                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger operand first. If chiffre2d is 9 the line reads 9 -
                ' 4; if it is 3 it reads 4 - 3. When the two are equal, the Else branch puts this
                ' piece's number first.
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
                ' or 2. For example, 0.7 gives 2.4, then 2. This picks the order of the two
                ' factors at random.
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
                ' Division also puts the larger operand first, as the dividend, using the same
                ' comparison as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If


            If trd1 = 1 Then

                If operation = 1 Then
                    ' The second line pairs the right neighbour's g number (chiffre3g) with this
                    ' piece's d number (chiffre1d = 7).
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


            If trh1 = 1 Then

                If operation = 1 Then
                    ' The third line pairs the upper neighbour's b number (chiffre4b) with this
                    ' piece's h number (chiffre1h = 1).
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h

                    calcul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If

                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = ":"

                End If

            End If


            ' When a line has no matching neighbour it is shown as "/", and its result box is
            ' disabled so it cannot be filled in.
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

            ' The total is disabled only when the first line is the only one present.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each operand label is prefixed with nombrechiffre & " x";
            ' for example, 3 gives "3 x". m1 and m2 are set unconditionally because the first line
            ' exists whenever a form is shown. m3 to m6 follow the matched lines.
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

        End If ''''''''''''''''''''''''''''''fin de trg1 = 1'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''



        ' The second attempt places the piece to the left of a placed triangle. It runs only if
        ' the first attempt found nothing to snap to.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And triangle37_4.Top < socle1.Top - triangle1_1.Height Then
                            ' The candidate's g edge is the one this piece's d edge would touch.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                            couleur_triangle()
                            ' The snap point is 30 px left of the candidate. For a candidate at
                            ' Left 100 and Top 200, the piece is accepted for Left 60 to 80 and
                            ' Top 190 to 210, then snapped to Left 70.
                            If triangle37_4.Top - ctrl.Top <= 10 And triangle37_4.Top - ctrl.Top >= -10 And triangle37_4.Left - (ctrl.Left - 30) <= 10 And triangle37_4.Left - (ctrl.Left - 30) >= -10 Then
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                    chiffrage()
                                    chiffre2g = chiffreg
                                    triangle37_4.Top = ctrl.Top
                                    triangle37_4.Left = ctrl.Left - 30
                                    triangle37_4.Enabled = False
                                    trg2 = 1
                                    ' gauche is set only in this attempt, and this handler never
                                    ' clears it.
                                    gauche = 1
                                Else
                                    ' As in the first attempt, a wrong colour within range returns
                                    ' the piece and ends the handler, so the third attempt is
                                    ' skipped.
                                    triangle37_4.Top = triangle37_1.Top
                                    triangle37_4.Left = triangle37_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()
                                ' The left neighbour must lie exactly 30 px further left on the
                                ' same row. Its d edge must have colour 3 or 4, and its number
                                ' goes to chiffre3d.
                                If triangle37_4.Left - 30 = ctrl2.Left And triangle37_4.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd2 = 1
                                    Else
                                        triangle37_4.Top = triangle37_1.Top
                                        triangle37_4.Left = triangle37_1.Left
                                        triangle37_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The upper neighbour is found exactly as in the first attempt.
                                ' chiffre4b is shared by both attempts; only one of them can run
                                ' per release.
                                If triangle37_4.Top - 53 = ctrl3.Top And triangle37_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh2 = 1
                                    Else
                                        triangle37_4.Top = triangle37_1.Top
                                        triangle37_4.Left = triangle37_1.Left
                                        triangle37_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This is the same overlap test as after the first attempt, applied to the snapped (or
            ' unchanged) position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then
                            If triangle37_4.Top = ctrl4.Top And triangle37_4.Left = ctrl4.Left And ctrl4.Name <> "triangle37_4" Then
                                triangle37_4.Enabled = True

                                triangle37_4.Top = triangle37_1.Top
                                triangle37_4.Left = triangle37_1.Left
                                triangle37_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then
                ''' 2ème calcul '''

                calcul2 = New calculseul()
                calcul2.Show()

                If operation = 1 Then
                    ' In this exercise the first line pairs the right-hand candidate's g number
                    ' with this piece's d number (7). The later lines pair chiffre3d with g (4)
                    ' and chiffre4b with h (1).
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

                If trh2 = 1 Then

                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h

                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If

                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"
                    End If

                End If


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

        ' The third attempt places the piece below a placed triangle. It runs only when neither
        ' side placement snapped.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And triangle37_4.Top < socle1.Top - triangle1_1.Height Then
                            ' The candidate's b edge is the one this piece's h edge would touch.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                            couleur_triangle()
                            ' The snap point is 53 px below the candidate at the same Left. For a
                            ' candidate at Top 200 and Left 100, the piece is accepted for Top 243
                            ' to 263 and Left 90 to 110, then snapped to Top 253.
                            If triangle37_4.Top - ctrl.Top - 53 <= 10 And triangle37_4.Top - ctrl.Top - 53 >= -10 And triangle37_4.Left - ctrl.Left <= 10 And triangle37_4.Left - ctrl.Left >= -10 Then
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                    chiffrage()
                                    chiffre2b = chiffreb
                                    triangle37_4.Top = ctrl.Top + 53
                                    triangle37_4.Left = ctrl.Left
                                    triangle37_4.Enabled = False
                                    trg3 = 1
                                Else
                                    triangle37_4.Top = triangle37_1.Top
                                    triangle37_4.Left = triangle37_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()
                                ' The left neighbour must lie exactly 30 px to the left. Its d
                                ' edge is paired with this piece's g edge, and its number goes to
                                ' chiffre3d.
                                If triangle37_4.Left - 30 = ctrl2.Left And triangle37_4.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd3 = 1
                                    Else
                                        triangle37_4.Top = triangle37_1.Top
                                        triangle37_4.Left = triangle37_1.Left
                                        triangle37_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                                ' Here the third flag, trh3, tracks a right-hand neighbour rather
                                ' than an upper one. Its g edge is paired with this piece's d edge
                                ' and stored in chiffre4g.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                couleur_triangle()
                                If triangle37_4.Left + 30 = ctrl3.Left And triangle37_4.Top = ctrl3.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                        chiffrage()
                                        chiffre4g = chiffreg
                                        trh3 = 1
                                    Else
                                        triangle37_4.Top = triangle37_1.Top
                                        triangle37_4.Left = triangle37_1.Left
                                        triangle37_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap test once more, so each attempt that snaps is checked for
            ' collisions before its form is built.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then
                            If triangle37_4.Top = ctrl4.Top And triangle37_4.Left = ctrl4.Left And ctrl4.Name <> "triangle37_4" Then
                                triangle37_4.Enabled = True

                                triangle37_4.Top = triangle37_1.Top
                                triangle37_4.Left = triangle37_1.Left
                                triangle37_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                ''' 3ème calcul '''

                calcul3 = New calculseul()
                calcul3.Show()

                If operation = 1 Then
                    ' The first line pairs the upper triangle's b number (chiffre2b) with this
                    ' piece's h number (1). The second pairs chiffre3d with g (4), and the third
                    ' pairs chiffre4g with d (7).
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h

                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If

                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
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
                If trh3 = 1 Then


                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d

                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If

                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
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
            '''''''''''''''''''''fin de trg3 = 1''''''''''''''''''''''''''''''
        End If

        ' If no attempt snapped, the piece goes back to triangle37_1's coordinates. Enabled is not
        ' changed here because nothing disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle37_4.Top = triangle37_1.Top
            triangle37_4.Left = triangle37_1.Left

        End If

        ' The counter grows once per successful drop. Drops rejected after a snap have already
        ' exited, so they are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        'fin
    End Sub


End Class
