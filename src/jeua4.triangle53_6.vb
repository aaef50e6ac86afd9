' Handles the release of the draggable piece triangle53_6 on panel1 and tries three placements in
' turn: to the right of a placed odd-numbered triangle, to its left, or below it. Each attempt
' snaps the piece when it lands within 10 pixels of the target spot and the side colour returned
' by couleur_triangle is accepted. It then checks the two other touching sides at exact offsets of
' 30 pixels sideways or 53 vertically. The side values read through chiffrage are paired with this
' piece's own values and shown as one to three exercises in a new calculseul form, according to
' the shared operation setting. Rejected or unmatched drops send the piece back to triangle53_1's
' position, and each accepted drop increments the shared piece counter.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' The handler works entirely through form-level fields rather than locals or return values.
    ''' The name in couleur1 must be set before couleur_triangle() runs and couleur is read after
    ''' it. Likewise the name in chiffre must be set before chiffrage() runs and chiffred, chiffreg
    ''' or chiffreb are read after it. Every Exit Sub leaves no calculseul form open and leaves the
    ''' counter unchanged.
    ''' </summary>
    Private Sub triangle53_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle53_6.MouseUpEvent
        ' The right button hides this piece and shows triangle53_1. Every rejected drop also
        ' returns the piece to triangle53_1's position. The placement checks below do not run after
        ' a right release.
        If e.button = 2 Then
            triangle53_6.Visible = False
            triangle53_1.Visible = True
            triangle53_1.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears the drag flag. A release with any button other than 1 or 2
        ' still runs the placement checks but leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The flags are fields, so they are cleared on every release. Otherwise values left over
        ' from an earlier drop would choose the wrong branch. trgN marks the snap of attempt N,
        ' and trdN and trhN mark the two extra sides found in that attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own side values: 1 on the left, 4 on the right and 1 on the top.
        ' They are always the second operand paired with whatever value a neighbour's touching
        ' side yields.
        chiffre1g = 1
        chiffre1d = 4
        chiffre1h = 1
        '-----------------------------1res loupés-------------------------------------------
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is treated as a placed piece, matching how this
                        ' handler disables the piece when it snaps. The piece must also be
                        ' released high enough above socle1. For example, with socle1.Top 500 and
                        ' triangle1_1.Height 53, Top must be below 447.
                        If ctrl.Enabled = False And triangle53_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_3" gives "12_3" and couleur1 becomes "coul12_3d". The
                            ' trailing letter picks the side being looked up: d, g or b.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The target spot is 30 pixels right of the candidate, at the same
                            ' Top, with 10 pixels of slack each way. For example, a candidate at
                            ' Left 200, Top 100 and a release at Left 236, Top 95 give 236 − 230 =
                            ' 6 and 95 − 100 = −5. Both fall within ±10, so the piece snaps to
                            ' Left 230, Top 100.
                            If (triangle53_6.Top - ctrl.Top <= 10 And triangle53_6.Top - ctrl.Top >= -10) And (triangle53_6.Left - (ctrl.Left + 30) <= 10 And triangle53_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' The candidate's d side accepts colours 1 to 4. Any other value
                                ' rejects the drop outright, even though the piece was close
                                ' enough to snap.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' The value read back from chiffred becomes the first operand
                                    ' of the first exercise row, facing this piece's left value
                                    ' chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle53_6.Top = ctrl.Top
                                    triangle53_6.Left = ctrl.Left + 30
                                    ' Disabling the snapped piece is what makes the later overlap
                                    ' scan find it under its own name. That is why that scan
                                    ' excludes "triangle53_6" explicitly.
                                    triangle53_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejection here happens before any snap, so the piece only
                                    ' goes back to triangle53_1's coordinates. No flag is set and
                                    ' nothing further runs.
                                    triangle53_6.Top = triangle53_1.Top
                                    triangle53_6.Left = triangle53_1.Left
                                    Exit Sub
                                End If 'couleur=
                            End If 'triangle53_6.top

                        End If 'triangle.enabled
                    End If 'triangle=
                Next
            Next
        Next
        ' With the piece now on a grid position, its right-hand neighbour must sit exactly 30
        ' pixels further right at the same Top. Exact equality is used here, with no tolerance,
        ' because both positions came from snapping.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right-hand neighbour's g side is the one touching this
                                ' piece's right side, so its left-side colour is looked up.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle53_6.Left + 30 = ctrl2.Left And triangle53_6.Top = ctrl2.Top Then
                                    ' A g side accepts only colours 1 and 4, which is stricter
                                    ' than the d side check above.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the second row's first operand, facing
                                        ' chiffre1d, the value 4 on this piece's right.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection comes after the snap, so the piece is
                                        ' re-enabled to make it draggable again. Exit Sub also
                                        ' skips the exercise form and the counter, so a valid
                                        ' first side does not count when a second side conflicts.
                                        triangle53_6.Top = triangle53_1.Top
                                        triangle53_6.Left = triangle53_1.Left
                                        triangle53_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The upper neighbour must sit exactly 53 pixels higher at the same Left. For example, a
        ' piece at Top 200, Left 230 needs a disabled odd triangle at Top 147, Left 230.
        If trg1 = 1 Then


            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle53_6.Top - 53 = ctrl3.Top And triangle53_6.Left = ctrl3.Left Then
                                    ' The upper neighbour's b side accepts only colours 3 and 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds the third row, facing chiffre1h, the
                                        ' value 1 on this piece's top.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle53_6.Top = triangle53_1.Top
                                        triangle53_6.Left = triangle53_1.Left
                                        triangle53_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The overlap scan looks only at even-numbered names (suffixes 2, 4 and 6) that are
        ' disabled and occupy exactly the piece's current position. It runs whether or not attempt
        ' 1 snapped. When nothing snapped, it compares against the raw release position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' Without the name test, the snapped and disabled piece would match
                            ' itself and every placement would be undone.
                            If triangle53_6.Top = ctrl4.Top And triangle53_6.Left = ctrl4.Left And ctrl4.Name <> "triangle53_6" Then
                                ' Enabled is set to True both before and after the move, so
                                ' whatever state the snap left, the returned piece can be picked
                                ' up again.
                                triangle53_6.Enabled = True
                                triangle53_6.Top = triangle53_1.Top
                                triangle53_6.Left = triangle53_1.Left
                                triangle53_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul form is created and shown for each accepted drop, so repeated
        ' placements open several forms. The first row is always filled because this block runs
        ' only after a snap.
        If trg1 = 1 Then
            Dim calculseul4 As New calculseul()
            calculseul4.Show()

            ' The operation codes are handled as follows: 1 adds with the neighbour value first, 2
            ' and 4 put the larger value first, and 3 orders the values at random. For any other
            ' value, no operands or sign are written. Numbers go into Text through Visual Basic's
            ' implicit conversion to string.
            If operation = 1 Then
                calculseul4.chiffre1.Text = chiffre2d
                calculseul4.chiffre2.Text = chiffre1g
                calculseul4.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' When the values are equal, the Else branch runs, which produces the same two
                    ' numbers either way. For example, chiffre2d 3 and chiffre1g 1 with operation
                    ' 2 show "3 - 1", so the difference is never negative.
                    If chiffre2d > chiffre1g Then
                        calculseul4.chiffre1.Text = chiffre2d
                        calculseul4.chiffre2.Text = chiffre1g
                    Else
                        calculseul4.chiffre1.Text = chiffre1g
                        calculseul4.chiffre2.Text = chiffre2d
                    End If
                    calculseul4.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        Randomize()
                        ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1
                        ' lies in [1, 3) and Int gives 1 or 2. For example, Rnd 0.7 gives 2.4,
                        ' which truncates to 2 and puts this piece's value first.
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            calculseul4.chiffre1.Text = chiffre2d
                            calculseul4.chiffre2.Text = chiffre1g
                        Else
                            calculseul4.chiffre1.Text = chiffre1g
                            calculseul4.chiffre2.Text = chiffre2d
                        End If
                        calculseul4.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                calculseul4.chiffre1.Text = chiffre2d
                                calculseul4.chiffre2.Text = chiffre1g
                            Else
                                calculseul4.chiffre1.Text = chiffre1g
                                calculseul4.chiffre2.Text = chiffre2d
                            End If
                            calculseul4.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' The second row exists only when a right-hand neighbour was found. It pairs that
            ' neighbour's left value chiffre3g with this piece's right value chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul4.chiffre3.Text = chiffre3g
                    calculseul4.chiffre4.Text = chiffre1d
                    calculseul4.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calculseul4.chiffre3.Text = chiffre3g
                            calculseul4.chiffre4.Text = chiffre1d
                        Else
                            calculseul4.chiffre3.Text = chiffre1d
                            calculseul4.chiffre4.Text = chiffre3g
                        End If
                        calculseul4.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then

                                calculseul4.chiffre3.Text = chiffre3g
                                calculseul4.chiffre4.Text = chiffre1d
                            Else
                                calculseul4.chiffre3.Text = chiffre1d
                                calculseul4.chiffre4.Text = chiffre3g
                            End If

                            calculseul4.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calculseul4.chiffre3.Text = chiffre3g
                                    calculseul4.chiffre4.Text = chiffre1d
                                Else
                                    calculseul4.chiffre3.Text = chiffre1d
                                    calculseul4.chiffre4.Text = chiffre3g
                                End If
                                calculseul4.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' The third row exists only when an upper neighbour was found. It pairs chiffre4b with
            ' this piece's top value chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul4.chiffre5.Text = chiffre4b
                    calculseul4.chiffre6.Text = chiffre1h
                    calculseul4.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul4.chiffre5.Text = chiffre4b
                            calculseul4.chiffre6.Text = chiffre1h
                        Else
                            calculseul4.chiffre5.Text = chiffre1h
                            calculseul4.chiffre6.Text = chiffre4b
                        End If
                        calculseul4.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then

                                calculseul4.chiffre5.Text = chiffre4b
                                calculseul4.chiffre6.Text = chiffre1h
                            Else
                                calculseul4.chiffre5.Text = chiffre1h
                                calculseul4.chiffre6.Text = chiffre4b
                            End If

                            calculseul4.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    calculseul4.chiffre5.Text = chiffre4b
                                    calculseul4.chiffre6.Text = chiffre1h
                                Else
                                    calculseul4.chiffre5.Text = chiffre1h
                                    calculseul4.chiffre6.Text = chiffre4b
                                End If
                                calculseul4.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If


            ' A side without a neighbour has its operands and result box filled with "/". The
            ' result box is also disabled, so only real exercises can be answered.
            If trd1 = 0 Then
                calculseul4.chiffre3.Text = "/"

                calculseul4.chiffre4.Text = "/"
                calculseul4.resultat2.Text = "/"


                calculseul4.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul4.chiffre5.Text = "/"
                calculseul4.chiffre6.Text = "/"
                calculseul4.resultat3.Text = "/"

                calculseul4.resultat3.Enabled = False
            End If
            ' The total is blanked only when the first row is the sole exercise. With two or three
            ' rows, the total box stays active.
            If trd1 = 0 And trh1 = 0 Then
                calculseul4.total.Text = "/"


                calculseul4.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the operands are shown with the nombrechiffre prefix.
            ' Rows 1 and 2 get it always, and the others only when their exercise exists. This
            ' leaves the "/" rows unmarked.
            If chiffremultiple = 1 Then
                calculseul4.m1.Text = nombrechiffre & " x"
                calculseul4.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul4.m3.Text = nombrechiffre & " x"
                    calculseul4.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul4.m5.Text = nombrechiffre & " x"
                    calculseul4.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        '----------------ajouter 1chiffre-------------
        If trg1 = 0 Then
            ' Attempt 2 runs only when attempt 1 did not snap. It tries to place the piece 30
            ' pixels left of a placed odd triangle, so the piece's right side touches that
            ' triangle's left side.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle53_6.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the candidate's g side is looked up, because that is the
                                ' side facing the piece once it sits to the left.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, a candidate at Left 200, Top 100 and a release at
                                ' Left 165, Top 108 give 165 − 170 = −5 and 108 − 100 = 8. Both
                                ' are within ±10, so the piece snaps to Left 170, Top 100.
                                If (triangle53_6.Top - ctrl.Top <= 10 And triangle53_6.Top - ctrl.Top >= -10) And (triangle53_6.Left - (ctrl.Left - 30) <= 10 And triangle53_6.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g becomes the first row's first operand and is
                                        ' paired with chiffre1d, because the piece's right side is
                                        ' the one touching.
                                        chiffre2g = chiffreg
                                        triangle53_6.Top = ctrl.Top
                                        triangle53_6.Left = ctrl.Left - 30
                                        triangle53_6.Enabled = False
                                        trg2 = 1


                                        ' gauche is set only on this path and is not cleared
                                        ' anywhere in this handler. Whatever reads it sees 1 from
                                        ' the first left-side placement onward.
                                        gauche = 1
                                    Else
                                        triangle53_6.Top = triangle53_1.Top
                                        triangle53_6.Left = triangle53_1.Left
                                        ' As in attempt 1, this early rejection happens before any
                                        ' snap, so the piece only moves back and no flags are set.
                                        Exit Sub
                                    End If 'couleur
                                End If 'triangle53_6
                            End If
                        End If
                    Next
                Next
            Next
            ' The piece's own left-hand neighbour must now sit exactly 30 pixels to its left. That
            ' neighbour's d side touches the piece's left side.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle53_6.Left - 30 = ctrl2.Left And triangle53_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is later paired with chiffre1g in the
                                            ' second row of this attempt's form.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' Re-enabling undoes the snap's disable, and Exit Sub
                                            ' drops the whole placement, including the side
                                            ' already matched.
                                            triangle53_6.Top = triangle53_1.Top
                                            triangle53_6.Left = triangle53_1.Left
                                            triangle53_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The upper-neighbour check is the same as in attempt 1: exactly 53 pixels higher at
            ' the same Left, with colour 3 or 4 on its b side. The result goes to chiffre4b and
            ' trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle53_6.Top - 53 = ctrl3.Top And triangle53_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle53_6.Top = triangle53_1.Top
                                            triangle53_6.Left = triangle53_1.Left
                                            triangle53_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same even-numbered overlap scan as after attempt 1, now applied to the
            ' position from attempt 2 or to the raw release position. It can still send the piece
            ' back even when no attempt has snapped yet.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_6.Top = ctrl4.Top And triangle53_6.Left = ctrl4.Left And ctrl4.Name <> "triangle53_6" Then
                                    triangle53_6.Enabled = True
                                    triangle53_6.Top = triangle53_1.Top
                                    triangle53_6.Left = triangle53_1.Left
                                    triangle53_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This form mirrors attempt 1 with the sides swapped: row 1 is the snapped target's g
            ' against this piece's right value, and row 2 is the left neighbour's d against its
            ' left value.
            If trg2 = 1 Then

                Dim calculseul5 As New calculseul()
                calculseul5.Show()
                If operation = 1 Then
                    calculseul5.chiffre1.Text = chiffre2g
                    calculseul5.chiffre2.Text = chiffre1d
                    calculseul5.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Operands are placed larger-first for subtraction and division, as in the
                        ' first form. Equal values fall to the Else branch.
                        If chiffre2g > chiffre1d Then
                            calculseul5.chiffre1.Text = chiffre2g
                            calculseul5.chiffre2.Text = chiffre1d
                        Else
                            calculseul5.chiffre1.Text = chiffre1d
                            calculseul5.chiffre2.Text = chiffre2g
                        End If
                        calculseul5.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            ' This is the same coin flip as before. Each multiplication row draws
                            ' its own mul value, so rows can come out in different orders.
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then

                                calculseul5.chiffre1.Text = chiffre2g
                                calculseul5.chiffre2.Text = chiffre1d
                            Else
                                calculseul5.chiffre1.Text = chiffre1d
                                calculseul5.chiffre2.Text = chiffre2g
                            End If

                            calculseul5.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calculseul5.chiffre1.Text = chiffre2g
                                    calculseul5.chiffre2.Text = chiffre1d
                                Else
                                    calculseul5.chiffre1.Text = chiffre1d
                                    calculseul5.chiffre2.Text = chiffre2g
                                End If
                                calculseul5.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' Row 2 pairs the left neighbour's d value chiffre3d with this piece's left value
                ' chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul5.chiffre3.Text = chiffre3d
                        calculseul5.chiffre4.Text = chiffre1g
                        calculseul5.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul5.chiffre3.Text = chiffre3d
                                calculseul5.chiffre4.Text = chiffre1g
                            Else
                                calculseul5.chiffre3.Text = chiffre1g
                                calculseul5.chiffre4.Text = chiffre3d
                            End If
                            calculseul5.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then

                                    calculseul5.chiffre3.Text = chiffre3d
                                    calculseul5.chiffre4.Text = chiffre1g
                                Else
                                    calculseul5.chiffre3.Text = chiffre1g
                                    calculseul5.chiffre4.Text = chiffre3d
                                End If

                                calculseul5.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul5.chiffre3.Text = chiffre3d
                                        calculseul5.chiffre4.Text = chiffre1g
                                    Else
                                        calculseul5.chiffre3.Text = chiffre1g
                                        calculseul5.chiffre4.Text = chiffre3d
                                    End If
                                    calculseul5.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 again pairs the upper neighbour's b value chiffre4b with the piece's top
                ' value chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul5.chiffre5.Text = chiffre4b
                        calculseul5.chiffre6.Text = chiffre1h
                        calculseul5.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calculseul5.chiffre5.Text = chiffre4b
                                calculseul5.chiffre6.Text = chiffre1h
                            Else
                                calculseul5.chiffre5.Text = chiffre1h
                                calculseul5.chiffre6.Text = chiffre4b
                            End If
                            calculseul5.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then

                                    calculseul5.chiffre5.Text = chiffre4b
                                    calculseul5.chiffre6.Text = chiffre1h
                                Else
                                    calculseul5.chiffre5.Text = chiffre1h
                                    calculseul5.chiffre6.Text = chiffre4b
                                End If

                                calculseul5.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        calculseul5.chiffre5.Text = chiffre4b
                                        calculseul5.chiffre6.Text = chiffre1h
                                    Else
                                        calculseul5.chiffre5.Text = chiffre1h
                                        calculseul5.chiffre6.Text = chiffre4b
                                    End If
                                    calculseul5.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If


                ' Missing rows are blanked with "/" and disabled, exactly as in the first form.
                If trd2 = 0 Then
                    calculseul5.chiffre3.Text = "/"

                    calculseul5.chiffre4.Text = "/"
                    calculseul5.resultat2.Text = "/"


                    calculseul5.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul5.chiffre5.Text = "/"
                    calculseul5.chiffre6.Text = "/"
                    calculseul5.resultat3.Text = "/"

                    calculseul5.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul5.total.Text = "/"


                    calculseul5.total.Enabled = False
                End If
                ' The nombrechiffre prefixes follow the same rule as the first form: rows 1 and 2
                ' always, and rows 2 and 3 only when their flags are set.
                If chiffremultiple = 1 Then
                    calculseul5.m1.Text = nombrechiffre & " x"
                    calculseul5.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul5.m3.Text = nombrechiffre & " x"
                        calculseul5.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul5.m5.Text = nombrechiffre & " x"
                        calculseul5.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If


        End If


        '----------------------------changergamme-----------------------------------
        If trg1 = 0 And trg2 = 0 Then
            ' Attempt 3 runs only when neither side attempt snapped. It places the piece 53 pixels
            ' below a placed odd triangle, so the candidate's b side meets this piece's top.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle53_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The vertical test subtracts the 53-pixel row offset before
                                ' applying the ±10 slack. For example, a candidate at Top 100,
                                ' Left 200 and a release at Top 150, Left 207 give 150 − 100 − 53
                                ' = −3 and 7. Both are within range, so the piece snaps to Top
                                ' 153, Left 200.
                                If (triangle53_6.Top - ctrl.Top - 53 <= 10 And triangle53_6.Top - ctrl.Top - 53 >= -10) And (triangle53_6.Left - ctrl.Left <= 10 And triangle53_6.Left - ctrl.Left >= -10) Then
                                    ' The b side accepts only colours 3 and 4, which is the same
                                    ' rule as the upper-neighbour checks in the other attempts.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b becomes row 1's first operand and faces
                                        ' chiffre1h, the piece's top value.
                                        chiffre2b = chiffreb
                                        triangle53_6.Top = ctrl.Top + 53
                                        triangle53_6.Left = ctrl.Left
                                        triangle53_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle53_6.Top = triangle53_1.Top
                                        triangle53_6.Left = triangle53_1.Left
                                        Exit Sub
                                    End If 'couleur
                                End If 'triangle53_6
                            End If
                        End If
                    Next
                Next
            Next
            ' After the snap below, the left-hand neighbour is found at exactly 30 pixels to the
            ' left, and its d side is checked against colours 1 to 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle53_6.Left - 30 = ctrl2.Left And triangle53_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle53_6.Top = triangle53_1.Top
                                            triangle53_6.Left = triangle53_1.Left
                                            triangle53_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' In this attempt, trh3 and chiffre4g record the right-hand neighbour, not an upper
            ' one. Its g side must have colour 1 or 4.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle53_6.Left + 30 = ctrl3.Left And triangle53_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle53_6.Top = triangle53_1.Top
                                            triangle53_6.Left = triangle53_1.Left
                                            triangle53_6.Enabled = True
                                            ' Re-enabling and leaving at this point discard the
                                            ' snap below, so nothing is shown and nothing is
                                            ' counted.
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This is the last overlap scan. It also runs when attempt 3 found nothing, checking
            ' the raw release position one more time.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle53_6.Top = ctrl4.Top And triangle53_6.Left = ctrl4.Left And ctrl4.Name <> "triangle53_6" Then
                                    triangle53_6.Enabled = True
                                    triangle53_6.Top = triangle53_1.Top
                                    triangle53_6.Left = triangle53_1.Left
                                    triangle53_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the upper piece's b value with this piece's top value. Row 2 uses the
            ' left neighbour's d value against the piece's left side. Row 3 uses the right
            ' neighbour's g value against the piece's right side.
            If trg3 = 1 Then


                Dim calculseul7 As New calculseul()
                calculseul7.Show()
                If operation = 1 Then
                    calculseul7.chiffre1.Text = chiffre2b
                    calculseul7.chiffre2.Text = chiffre1h
                    calculseul7.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Subtraction and division again put the larger operand first, so, for
                        ' example, chiffre2b 2 against chiffre1h 1 shows "2 - 1".
                        If chiffre2b > chiffre1h Then
                            calculseul7.chiffre1.Text = chiffre2b
                            calculseul7.chiffre2.Text = chiffre1h
                        Else
                            calculseul7.chiffre1.Text = chiffre1h
                            calculseul7.chiffre2.Text = chiffre2b
                        End If
                        calculseul7.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then

                                calculseul7.chiffre1.Text = chiffre2b
                                calculseul7.chiffre2.Text = chiffre1h
                            Else
                                calculseul7.chiffre1.Text = chiffre1h
                                calculseul7.chiffre2.Text = chiffre2b
                            End If

                            calculseul7.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calculseul7.chiffre1.Text = chiffre2b
                                    calculseul7.chiffre2.Text = chiffre1h
                                Else
                                    calculseul7.chiffre1.Text = chiffre1h
                                    calculseul7.chiffre2.Text = chiffre2b
                                End If
                                calculseul7.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul7.chiffre3.Text = chiffre3d
                        calculseul7.chiffre4.Text = chiffre1g
                        calculseul7.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul7.chiffre3.Text = chiffre3d
                                calculseul7.chiffre4.Text = chiffre1g
                            Else
                                calculseul7.chiffre3.Text = chiffre1g
                                calculseul7.chiffre4.Text = chiffre3d
                            End If
                            calculseul7.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then

                                    calculseul7.chiffre3.Text = chiffre3d
                                    calculseul7.chiffre4.Text = chiffre1g
                                Else
                                    calculseul7.chiffre3.Text = chiffre1g
                                    calculseul7.chiffre4.Text = chiffre3d
                                End If

                                calculseul7.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul7.chiffre3.Text = chiffre3d
                                        calculseul7.chiffre4.Text = chiffre1g
                                    Else
                                        calculseul7.chiffre3.Text = chiffre1g
                                        calculseul7.chiffre4.Text = chiffre3d
                                    End If
                                    calculseul7.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 pairs chiffre4g with chiffre1d, the value 4 on this piece's right. With
                ' operation 4, for example, chiffre4g 2 gives "4 : 2".
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul7.chiffre5.Text = chiffre4g
                        calculseul7.chiffre6.Text = chiffre1d
                        calculseul7.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calculseul7.chiffre5.Text = chiffre4g
                                calculseul7.chiffre6.Text = chiffre1d
                            Else
                                calculseul7.chiffre5.Text = chiffre1d
                                calculseul7.chiffre6.Text = chiffre4g
                            End If
                            calculseul7.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then

                                    calculseul7.chiffre5.Text = chiffre4g
                                    calculseul7.chiffre6.Text = chiffre1d
                                Else
                                    calculseul7.chiffre5.Text = chiffre1d
                                    calculseul7.chiffre6.Text = chiffre4g
                                End If

                                calculseul7.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calculseul7.chiffre5.Text = chiffre4g
                                        calculseul7.chiffre6.Text = chiffre1d
                                    Else
                                        calculseul7.chiffre5.Text = chiffre1d
                                        calculseul7.chiffre6.Text = chiffre4g
                                    End If
                                    calculseul7.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Rows with no neighbour are blanked with "/" and their result boxes disabled,
                ' which keeps the form consistent with the other two attempts.
                If trd3 = 0 Then
                    calculseul7.chiffre3.Text = "/"

                    calculseul7.chiffre4.Text = "/"
                    calculseul7.resultat2.Text = "/"


                    calculseul7.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul7.chiffre5.Text = "/"
                    calculseul7.chiffre6.Text = "/"
                    calculseul7.resultat3.Text = "/"

                    calculseul7.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul7.total.Text = "/"


                    calculseul7.total.Enabled = False
                End If
                ' The nombrechiffre prefixes are applied with the same flag rule as in the other
                ' two forms.
                If chiffremultiple = 1 Then
                    calculseul7.m1.Text = nombrechiffre & " x"
                    calculseul7.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul7.m3.Text = nombrechiffre & " x"
                        calculseul7.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul7.m5.Text = nombrechiffre & " x"
                        calculseul7.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Reaching this point with all three snap flags clear means no attempt matched and no
        ' rejection exited early. The piece then goes back to triangle53_1's coordinates and stays
        ' enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle53_6.Top = triangle53_1.Top
            triangle53_6.Left = triangle53_1.Left

        End If
        ' At most one trgN can be 1, because each attempt runs only when the earlier ones failed.
        ' The shared counter therefore rises by exactly one per accepted drop, and compteur shows
        ' it through implicit conversion.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
