' Handles the mouse release over the piece triangle42_1 on Panel1, for any button code other than
' 2. It tries to attach the piece beside or above a piece that is already placed, checks the
' colour code of each touching side, and opens a calculseul form with the number pairs to work
' out. Three attachment modes are tried in order: to the right of a neighbour, to its left, then
' above it. Flags reset at the start mean that only the first mode that snaps goes on to run its
' follow-up scans, its overlap check and its form. A rejected colour or an overlap sends the piece
' back to triangle42_2's position and ends the handler, while a completed snap raises
' compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle42_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle42_1.MouseUpEvent


        ' Button code 2 hides this piece and shows triangle42_2 in front. The rest of the handler
        ' does not run for triangle42_1.
        If e.button = 2 Then
            triangle42_1.Visible = False
            triangle42_2.Visible = True
            triangle42_2.BringToFront()
            Exit Sub

        End If
        ' Only button code 1 clears _mouseDown; every other code except 2 still runs the placement
        ' logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags are not declared here, so each drop must clear them; otherwise a result
        ' from an earlier drop would make the later branches think a side had already matched.
        ' trgN marks which attachment mode snapped, and trdN and trhN mark an extra neighbour
        ' found for that mode.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed values for this piece's g, d and b sides; each is paired with the value read from
        ' the touching side of a neighbour when the calculation form is filled.
        chiffre1g = 3
        chiffre1d = 7
        chiffre1b = 7
        ' First mode: look for a placed piece that this one should sit directly to the right of,
        ' 30 pixels further along. Names are built as triangle{1..61}_{2,4,6}; only even suffixes
        ' are scanned, so triangle42_1 itself is never a candidate.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' triangle is not declared here; it holds the control name being searched for and
                ' also supplies the side names for the colour and number lookups.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is one already fixed in place. Candidates must also
                        ' sit higher than socle1's top by at least one piece height, so pieces
                        ' resting lower are never used as snap targets.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 keeps only the part after "triangle", so
                            ' triangle17_4 gives "coul17_4d". couleur_triangle is called with this
                            ' name in couleur1, and couleur is tested afterwards.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window of 10 pixels either way. Example: a neighbour at Left
                            ' 100, Top 200 gives a target Left of 130; a drop at Left 137, Top 195
                            ' passes (7 and -5) and is snapped to 130, 200, while Left 142 fails
                            ' (12).
                            If triangle42_1.Top - ctrl.Top <= 10 And triangle42_1.Top - ctrl.Top >= -10 And triangle42_1.Left - (ctrl.Left + 30) <= 10 And triangle42_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any colour code from 1 to 4 accepts this side; any other value
                                ' rejects the drop outright.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffre carries the same side name into chiffrage, whose
                                    ' result is read back from chiffred and kept as the
                                    ' neighbour's number for the first row of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Exact alignment matters because the follow-up scans compare
                                    ' positions with = rather than a window. The scan keeps going
                                    ' after a snap, so a later neighbour still in range is tested
                                    ' against the snapped position and can replace chiffre2d.
                                    triangle42_1.Top = ctrl.Top
                                    triangle42_1.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the same test
                                    ' the scans apply to other pieces.
                                    triangle42_1.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Reject: the piece jumps to triangle42_2's position. It has
                                    ' not been disabled yet in this mode, so unlike the later
                                    ' rejections nothing is re-enabled.
                                    triangle42_1.Top = triangle42_2.Top
                                    triangle42_1.Left = triangle42_2.Left

                                    ' Leaving here skips the overlap check and the counter, and no
                                    ' form is opened.
                                    Exit Sub
                                End If


                            End If

                        End If
                    End If

                Next

            Next
        Next
        ' Second scan, only after a snap: a placed piece whose Left is exactly 30 more than this
        ' piece's, at the same Top, touches its other side, and that neighbour's g value is read.
        ' The socle1 height limit is not applied in this scan.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' The snapped triangle42_1 is disabled too, but its odd suffix keeps
                            ' it out of this loop.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle42_1.Left + 30 = ctrl2.Left And triangle42_1.Top = ctrl2.Top Then
                                    ' Only colour codes 2 and 4 accept a g side; any other code
                                    ' undoes the snap.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1


                                    Else
                                        ' The snap already disabled the piece, so it is re-enabled
                                        ' here to let it be picked up again. The handler stops
                                        ' before the counter or the form is touched.
                                        triangle42_1.Top = triangle42_2.Top
                                        triangle42_1.Left = triangle42_2.Left
                                        triangle42_1.Enabled = True


                                        Exit Sub
                                    End If


                                End If

                            End If
                        End If

                    Next

                Next
            Next

        End If

        ' Third scan: a placed piece exactly 53 pixels lower at the same Left. Its h side is read
        ' and accepted only for colour codes 1 or 4, giving chiffre4h and trh1.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle42_1.Top + 53 = ctrl3.Top And triangle42_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1


                                    Else
                                        triangle42_1.Top = triangle42_2.Top
                                        triangle42_1.Left = triangle42_2.Left
                                        triangle42_1.Enabled = True


                                        Exit Sub
                                    End If


                                End If

                            End If
                        End If

                    Next

                Next
            Next

        End If

        ' Overlap check on odd-suffix pieces (_1, _3, _5): if any placed one sits exactly at this
        ' piece's position, the drop is undone. Even-suffix pieces are not compared here. This
        ' runs whether or not a snap happened and before the form is created, so an overlap leaves
        ' no form open and no count added.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes this piece, which after a snap is also
                            ' disabled and at its own position.
                            If triangle42_1.Top = ctrl4.Top And triangle42_1.Left = ctrl4.Left And ctrl4.Name <> "triangle42_1" Then
                                triangle42_1.Enabled = True
                                triangle42_1.Top = triangle42_2.Top
                                triangle42_1.Left = triangle42_2.Left
                                triangle42_1.Enabled = True
                                Exit Sub
                            End If

                        End If

                    End If
                Next
            Next
        Next
        ' Builds the calculation form for the right-of mode. Row one always pairs the left
        ' neighbour's d value (chiffre2d) with this piece's chiffre1g. Rows two and three are
        ' filled only if trd1 or trh1 was set.
        If trg1 = 1 Then
            ' A new calculseul form is created for each completed drop, and it is shown before its
            ' fields are set.
            Dim calcul As New calculseul
            calcul.Show()
            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other value
            ' leaves these operand fields unset by this handler.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the result is not negative. Example:
                ' chiffre2d 5 with chiffre1g 3 gives 5 - 3, and chiffre2d 2 gives 3 - 2. On a tie
                ' chiffre1g goes first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) gives 1 or 2 with equal chance, so a multiplication lists its
                ' two factors in random order. Randomize reseeds from the system timer first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, following the same rule as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"
            End If

            ' Row two pairs the right-hand neighbour's g value (chiffre3g) with this piece's
            ' chiffre1d, using the same sign and ordering rules as row one.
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' Row three pairs the value of the piece below (chiffre4h) with this piece's
            ' chiffre1b.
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
                    mul = Int((2 * Rnd()) + 1)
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

            ' A row with no touching neighbour is blanked with "/" and its result box disabled, so
            ' only rows that matched can be answered.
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

            ' With only row one in play there is nothing to total, so the total box is disabled
            ' too.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active operand gets a prefix label built from
            ' nombrechiffre; for example 3 gives "3 x". Rows two and three are labelled only when
            ' their neighbour was found.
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

        ' Second mode, tried only when the first did not snap: place this piece to the left of a
        ' placed one, 30 pixels before it, and read that neighbour's g side. Codes 2 or 4 are
        ' accepted, the same rule as the first mode's g-side check.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is centred on ctrl.Left - 30. Example: a neighbour at
                                ' Left 130, Top 200 targets Left 100; a drop at 92, 206 passes (-8
                                ' and 6).
                                If triangle42_1.Top - ctrl.Top <= 10 And triangle42_1.Top - ctrl.Top >= -10 And triangle42_1.Left - (ctrl.Left - 30) <= 10 And triangle42_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle42_1.Top = ctrl.Top
                                        triangle42_1.Left = ctrl.Left - 30
                                        triangle42_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else

                                        ' A rejection in this mode also only moves the piece back,
                                        ' since the piece has not been disabled yet.
                                        triangle42_1.Top = triangle42_2.Top
                                        triangle42_1.Left = triangle42_2.Left

                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next

                Next
            Next

            ' After a left snap, a placed piece exactly 30 pixels further left at the same Top
            ' touches this piece's other side. Its d value becomes chiffre3d and is accepted for
            ' any code from 1 to 4.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Matches need exact equality, so a neighbour that is off by
                                    ' one pixel is not found.
                                    If triangle42_1.Left - 30 = ctrl2.Left And triangle42_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle42_1.Top = triangle42_2.Top
                                            triangle42_1.Left = triangle42_2.Left
                                            triangle42_1.Enabled = True


                                            Exit Sub
                                        End If


                                    End If

                                End If
                            End If

                        Next

                    Next
                Next

            End If

            ' The piece exactly 53 pixels below is checked the same way as in the first mode,
            ' filling chiffre4h and trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle42_1.Top + 53 = ctrl3.Top And triangle42_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle42_1.Top = triangle42_2.Top
                                            triangle42_1.Left = triangle42_2.Left
                                            triangle42_1.Enabled = True


                                            Exit Sub
                                        End If


                                    End If

                                End If
                            End If

                        Next

                    Next
                Next

            End If

            ' This is the same odd-suffix overlap check as in the first mode, reached here only
            ' when the first mode did not snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle42_1.Top = ctrl4.Top And triangle42_1.Left = ctrl4.Left And ctrl4.Name <> "triangle42_1" Then
                                    triangle42_1.Enabled = True
                                    triangle42_1.Top = triangle42_2.Top
                                    triangle42_1.Left = triangle42_2.Left
                                    triangle42_1.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If
                    Next
                Next
            Next
            ' Form for the left-of mode: row one pairs the right neighbour's g value (chiffre2g)
            ' with this piece's chiffre1d. The sign and ordering rules are the same as in the
            ' first mode.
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
                    mul = Int((2 * Rnd()) + 1)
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
                ' Row two here uses chiffre3d, the value of the neighbour further left, against
                ' chiffre1g.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Row three is filled from chiffre4h and chiffre1b, as in the first mode.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Rows without a neighbour are blanked and disabled exactly as in the first mode.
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
                ' Prefix labels follow the same rule as in the first mode and cover only rows
                ' whose neighbour matched.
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

        ' Third mode, only when neither side mode snapped: place this piece 53 pixels above a
        ' placed one and read the neighbour's h side, accepting codes 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Adding 53 centres the window on ctrl.Top - 53. Example: a
                                ' neighbour at Top 300, Left 100 targets Top 247; a drop at Top
                                ' 255, Left 96 passes (8 and -4).
                                If triangle42_1.Top - ctrl.Top + 53 <= 10 And triangle42_1.Top - ctrl.Top + 53 >= -10 And triangle42_1.Left - ctrl.Left <= 10 And triangle42_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' The snapped piece sits exactly 53 pixels above the
                                        ' neighbour and in line with it, which is what the later
                                        ' exact-position comparisons expect.
                                        triangle42_1.Top = ctrl.Top - 53
                                        triangle42_1.Left = ctrl.Left
                                        triangle42_1.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle42_1.Top = triangle42_2.Top
                                        triangle42_1.Left = triangle42_2.Left


                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next

                Next
            Next

            ' After a snap from above, a placed piece exactly 30 pixels to the left at the same
            ' Top is read on its d side into chiffre3d, which sets trd3.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle42_1.Left - 30 = ctrl2.Left And triangle42_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle42_1.Top = triangle42_2.Top
                                            triangle42_1.Left = triangle42_2.Left
                                            triangle42_1.Enabled = True


                                            Exit Sub
                                        End If


                                    End If

                                End If
                            End If

                        Next

                    Next
                Next

            End If

            ' A placed piece exactly 30 pixels to the right at the same Top is checked on its g
            ' side, with codes 2 or 4 accepted. A match stores chiffre3g and sets trd3.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle42_1.Left + 30 = ctrl3.Left And triangle42_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle42_1.Top = triangle42_2.Top
                                            triangle42_1.Left = triangle42_2.Left
                                            triangle42_1.Enabled = True


                                            Exit Sub
                                        End If


                                    End If

                                End If
                            End If

                        Next

                    Next
                Next

            End If

            ' This is the same odd-suffix overlap check, reached only when neither side mode
            ' snapped.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle42_1.Top = ctrl4.Top And triangle42_1.Left = ctrl4.Left And ctrl4.Name <> "triangle42_1" Then
                                    triangle42_1.Enabled = True
                                    triangle42_1.Top = triangle42_2.Top
                                    triangle42_1.Left = triangle42_2.Left
                                    triangle42_1.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If
                    Next
                Next
            Next
            ' Form for the above mode: row one pairs the lower neighbour's h value (chiffre2h)
            ' with this piece's chiffre1b. Row two pairs chiffre3d with chiffre1g when trd3 is
            ' set. The sign and ordering rules match the other modes.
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
                    mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Prefix labels again cover row one and any row whose neighbour was found.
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
        ' Reaching this point with a trg flag set means the drop snapped in some mode and none of
        ' the Exit Sub paths was taken. The placed-piece count is then raised and shown in
        ' compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' No mode snapped: the piece goes back to triangle42_2's position but stays enabled, so it
        ' can be dragged again. No form is shown and the count is unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle42_1.Top = triangle42_2.Top
            triangle42_1.Left = triangle42_2.Left
        End If

    End Sub

End Class
